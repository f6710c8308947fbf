''' <summary>
''' These are the data contracts in which IAcervo's operations return their results. Each class is a
''' plain holder that the service fills and the data contract serializer writes, so only DataMember
''' fields travel and each field's name is its element name in the message. Renaming or retyping any
''' member therefore changes the contract that existing catalogue clients call. registroUsuario
''' serves BuscaUsuario, nombreUsuario LogIn, datosusuario ObtieneDatosUsuario and cuentaAcervo
''' CuentaElAcervo, while the remaining classes carry search, availability, catalogue-field and
''' listing results.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class registroUsuario
    <System.Runtime.Serialization.DataMember()> Public usuario As String
    ''' <summary>
    ''' The password as stored for the web user, returned unchanged together with salt.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public contrasenia As String
    <System.Runtime.Serialization.DataMember()> Public salt As String

End Class

<System.Runtime.Serialization.DataContract()> Public Class nombreUsuario
    <System.Runtime.Serialization.DataMember()> Public cuenta As String
    ''' <summary>
    ''' Filled with the patron's name when account and NIP match.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public nombre As String

End Class

<System.Runtime.Serialization.DataContract()> Public Class datosusuario
    <System.Runtime.Serialization.DataMember()> Public cuenta As String
    <System.Runtime.Serialization.DataMember()> Public nombre As String
    ''' <summary>
    ''' The school's name, not its number.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public escuela As String
    <System.Runtime.Serialization.DataMember()> Public correo As String
    <System.Runtime.Serialization.DataMember()> Public telefono As String
    <System.Runtime.Serialization.DataMember()> Public notas As String
    <System.Runtime.Serialization.DataMember()> Public inicio_vigencia As String
    <System.Runtime.Serialization.DataMember()> Public fin_vigengcia As String
    ''' <summary>
    ''' Reservations the patron currently holds; a successful Reservar raises it.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public reserva_actuales As Integer

End Class

<System.Runtime.Serialization.DataContract()> Public Class cuentaAcervo
    <System.Runtime.Serialization.DataMember()> Public totalFichas As Integer
    ''' <summary>
    ''' The tests expect this to equal a count of every row in analisis.ejemplares.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public totalEjemplares As Integer
    <System.Runtime.Serialization.DataMember()> Public fichasEfectivas As Integer
    <System.Runtime.Serialization.DataMember()> Public fichasAnaliticas As Integer
    <System.Runtime.Serialization.DataMember()> Public ejemplaresVinculados As Integer

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISEjemplares
    ''' <summary>
    ''' Accession numbers are text, as in analisis.ejemplares.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public NumAdqui As String
    <System.Runtime.Serialization.DataMember()> Public IdBiblio As Long
    ''' <summary>
    ''' The library's short name with a leading slash.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public NombreBib As String
    <System.Runtime.Serialization.DataMember()> Public Ejemplar As Long
    <System.Runtime.Serialization.DataMember()> Public Volumen As Integer
    <System.Runtime.Serialization.DataMember()> Public Tomo As Integer
    ''' <summary>
    ''' Copy state as text, such as Disponible or Reservado.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public Estado As String
    <System.Runtime.Serialization.DataMember()> Public FEntrega As String
    <System.Runtime.Serialization.DataMember()> Public nommaterial As String

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroBiblio
    <System.Runtime.Serialization.DataMember()> Public IdBiblioteca As Long
    <System.Runtime.Serialization.DataMember()> Public Nombre As String
    <System.Runtime.Serialization.DataMember()> Public Registros As Long
    ''' <summary>
    ''' Number of matching records in this library in the per-library search results.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public Fichas As Long

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroMaterial
    <System.Runtime.Serialization.DataMember()> Public IdMaterial As Integer
    <System.Runtime.Serialization.DataMember()> Public Material As String

End Class

<System.Runtime.Serialization.DataContract()> Public Class FichaLibrosCampos2
    <System.Runtime.Serialization.DataMember()> Public idficha As Long
    ''' <summary>
    ''' MARC tag number; VerFichaCampos2 returns a record's fields in ascending tag order.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public numetiqueta As Integer
    <System.Runtime.Serialization.DataMember()> Public subcampo As Char
    <System.Runtime.Serialization.DataMember()> Public jerarquia As Integer
    <System.Runtime.Serialization.DataMember()> Public posicion As Integer
    <System.Runtime.Serialization.DataMember()> Public indicador1 As String
    <System.Runtime.Serialization.DataMember()> Public indicador2 As String
    ''' <summary>
    ''' Field text, such as a 650 subject or an 856 link.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public contenido As String
    <System.Runtime.Serialization.DataMember()> Public etiquetasinfo As String
    <System.Runtime.Serialization.DataMember()> Public NumEjemplares As Integer

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISFicha
    <System.Runtime.Serialization.DataMember()> Public IdFicha As Long
    <System.Runtime.Serialization.DataMember()> Public FichaNo As Long
    <System.Runtime.Serialization.DataMember()> Public ElTitulo As String
    <System.Runtime.Serialization.DataMember()> Public ElAutor As String
    <System.Runtime.Serialization.DataMember()> Public LaClasificacion As String
    <System.Runtime.Serialization.DataMember()> Public ElISBN As String
    <System.Runtime.Serialization.DataMember()> Public TipoMaterial As Integer
    ''' <summary>
    ''' The library's full name.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public Biblioteca As String
    <System.Runtime.Serialization.DataMember()> Public idbiblio As String
    ''' <summary>
    ''' For a serial issue, the title of the parent record its holding points to.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public TitRev As String
    ''' <summary>
    ''' Match count over all pages, repeated on every row of the page.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public TotalReg As Long
    <System.Runtime.Serialization.DataMember()> Public PagActual As Long

End Class

<System.Runtime.Serialization.DataContract()> Public Class FichaNo2
    <System.Runtime.Serialization.DataMember()> Public idficha As Long
    <System.Runtime.Serialization.DataMember()> Public fichano As Long
    <System.Runtime.Serialization.DataMember()> Public titulo As String
    <System.Runtime.Serialization.DataMember()> Public autor As String
    <System.Runtime.Serialization.DataMember()> Public clasificacion As String
    <System.Runtime.Serialization.DataMember()> Public idbiblioteca As Integer
    <System.Runtime.Serialization.DataMember()> Public idtipomaterial As Integer

End Class
