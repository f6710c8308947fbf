Imports System.ServiceModel

' NOTA: puede usar el comando "Cambiar nombre" del menú contextual para cambiar el nombre de clase "Acervo" en el código, en svc y en el archivo de configuración.
' NOTE: para iniciar el Cliente de prueba WCF para probar este servicio, seleccione Acervo.svc o Acervo.svc.vb en el Explorador de soluciones e inicie la depuración.
Public Class Acervo
    Implements IAcervo

    Public Structure FichaLibros
        Public IdFicha As Long
        Public IdBib As Long
        Public Ficha_no As Long
        Public fecha As Date
        Public FechaMod As Date
        Public Fijos As String
        Public fecha1 As String
        Public fecha2 As String
        Public codLengua As String
        Public codPais As String
        Public EtiquetasMARC
        Public TipoMaterial As Integer
        Public TipoColeccion As Integer
        Public EjemplaresTipoMaterial As Integer
        Public NumAdqui
        Public Estatus As String
        Public Titulo As String
        Public Autor As String
        Public Editorial As String
        Public ISBN As String
        Public CLASIFICACION As String
        Public NumEjemplares As Long
        Public rTituloRev As String
        Public rVolNum As String
        Public LugarPub As String
    End Structure

    Public Structure FichaImprimirTarjeta
        Public Ficha_no As Long
        Public Clasificación As String
        Public Autor As String
        Public Título_Mención As String
        Public Edición_Mención As String
        Public Lugar_Editorial As String
        Public Páginas_Dimensiones As String
        Public Códigos_de_Ilustraciones As String
        Public Serie_Mención As String
        Public Notas As String
        Public ISBN As String
        Public Encabezamientos As String
        Public Asientos As String
    End Structure

    Public Enum tiposDatos
        entero = 0
        Real = 1
        Cadena = 2
        fecha = 3
        Booleano = 4
    End Enum

    Public Structure fichaSecciones
        Public Ficha_no As Long
        Public Clasificación As String
        Public Autor As String
        Public PrimerParrafo As String
        Public SegundoParrafo As String
        Public Notas As String
        Public ISBN As String
        Public Registro_Encabezamientos As String
        Public Registro_Asientos As String
    End Structure

    Private VectorNavega(,) As Double
    Public Ana_Numera_Temas As Boolean
    Public F_Ficha As FichaLibros

    Public MARC As Object() = {"008", "020", "050", "041", "043", "045", "082", "090", "100", "110", "111", "130", "240", "245", "250", "260", "300", "400", "410", "411", "440", "490", "500", "501", "502", "503", "504", "505", "508", "511", "520", "521", "600", "610", "611", "630", "650", "651", "700", "710", "711", "730", "740", "590", "856", "246", "306", "506", "530", "534", "538", "546", "583", "310", "321"}
    Public vecBuscar() As String
    Public RutaPlantillas As String

    ''' <summary>
    ''' Answers whether catalogos.usuarios has a row whose no_cuenta equals the trimmed account
    ''' number. The name column is selected, but the result rests on HasRows alone, so no row is
    ''' ever read.
    ''' </summary>
    Public Function BuscaAlumno(ByVal NoCta As String) As Boolean Implements IAcervo.BuscaAlumno
        Dim objSql As Npgsql.NpgsqlCommand
        Dim existe As Boolean
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim Laconsulta As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                ' This check runs inside the Using but before Open, so an empty argument opens no
                ' connection. The FaultException thrown here is not an NpgsqlException, so the
                ' general Catch below receives it and rebuilds the fault with code 4545 and the
                ' missing-values message.
                If String.IsNullOrEmpty(NoCta) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                ' The account number goes through SQL_Sin_Apostrofe and Trim. It is then pasted
                ' between single quotes into the query text instead of being bound as a parameter.
                NoCta = SQL_Sin_Apostrofe(NoCta)
                LaConexion.Open()
                Laconsulta = "SELECT no_cuenta, nombre FROM catalogos.usuarios WHERE no_cuenta = '" & NoCta.Trim & "'"
                objSql = New Npgsql.NpgsqlCommand(Laconsulta, LaConexion)
                dtrd = objSql.ExecuteReader()

                existe = dtrd.HasRows

            End Using
        Catch ex As Npgsql.NpgsqlException
            ' A database error whose Code is 25006 is swallowed: no fault is raised and control
            ' reaches Return existe. The caller gets False, because existe is assigned only after
            ' ExecuteReader succeeds.
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()
            ' CodigoError is 4545 only when the empty-argument check threw; for any other
            ' exception it is still 0. In that case the message comes from Err.Description, which
            ' VB fills with the caught exception's message, and the fault code is 0.
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación BuscaAlumno"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscaAlumno"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
        Return existe
    End Function
    ''' <summary>
    ''' Loads the stored password and salt of a web user from catalogos.usuariosweb by exact user
    ''' name and returns them in a registroUsuario, with DBNull columns turned into empty strings.
    ''' It returns Nothing when no row matches. It also returns Nothing when a database error with
    ''' Code 25006 is swallowed, because the function then ends without a Return.
    ''' </summary>
    Public Function BuscaUsuario(ByVal usuario As String) As registroUsuario Implements IAcervo.BuscaUsuario
        Dim objSql As Npgsql.NpgsqlCommand
        Dim existe As Boolean
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim Laconsulta As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0
        Dim nUsuario As registroUsuario

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If String.IsNullOrEmpty(usuario) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                ' Created after the argument check, so an empty user name never builds a result
                ' object.
                nUsuario = New registroUsuario

                usuario = SQL_Sin_Apostrofe(usuario)
                LaConexion.Open()
                Laconsulta = "SELECT * FROM catalogos.usuariosweb WHERE usuario = '" & usuario.Trim & "'"
                objSql = New Npgsql.NpgsqlCommand(Laconsulta, LaConexion)
                dtrd = objSql.ExecuteReader()
                existe = dtrd.HasRows
                If existe Then
                    ' The loop overwrites the same object for every row. If the name matches
                    ' several rows, the values of the last row read win, and without ORDER BY that
                    ' row is not fixed.
                    While dtrd.Read()
                        With nUsuario
                            .usuario = IIf(IsDBNull(dtrd("usuario")) = True, "", dtrd("usuario"))
                            .contrasenia = IIf(IsDBNull(dtrd("contrasenia")) = True, "", dtrd("contrasenia"))
                            .salt = IIf(IsDBNull(dtrd("salt")) = True, "", dtrd("salt"))
                        End With
                    End While
                    dtrd.Close()

                    Return nUsuario
                Else
                    ' Callers cannot tell an unknown user from the swallowed 25006 error, since
                    ' both produce Nothing.
                    Return Nothing
                End If

            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación busca usuario"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación BuscaUsuario"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscaUsuario"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Writes a new password and salt for an existing web user. The password is concatenated into
    ''' the UPDATE text after SQL_Sin_Apostrofe, while salt and user name are bound as parameters.
    ''' Only the password is checked for emptiness; a Nothing usuario makes usuario.Trim throw, and
    ''' that exception reaches the general Catch with code 0.
    ''' </summary>
    Public Function GrabaUsuario(ByVal contrasenia As String, ByVal usuario As String, ByVal salt As String) As Boolean Implements IAcervo.GrabaUsuario
        Dim objSql As Npgsql.NpgsqlCommand
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim Laconsulta As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If String.IsNullOrEmpty(contrasenia) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                contrasenia = SQL_Sin_Apostrofe(contrasenia)
                LaConexion.Open()
                Laconsulta = "UPDATE catalogos.usuariosweb SET contrasenia = '" & contrasenia & "', salt=@salt where usuario= @usuario"
                objSql = New Npgsql.NpgsqlCommand(Laconsulta, LaConexion)
                ' If(salt, "") substitutes an empty string when salt is Nothing, so the column
                ' receives '' rather than NULL.
                objSql.Parameters.AddWithValue("@salt", If(salt, ""))
                objSql.Parameters.AddWithValue("@usuario", usuario.Trim)
                ' The UPDATE runs through ExecuteReader and no rows are read. GrabaUsuario becomes
                ' True once the statement runs, whether it changed zero, one or several rows, so
                ' True does not show that the user exists.
                dtrd = objSql.ExecuteReader()

                GrabaUsuario = True

            End Using
        Catch ex As Npgsql.NpgsqlException
            ' With Code 25006 the error is swallowed and the function returns its default value,
            ' False.
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación GrabaUsuario"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación GrabaUsuario"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación GrabaUsuario"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    Public Function CuentaEjemplares(ByVal IdFicha As Long, ByVal idbiblioteca As Integer, Optional ByVal idmat As Integer = 0) As Integer Implements IAcervo.CuentaEjemplares
        Dim ConsultaSql As Npgsql.NpgsqlCommand
        Dim cuenta As Integer
        Dim condBiblio As String = ""
        Dim strres As String

        Dim CodigoError As Integer
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If IdFicha = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                ' A library of 0 means no library filter. Any other value adds a quoted equality
                ' on idbiblioteca, and PostgreSQL casts the quoted literal to compare it with the
                ' column.
                If idbiblioteca = 0 Then
                    condBiblio = ""
                Else
                    condBiblio = " AND idbiblioteca='" & idbiblioteca & "' "
                End If

                ' The scalar subquery finds the card that owns the holding the given card points
                ' to (fichas.idholding to holdings.idficha), and the outer query counts items
                ' under holdings of that card. The library and accesible conditions sit inside
                ' that subquery, where they refer to the outer item row e. PostgreSQL raises an
                ' error if a scalar subquery returns more than one row.
                If idmat = 16 Then
                    strres = "select count(*) from ( SELECT e.idficha FROM analisis.fichas fr INNER JOIN analisis.holdings h ON fr.idficha=h.idficha INNER JOIN analisis.fichas fa ON fa.idficha=h.idficha INNER JOIN analisis.ejemplares e ON e.idholding=h.idholding  LEFT JOIN prestamo.prestamos p ON p.no_adqui = e.no_adqui LEFT JOIN catalogos.bibliotecas ON bibliotecas.idbiblioteca = e.idbiblioteca LEFT JOIN prestamo.reservaciones r ON r.no_adqui=e.no_adqui AND r.activa=true LEFT JOIN catalogos.tiposmateriales as tm2 ON fr.idtipomaterial=tm2.idtipomaterial WHERE (fa.idficha = (SELECT holdings.idficha FROM analisis.fichas, analisis.holdings WHERE holdings.idholding = fichas.idholding AND fichas.idficha= @idficha" & IIf(idbiblioteca = 0, "", " AND e.idbiblioteca=@idbiblioteca") & " AND (e.accesible=2 OR e.accesible=3) ))ORDER BY ejemplar ) as c1 inner join analisis.fichas as c2 on c1.idficha=c2.idficha"
                Else
                    strres = "SELECT count(*) AS NumEjemplares FROM analisis.ejemplares where idficha= '" & IdFicha & "'" & condBiblio & " AND (ejemplares.accesible=2 OR ejemplares.accesible=3)"
                End If


                LaConexion.Open()
                ConsultaSql = New Npgsql.NpgsqlCommand(strres, LaConexion)
                ConsultaSql.Parameters.AddWithValue("@idficha", IdFicha)
                ConsultaSql.Parameters.AddWithValue("@idbiblioteca", idbiblioteca)

                ' count(*) comes back as a 64-bit value and is narrowed to Integer by implicit
                ' conversion. A count above Integer.MaxValue would throw an OverflowException,
                ' which the general Catch turns into a fault.
                cuenta = ConsultaSql.ExecuteScalar()

                ' count(*) is never negative, so both branches return the value of cuenta.
                If cuenta > 0 Then
                    CuentaEjemplares = cuenta
                Else
                    CuentaEjemplares = 0
                End If

            End Using

        Catch ex As Npgsql.NpgsqlException
            ' Code 25006 is swallowed and the function returns 0, the same result as a card with
            ' no matching items.
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación CuentaEjemplares"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Cuenta Ejemplares"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Cuenta Ejemplares"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try

    End Function
    ' Devuelve el total de registros en el acervo para servicio "salud"
    Function CuentaElAcervo() As cuentaAcervo Implements IAcervo.CuentaElAcervo
        ' Builds a snapshot of catalogue totals for a health check: one query yields all five
        ' figures, and they are copied into a new cuentaAcervo. Errors are reported as faults like
        ' the other operations, and a database error with Code 25006 is swallowed, so the result
        ' is Nothing.
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim lecta As cuentaAcervo
        Dim cmb As Npgsql.NpgsqlCommand
        Dim elStr As String

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                ' fichastot and fichasanaliticas split the cards with ficha_no > 0 by whether
                ' tipoficha is 'A', and ejemptot counts every item row. The joined part counts
                ' distinct cards with ficha_no > 0 that have at least one item (fichasefectivas)
                ' and the item rows attached to them (ejemvinculadosafichas). Example: cards 1 and
                ' 2 holding 3 and 0 items give fichasefectivas 1 and ejemvinculadosafichas 3.
                elStr = "SELECT (select count(idficha) from analisis.fichas WHERE ficha_no>0 AND tipoficha<>'A') as fichastot," & _
                "  (select count(idejemplar) from analisis.ejemplares) as ejemptot, count(DISTINCT e.idficha)  as fichasefectivas," & _
                "count(e.idejemplar) as ejemvinculadosafichas,(select count(idficha) from analisis.fichas WHERE ficha_no>0  AND tipoficha='A') as fichasanaliticas " & _
                " FROM analisis.fichas f  INNER JOIN analisis.ejemplares e ON f.idficha=e.idficha WHERE f.ficha_no>0"
                LaConexion.Open()
                cmb = New Npgsql.NpgsqlCommand(elStr, LaConexion)
                dtrd = cmb.ExecuteReader()
                lecta = New cuentaAcervo

                ' An aggregate query without GROUP BY returns exactly one row even over empty
                ' tables. So when the query succeeds, HasRows is True and the Nothing branch is
                ' not reached.
                If dtrd.HasRows Then
                    While dtrd.Read
                        With lecta
                            ' count() never yields NULL, so the empty-string arm of each IIf is
                            ' not taken. IIf still evaluates both arms, which here means reading
                            ' the same column twice.
                            .totalFichas = IIf(IsDBNull(dtrd("fichastot")) = True, "", dtrd("fichastot"))
                            .totalEjemplares = IIf(IsDBNull(dtrd("ejemptot")) = True, "", dtrd("ejemptot"))
                            .fichasEfectivas = IIf(IsDBNull(dtrd("fichasefectivas")) = True, "", dtrd("fichasefectivas"))
                            .fichasAnaliticas = IIf(IsDBNull(dtrd("fichasanaliticas")) = True, "", dtrd("fichasanaliticas"))
                            .ejemplaresVinculados = IIf(IsDBNull(dtrd("ejemvinculadosafichas")) = True, "", dtrd("ejemvinculadosafichas"))
                        End With
                    End While
                    dtrd.Close()
                    CuentaElAcervo = lecta
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación CuentaEjemplares"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Cuenta Ejemplares"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Cuenta Ejemplares"
            fault.TipoProblema = ex.ToString()

            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns one page of up to ten items of a card, each with its library, loan or reservation
    ''' state, due date and material name, or Nothing when the page is empty. TipoMaterial picks one
    ''' of three queries: 16 reaches items through holdings, 15 reads the revnum, revvol and revanio
    ''' columns, and any other value reads ejemplar, volumen and tomo and resolves the material per
    ''' item. pagina is zero-based; pagina 2 becomes OFFSET 20, rows 21 to 30.
    ''' </summary>
    Public Function Disponibilidad2(ByVal idficha As Long, TipoMaterial As Integer, idbiblioteca As Integer, ByVal pagina As Integer) As RegistroABCSISEjemplares() Implements IAcervo.Disponibilidad2
        Dim comando As Npgsql.NpgsqlCommand
        Dim listaejemp() As RegistroABCSISEjemplares
        Dim LecturaSql As Npgsql.NpgsqlDataReader
        Dim listado As New List(Of RegistroABCSISEjemplares)
        Dim elstr As String
        Dim condbiblio As String = ""
        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If idficha = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                ' From here on pagina holds the row offset, not the page number.
                pagina = pagina * 10
                ' The library filter is rebuilt in each branch because the three queries name the
                ' item or library table differently (e, ejemplares, b). In all three, 0 means
                ' every library.
                If idbiblioteca = 0 Then
                    condbiblio = ""
                Else
                    condbiblio = " AND e.idbiblioteca='" & idbiblioteca & "' "
                End If

                If TipoMaterial = 16 Then
                    ' Uses the same parent-card subquery as CuentaEjemplares, with the library
                    ' filter inside it; this branch applies no accesible condition. Holding
                    ' columns stand in for the item numbers (anio as ejemplar, vol as volumen, num
                    ' as tomo). Its CASE tests the loan before the reservation, so an item both
                    ' lent and reserved shows Prestado here but Reservado in the other two
                    ' branches. LIMIT and OFFSET apply inside c1, before the join to fichas.
                    elstr = "select c1.no_adqui, c1.idbiblioteca,c1.nombrebib, c1.tomo, c1.volumen, c1.ejemplar, c1.estado,c1.f_entrega, c1.nombremat from ( SELECT e.idficha, e.no_adqui, e.idbiblioteca, CASE (bibliotecas.nombrecorto) IS NULL WHEN TRUE THEN '[Sin nombre]' ELSE bibliotecas.nombrecorto END AS nombrebib, h.anio as ejemplar,  h.vol  as volumen, h.num as tomo, CASE e.no_adqui WHEN p.no_adqui THEN 'Prestado' WHEN r.no_adqui THEN 'Reservado' ELSE 'Disponible' END AS estado, p.f_entrega, CASE (tm2.nombre) IS NULL  WHEN TRUE THEN tm2.nombre ELSE tm2.nombre END as nombremat FROM analisis.fichas fr INNER JOIN analisis.holdings h ON fr.idficha=h.idficha INNER JOIN analisis.fichas fa ON fa.idficha=h.idficha INNER JOIN analisis.ejemplares e ON e.idholding=h.idholding LEFT JOIN prestamo.prestamos p ON p.no_adqui = e.no_adqui LEFT JOIN catalogos.bibliotecas ON bibliotecas.idbiblioteca = e.idbiblioteca LEFT JOIN prestamo.reservaciones r ON r.no_adqui=e.no_adqui AND r.activa=true LEFT JOIN catalogos.tiposmateriales as tm2 ON fr.idtipomaterial=tm2.idtipomaterial WHERE (fa.idficha = (SELECT holdings.idficha FROM analisis.fichas, analisis.holdings WHERE holdings.idholding = fichas.idholding AND fichas.idficha= " & idficha & condbiblio & " )) ORDER BY ejemplar limit 10 offset " & pagina & ") as c1 inner join analisis.fichas as c2 on c1.idficha=c2.idficha"
                Else
                    If TipoMaterial = 15 Then
                        If idbiblioteca = 0 Then
                            condbiblio = ""
                        Else
                            condbiblio = " AND ejemplares.idbiblioteca='" & idbiblioteca & "' "
                        End If
                        ' The material name prefers the item's own type and falls back to the
                        ' card's type (tm2) when the item has none. The state CASE checks
                        ' reservation first, then loan, and otherwise reports Disponible.
                        elstr = "SELECT ejemplares.no_adqui, ejemplares.idbiblioteca, CASE (bibliotecas.nombrecorto) IS NULL WHEN TRUE THEN '[Sin nombre]' ELSE bibliotecas.nombrecorto END AS nombrebib, ejemplares.revnum, ejemplares.revvol, ejemplares.revanio, CASE ejemplares.no_adqui WHEN reservaciones.no_adqui THEN 'Reservado' WHEN prestamos.no_adqui THEN 'Prestado' ELSE 'Disponible' END AS estado, prestamos.f_entrega, CASE (tiposmateriales.nombre) IS NULL  WHEN TRUE THEN tm2.nombre ELSE tiposmateriales.nombre END as nombremat " & " FROM " & " ((((analisis.ejemplares INNER JOIN analisis.fichas ON ejemplares.idficha=fichas.idficha) LEFT JOIN prestamo.prestamos ON prestamos.no_adqui = ejemplares.no_adqui) LEFT JOIN prestamo.reservaciones ON reservaciones.no_adqui=ejemplares.no_adqui AND reservaciones.activa=true) LEFT JOIN catalogos.bibliotecas ON bibliotecas.idbiblioteca = ejemplares.idbiblioteca LEFT JOIN catalogos.tiposmateriales ON ejemplares.idtipomaterial=tiposmateriales.idtipomaterial LEFT JOIN catalogos.tiposmateriales as tm2 ON fichas.idtipomaterial=tm2.idtipomaterial) " & "WHERE (fichas.idficha = " & idficha & ") " & condbiblio & " AND (ejemplares.accesible=2 OR ejemplares.accesible=3) ORDER BY ejemplar limit 10 offset " & pagina
                    Else

                        If idbiblioteca = 0 Then
                            condbiblio = ""
                        Else
                            condbiblio = " AND b.idbiblioteca='" & idbiblioteca & "' "
                        End If
                        ' The inner query resolves one material id per item. It uses idmatcomp
                        ' when esmatcomp is 'true' and idmatcomp is set, the item's idtipomaterial
                        ' when esmatcomp is 'false' and that is set, and otherwise the card's
                        ' idtipomaterial; items also need ficha_no >= 1. Paging happens inside the
                        ' subquery, and the outer INNER JOIN to tiposmateriales then drops items
                        ' whose resolved id has no catalogue row. A page can therefore hold fewer
                        ' than ten rows even when more items follow.
                        elstr = "select e.*, tp.nombre nombremat from" & _
                               " (SELECT ejemplares.no_adqui, ejemplares.idbiblioteca, CASE (b.nombrecorto) IS NULL WHEN TRUE THEN '[Sin nombre]' ELSE b.nombrecorto END AS nombrebib, ejemplares.ejemplar, ejemplares.volumen, ejemplares.tomo, CASE ejemplares.no_adqui WHEN reservaciones.no_adqui THEN 'Reservado' WHEN prestamos.no_adqui THEN 'Prestado' ELSE 'Disponible' END AS estado, prestamos.f_entrega, " & _
                               "case when (ejemplares.esmatcomp='true' and (not ejemplares.idmatcomp is null)) then ejemplares.idmatcomp " & _
                               "when (ejemplares.esmatcomp='false' and ( not ejemplares.idtipomaterial is null)) then ejemplares.idtipomaterial else f.idtipomaterial end as idtipomat " & _
                               "  FROM " & " ((((analisis.ejemplares INNER JOIN analisis.fichas f ON ejemplares.idficha=f.idficha) LEFT JOIN prestamo.prestamos ON prestamos.no_adqui = ejemplares.no_adqui) LEFT JOIN prestamo.reservaciones ON reservaciones.no_adqui=ejemplares.no_adqui AND reservaciones.activa=true) LEFT JOIN catalogos.bibliotecas b ON b.idbiblioteca = ejemplares.idbiblioteca ) " & "WHERE" & "(f.idficha = " & idficha & ") " & condbiblio & " AND (ejemplares.accesible=2 OR ejemplares.accesible=3) " & _
                               " AND (ejemplares.ficha_no>=1 ) ORDER BY ejemplar limit 10 offset " & pagina & ") as e inner join catalogos.tiposmateriales as tp on e.idtipomat= tp.idtipomaterial"
                    End If
                End If

                LaConexion.Open()

                comando = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                LecturaSql = comando.ExecuteReader()

                If LecturaSql.HasRows Then
                    While LecturaSql.Read
                        Dim ejem As New RegistroABCSISEjemplares
                        With ejem
                            .Estado = IIf(IsDBNull(LecturaSql("estado")) = True, "", LecturaSql("estado").ToString.Trim)
                            .IdBiblio = IIf(IsDBNull(LecturaSql("idbiblioteca")) = True, 0, LecturaSql("idbiblioteca").ToString.Trim)
                            ' For type 15 the serial columns are mapped crosswise: revnum fills
                            ' Ejemplar, revanio fills Tomo and revvol fills Volumen.
                            If TipoMaterial = 15 Then
                                .Ejemplar = IIf(IsDBNull(LecturaSql("revnum")) = True, 0, LecturaSql("revnum").ToString.Trim)
                                .Tomo = IIf(IsDBNull(LecturaSql("revanio")) = True, 0, LecturaSql("revanio").ToString.Trim)
                                .Volumen = IIf(IsDBNull(LecturaSql("revvol")) = True, 0, LecturaSql("revvol").ToString.Trim)
                            Else
                                .Ejemplar = IIf(IsDBNull(LecturaSql("ejemplar")) = True, 0, LecturaSql("ejemplar").ToString.Trim)
                                .Tomo = IIf(IsDBNull(LecturaSql("tomo")) = True, 0, LecturaSql("tomo").ToString.Trim)
                                .Volumen = IIf(IsDBNull(LecturaSql("volumen")) = True, 0, LecturaSql("volumen").ToString.Trim)
                            End If
                            .NumAdqui = IIf(IsDBNull(LecturaSql("no_adqui")) = True, "", LecturaSql("no_adqui").ToString.Trim)

                            ' The type 16 query does return f_entrega, but FEntrega is fixed at 1
                            ' for that type.
                            If TipoMaterial <> 16 Then
                                .FEntrega = IIf(IsDBNull(LecturaSql("f_entrega")) = True, 0, LecturaSql("f_entrega").ToString.Trim)
                            Else
                                .FEntrega = 1
                            End If

                            ' All three queries replace a null short name with '[Sin nombre]', so
                            ' nombrebib is not DBNull here. A non-blank name is appended after a
                            ' slash to whatever NombreBib holds on the new object; a null short
                            ' name therefore ends as /[Sin nombre].
                            .NombreBib = .NombreBib & IIf(IsDBNull(LecturaSql("nombrebib")) = True, "", IIf(Trim(LecturaSql("nombrebib")) = "", "", "/" & LecturaSql("nombrebib").ToString.Trim))
                            .nommaterial = IIf(IsDBNull(LecturaSql("nombremat")) = True, "", LecturaSql("nombremat").ToString.Trim)

                        End With
                        listado.Add(ejem)
                    End While
                    listaejemp = listado.ToArray
                    Return listaejemp
                Else
                    ' A page past the last item returns Nothing rather than an empty array, so
                    ' callers must test for Nothing.
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Counts, per library, the distinct cards and distinct items that match every word of a
    ''' free-text search. Each space-separated word becomes a full-text subquery from
    ''' ObtieneConsultaSimple, and the subqueries are chained with INTERSECT. The chain is pasted
    ''' into both branches of a union: items reached directly through analisis.ejemplares, and items
    ''' of type 16 cards reached through their holding. Rows are grouped by library id and name and
    ''' ordered by id; an empty result gives Nothing.
    ''' </summary>
    Public Function BusquedaSimpleBibliotecas(ByVal termino As String) As RegistroBiblio() Implements IAcervo.BusquedaSimpleBibliotecas

        Dim LecturaSql As Npgsql.NpgsqlDataReader
        Dim consulta As String = ""
        Dim subcadena As String = ""
        Dim condicionBiblio As String = ""
        Dim casobusqueda As Integer = 0
        Dim strError As String = ""
        Dim strCad = ""
        Dim listaFichasBiblio As New List(Of RegistroBiblio)
        Dim regs As New List(Of RegistroBiblio)
        Dim fault As New ABCSISFault
        Dim codigoError As Integer
        Dim mensaje As String

        ' Busca simple por titulo, autor, registro_num, ficha_num, issn, isbn            
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If String.IsNullOrEmpty(termino) Then
                    codigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                termino = Trim(termino)


                ' The split is on single spaces, so two spaces in a row produce an empty word, and
                ' that word still yields its own subquery in the chain.
                Dim arpalabras() As String = termino.Split(" "c)

                Dim consultaSimple As String = ""
                Dim reg As String = ""
                Dim subc As String = ""
                Dim n As Integer
                For Each reg In arpalabras
                    consultaSimple = ObtieneConsultaSimple(reg)


                    subc = subc & consultaSimple
                Next
                subc = Trim(subc)
                n = subc.Length
                ' ObtieneConsultaSimple ends every subquery with ' INTERSECT '. After Trim the
                ' text ends with ' INTERSECT', exactly 10 characters, which this cut removes. For
                ' 'sol luna' the result is SELECT ... ('sol')) INTERSECT SELECT ... ('luna')).
                subc = subc.Substring(0, n - 10)

                ' Both placeholders aqui are followed by ' AND idficha > 1 ORDER BY idficha ASC'.
                ' The extra condition therefore joins the WHERE of the last subquery in the
                ' INTERSECT chain, and the ORDER BY sorts the combined set. Both branches count
                ' only items with accesible 2 or 3.
                consulta = "select res.idbiblioteca,count(Distinct res.idficha) as titulos,count (Distinct res.no_adqui) as ejemplares, res.nombre" & _
                           " from((SELECT distinct t1.idficha,t1.idbiblioteca, t1.no_adqui, bib.nombre FROM  analisis.ejemplares AS t1  INNER JOIN" & _
                              " (aqui AND idficha > 1 ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha" & _
                              " left join catalogos.bibliotecas bib on t1.idbiblioteca=bib.idbiblioteca" & _
                              " WHERE(t1.accesible = 2 Or t1.accesible = 3)" & _
                              " union SELECT distinct t1.idficha, t1.idbiblioteca,ejemplares.no_adqui, bib.nombre FROM    analisis.fichas AS t1" & _
                              " INNER JOIN ( aqui AND idficha > 1 ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha" & _
                              " inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares" & _
                              " on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16 )" & _
                              " ) as res group by res.idbiblioteca, res.nombre order by res.idbiblioteca"


                ' String.Replace scans the template once, so both placeholders are filled and the
                ' inserted search text is not scanned again.
                consulta = consulta.Replace("aqui", subc)

                LaConexion.Open()
                Dim objSql As New Npgsql.NpgsqlCommand(consulta, LaConexion)
                LecturaSql = objSql.ExecuteReader

                If LecturaSql.HasRows Then
                    While LecturaSql.Read
                        Dim FichasBiblio As New RegistroBiblio

                        With FichasBiblio
                            ' Columns are copied without DBNull checks, and late-bound assignment
                            ' converts them to the RegistroBiblio field types.
                            .IdBiblioteca = LecturaSql("idbiblioteca")
                            .Nombre = LecturaSql("nombre")
                            .Registros = LecturaSql("ejemplares")
                            .Fichas = LecturaSql("titulos")
                        End With
                        listaFichasBiblio.Add(FichasBiblio)
                    End While
                    LecturaSql.Close()
                    BusquedaSimpleBibliotecas = listaFichasBiblio.ToArray()
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException

            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                ' When the message mentions idxfti, the column the full-text subqueries match
                ' against, it is replaced by a fixed notice before becoming the fault reason.
                If Err.Description.Contains("idxfti") Then
                    Err.Description = "Esta versión es para Postgresql9"
                End If

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception

            ' Here fault is the instance created at its declaration and is not recreated.
            ' Operacion and TipoProblema are written onto that same object, which the
            ' empty-argument check also threw.
            Select Case codigoError
                Case 4545
                    mensaje = "Faltan valores en los parámetros de la operación BuscarFicha_Biblio"

                Case Else
                    mensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscarFicha_Biblio"
            fault.TipoProblema = ex.ToString()

            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(mensaje), New FaultCode(codigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns the 856 fields of a card, only subfields q and u, as FichaLibrosCampos2 rows, or
    ''' Nothing when there are none. A card id of 0 is rejected with code 4545.
    ''' </summary>
    Public Function CargaMarc856(ByVal IdFicha As Long) As FichaLibrosCampos2() Implements IAcervo.CargaMarc856
        Dim lecta As FichaLibrosCampos2
        Dim registros As New List(Of FichaLibrosCampos2)
        Dim lista As FichaLibrosCampos2(), elstr As String, consultasql As Npgsql.NpgsqlCommand

        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If IdFicha = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                ' Rows are sorted by jerarquia descending and then by subfield. So the q and u
                ' rows of jerarquia 2 come before those of jerarquia 1, with q before u within
                ' each level.
                elstr = "select idficha,numetiqueta,subcampo, jerarquia, posicion,indicador1,indicador2, contenido, etiquetasinfo from analisis.etiquetasmarc where idficha=" & IdFicha & " and numetiqueta=856 and (subcampo='q' or subcampo='u') order by jerarquia desc, subcampo"
                LaConexion.Open()
                consultasql = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                dtrd = consultasql.ExecuteReader()
                If dtrd.HasRows Then
                    While dtrd.Read
                        lecta = New FichaLibrosCampos2
                        With lecta
                            ' DBNull defaults differ by column: an empty string for idficha and
                            ' the indicators, and 0 for the other columns, including the text
                            ' columns contenido and etiquetasinfo.
                            .idficha = IIf(IsDBNull(dtrd("idficha")) = True, "", dtrd("idficha").ToString.Trim)
                            .numetiqueta = IIf(IsDBNull(dtrd("numetiqueta")) = True, 0, dtrd("numetiqueta").ToString.Trim)
                            .subcampo = IIf(IsDBNull(dtrd("subcampo")) = True, 0, dtrd("subcampo").ToString.Trim)
                            .jerarquia = IIf(IsDBNull(dtrd("jerarquia")) = True, 0, dtrd("jerarquia").ToString.Trim)
                            .posicion = IIf(IsDBNull(dtrd("posicion")) = True, 0, dtrd("posicion").ToString.Trim)
                            .indicador1 = IIf(IsDBNull(dtrd("indicador1")) = True, "", dtrd("indicador1").ToString.Trim)
                            .indicador2 = IIf(IsDBNull(dtrd("indicador2")) = True, "", dtrd("indicador2").ToString.Trim)
                            .contenido = IIf(IsDBNull(dtrd("contenido")) = True, 0, dtrd("contenido").ToString.Trim)
                            .etiquetasinfo = IIf(IsDBNull(dtrd("etiquetasinfo")) = True, 0, dtrd("etiquetasinfo").ToString.Trim)
                            ' lecta is created anew for every row before it is added, so the list
                            ' holds one separate record per row.
                            registros.Add(lecta)
                        End With
                    End While
                    lista = registros.ToArray
                    Return lista
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns the subject fields of a card, tags 600 through 655 inclusive, as FichaLibrosCampos2
    ''' rows, or Nothing when the card has none.
    ''' </summary>
    Public Function CargaTemas(ByVal IdFicha As Long) As FichaLibrosCampos2() Implements IAcervo.CargaTemas
        Dim lecta As FichaLibrosCampos2
        Dim registros As New List(Of FichaLibrosCampos2)
        Dim lista As FichaLibrosCampos2(), elstr As String, consultasql As Npgsql.NpgsqlCommand
        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If IdFicha = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                ' Rows are ordered by jerarquia and posicion but not by tag number, so fields of
                ' different tags interleave according to their jerarquia.
                elstr = "select idficha,numetiqueta,subcampo, jerarquia, posicion,indicador1,indicador2, contenido, etiquetasinfo from analisis.etiquetasmarc where (numetiqueta between 600 and 655) and idficha= " & IdFicha & " order by jerarquia, posicion"
                LaConexion.Open()
                consultasql = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                dtrd = consultasql.ExecuteReader()
                If dtrd.HasRows Then
                    While dtrd.Read
                        lecta = New FichaLibrosCampos2
                        With lecta
                            .idficha = IIf(IsDBNull(dtrd("idficha")) = True, "", dtrd("idficha").ToString.Trim)
                            .numetiqueta = IIf(IsDBNull(dtrd("numetiqueta")) = True, 0, dtrd("numetiqueta").ToString.Trim)
                            .subcampo = IIf(IsDBNull(dtrd("subcampo")) = True, 0, dtrd("subcampo").ToString.Trim)
                            .jerarquia = IIf(IsDBNull(dtrd("jerarquia")) = True, 0, dtrd("jerarquia").ToString.Trim)
                            .posicion = IIf(IsDBNull(dtrd("posicion")) = True, 0, dtrd("posicion").ToString.Trim)
                            .indicador1 = IIf(IsDBNull(dtrd("indicador1")) = True, "", dtrd("indicador1").ToString.Trim)
                            .indicador2 = IIf(IsDBNull(dtrd("indicador2")) = True, "", dtrd("indicador2").ToString.Trim)
                            .contenido = IIf(IsDBNull(dtrd("contenido")) = True, 0, dtrd("contenido").ToString.Trim)
                            .etiquetasinfo = IIf(IsDBNull(dtrd("etiquetasinfo")) = True, 0, dtrd("etiquetasinfo").ToString.Trim)
                            registros.Add(lecta)
                        End With
                    End While
                    lista = registros.ToArray
                    Return lista
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Counts, per library, the distinct cards and items that satisfy up to three term/field
    ''' conditions combined with set operators. Each non-empty term/field pair becomes a subquery
    ''' from ObtieneConsultaAvanzada; op1 joins the first two and op2 brings in the third. The
    ''' combined subquery sm1 is wrapped in one of three templates chosen by tipomat, filtered by
    ''' library when idbib is 0 or more, and grouped by library id and name.
    ''' </summary>
    Public Function BusquedaAvanzadaBibliotecas(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal op1 As String, ByVal op2 As String, Optional ByVal tipomat As Integer = 0, Optional ByVal idbib As Integer = 0) As RegistroBiblio() Implements IAcervo.BusquedaAvanzadaBibliotecas

        ' Calcula la cantidad de bibliotecas que tienen fichas que cumplen las condiciones de busqueda 16 = seriadas
        Dim LecturaSql As Npgsql.NpgsqlDataReader
        Dim consulta As String = ""
        Dim consultaespecial As String = ""
        Dim subcadena As String = ""
        Dim condicionBiblio As String = ""
        Dim casobusqueda As Integer = 0
        Dim strError As String = ""
        Dim strCad = ""
        Dim CabMarcA As String = ""
        Dim q1 As String = ""
        Dim q2 As String = ""
        Dim cm3 As String

        Dim term As String = ""
        Dim FichaNext As Long = 0
        Dim sm1 As String = ""
        Dim sm2 As String = ""
        Dim smit As String = ""

        Dim listaFichasBiblio As New List(Of RegistroBiblio)
        Dim regs As New List(Of RegistroBiblio)
        Dim fault As New ABCSISFault
        Dim mensaje As String
        Dim codigoError As Integer


        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                ' Operator codes: '1' is INTERSECT, '2' UNION and '3' EXCEPT. Any other value
                ' leaves q1 or q2 empty.
                If op1 = "1" Then
                    q1 = "INTERSECT"
                End If
                If op1 = "2" Then
                    q1 = " UNION "
                End If
                If op1 = "3" Then
                    q1 = " EXCEPT "
                End If
                If op2 = "1" Then
                    q2 = " INTERSECT "
                End If
                If op2 = "2" Then
                    q2 = " UNION "
                End If
                If op2 = "3" Then
                    q2 = " EXCEPT "
                End If

                If Not (String.IsNullOrEmpty(t1)) And Not (String.IsNullOrEmpty(c1)) Then
                    sm1 = ObtieneConsultaAvanzada(t1, c1)
                End If

                If Not (String.IsNullOrEmpty(t2)) And Not (String.IsNullOrEmpty(c2)) Then


                    sm2 = ObtieneConsultaAvanzada(t2, c2)

                    ' How the second term is attached: op1 '2' or '3' wraps both terms in
                    ' parentheses, giving '(A UNION B)'. op1 '1' with op2 '2' opens a parenthesis,
                    ' 'A INTERSECT( B', which the third term has to close. op1 '1' with op2 empty
                    ' gives 'A INTERSECT B', and other combinations leave sm1 as the first term
                    ' alone.
                    If op1 = "2" Or op1 = "3" Then
                        sm1 = "(" & sm1 & " " & q1 & " " & sm2 & ")"
                    Else
                        If op1 = "1" And op2 = "2" Then
                            sm1 = sm1 & " " & q1 & "( " & sm2
                        Else
                            If op1 = "1" And op2 = "" Then
                                sm1 = sm1 & " " & q1 & " " & sm2
                            End If
                        End If
                    End If
                End If

                If Not (String.IsNullOrEmpty(t3)) And Not (String.IsNullOrEmpty(c3)) Then
                    sm2 = ObtieneConsultaAvanzada(t3, c3)

                    ' With op1 '2' or '3' and op2 '1' or '3', the third term is appended after the
                    ' parenthesised pair: '(A UNION B) INTERSECT C'. With op1 '1' and op2 '2' it
                    ' closes the open parenthesis, giving A INTERSECT (B UNION C). Other
                    ' combinations do not add the third term.
                    If (op1 = "2" And (op2 = "1" Or op2 = "3")) Or (op1 = "3" And (op2 = "1" Or op2 = "3")) Then
                        sm1 = sm1 & " " & q2 & " " & sm2
                    Else

                        If op1 = "1" And op2 = "2" Then
                            sm1 = sm1 & " " & q2 & " " & sm2 & ")"
                        End If
                    End If

                End If

                ' The query head depends on the material. Type 16 starts from analisis.fichas and
                ' reaches items through the holding. A positive type other than 16 starts from
                ' items and also selects a type column whose CASE yields f.idtipomaterial in both
                ' arms. Zero or a negative type starts from items without that column.
                If tipomat = 16 Then
                    cm3 = "select res.idbiblioteca,count(Distinct res.idficha) as titulos,count (Distinct res.no_adqui) as ejemplares, res.nombre from (SELECT distinct t1.idficha, t1.idbiblioteca,ejemplares.no_adqui, bib.nombre FROM    analisis.fichas AS t1 INNER JOIN ( "
                Else
                    If tipomat > 0 And tipomat <> 16 Then
                        cm3 = "select res.idbiblioteca,count(Distinct res.idficha) as titulos,count (Distinct res.no_adqui) as ejemplares, res.nombre from (SELECT distinct t1.idficha,t1.idbiblioteca, t1.no_adqui, bib.nombre, CASE (t1.idtipomaterial) IS NULL WHEN TRUE THEN f.idtipomaterial ELSE f.idtipomaterial END AS idtipomaterial FROM  analisis.ejemplares AS t1 INNER JOIN ("
                    Else
                        cm3 = "select res.idbiblioteca,count(Distinct res.idficha) as titulos,count (Distinct res.no_adqui) as ejemplares, res.nombre from (SELECT distinct t1.idficha,t1.idbiblioteca, t1.no_adqui, bib.nombre FROM  analisis.ejemplares AS t1 INNER JOIN ("
                    End If
                End If
                consulta = cm3 & sm1

                If tipomat = 16 Then ' condicion para seriadas
                    consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca  inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16 "
                Else

                    ' The non-16 body keeps items with accesible 2 or 3 and a card id above 1. The
                    ' left join to analisis.fichas as f supplies the card type used by the type
                    ' filter below.
                    consulta = consulta & " ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha left join catalogos.bibliotecas bib on t1.idbiblioteca=bib.idbiblioteca left join analisis.fichas as f on t1.idficha=f.idficha " & _
                               "WHERE(t1.accesible = 2 Or t1.accesible = 3) AND t1.idficha > 1  "
                    Dim cb2 As String = " "
                    Dim cm4 As String = " "
                    Dim cm5 As String

                    ' The library filter applies whenever idbib is 0 or more. The default 0
                    ' therefore filters on library 0, and only a negative idbib lifts the filter.
                    If idbib >= 0 Then
                        cb2 = " and t1.idbiblioteca= " & idbib
                        consulta = consulta & cb2
                    End If

                    cm5 = " "

                    ' With a positive type, cb2 is appended a second time along with the type
                    ' condition; that is a repeated AND, or a single space when idbib is negative.
                    ' With no type, a UNION branch over analisis.fichas is opened and fed the same
                    ' sm1 subquery, and its tail is added below.
                    If tipomat > 0 Then
                        cm5 = " and f.idtipomaterial=" & tipomat
                        consulta = consulta & cb2 & cm5
                    Else
                        consulta = consulta & " union SELECT distinct t1.idficha, t1.idbiblioteca,ejemplares.no_adqui, bib.nombre FROM    analisis.fichas AS t1 INNER JOIN (  " & sm1
                    End If
                End If


                ' Closes the query. For a positive type, idbib 0 or more adds a condition on
                ' bib.idbiblioteca before closing res. For zero or a negative type, the opened
                ' UNION branch is completed with the type 16 holding join, limited to
                ' t1.idbiblioteca when idbib is 0 or more. Example: tipomat 0 and idbib -1 end
                ' with ... AND t1.idtipomaterial = 16 ) as res group by res.idbiblioteca,
                ' res.nombre order by res.idbiblioteca.
                If idbib >= 0 Then
                    If tipomat > 0 Then
                        consulta = consulta & " and bib.idbiblioteca= " & idbib & ")  as res group by res.idbiblioteca, res.nombre order by res.idbiblioteca "
                    Else
                        consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16 and t1.idbiblioteca= " & idbib & " )  as res group by res.idbiblioteca, res.nombre order by res.idbiblioteca"
                    End If
                Else
                    If tipomat > 0 Then
                        consulta = consulta & ")  as res group by res.idbiblioteca, res.nombre order by res.idbiblioteca "
                    Else
                        consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16   )  as res group by res.idbiblioteca, res.nombre order by res.idbiblioteca"
                    End If
                End If

                LaConexion.Open()
                Dim objSql As New Npgsql.NpgsqlCommand(consulta, LaConexion)
                LecturaSql = objSql.ExecuteReader

                If LecturaSql.HasRows Then
                    While LecturaSql.Read
                        Dim FichasBiblio As New RegistroBiblio

                        With FichasBiblio
                            ' Columns are copied without DBNull checks; late-bound assignment
                            ' converts them to the RegistroBiblio field types.
                            .IdBiblioteca = LecturaSql("idbiblioteca")
                            .Nombre = LecturaSql("nombre")
                            .Registros = LecturaSql("ejemplares")
                            .Fichas = LecturaSql("titulos")
                        End With
                        listaFichasBiblio.Add(FichasBiblio)
                    End While
                    LecturaSql.Close()
                    BusquedaAvanzadaBibliotecas = listaFichasBiblio.ToArray()
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException

            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                If Err.Description.Contains("idxfti") Then
                    Err.Description = "Esta versión es para Postgresql9"
                End If

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception

            Select Case codigoError
                Case 4545
                    mensaje = "Faltan valores en los parámetros de la operación BuscarFicha_Biblio"

                Case Else
                    mensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscarFicha_Biblio"
            fault.TipoProblema = ex.ToString()

            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(mensaje), New FaultCode(codigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns the name of the library with the given id, reading the first row only. It returns
    ''' Nothing when the id is unknown or when a database error with Code 25006 is swallowed.
    ''' </summary>
    Public Function VerBiblioteca(ByVal idbiblio As Integer) As String Implements IAcervo.VerBiblioteca
        Dim strsql As String, ConsultaSql As Npgsql.NpgsqlCommand, LecturaSql As Npgsql.NpgsqlDataReader

        Dim listadoMateriales As New List(Of RegistroMaterial)
        Dim strDesBiblio As String
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                LaConexion.Open()
                strsql = "SELECT idbiblioteca,nombre from catalogos.bibliotecas where idbiblioteca=" & idbiblio
                ConsultaSql = New Npgsql.NpgsqlCommand(strsql, LaConexion)
                LecturaSql = ConsultaSql.ExecuteReader()

                If LecturaSql.HasRows Then
                    LecturaSql.Read()
                    strDesBiblio = LecturaSql("nombre")

                    VerBiblioteca = strDesBiblio
                Else
                    LaConexion.Close()
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                Dim fault As New ABCSISFault
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            Dim fault As New ABCSISFault
            fault.Operacion = "VerBiblioteca"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
        End Try
    End Function
    ''' <summary>
    ''' Checks whether a card has at least one item with idtipomaterial 19 and idcoleccion 28. This
    ''' public method is not part of IAcervo. The result is Integer, so assigning True stores -1
    ''' under VB conversion and Return Nothing yields 0: callers get -1 for a match and 0 otherwise.
    ''' </summary>
    Public Function RegresaEjemplarTipoMaterial(ByVal numficha As Integer) As Integer
        Dim laconsulta As String
        Dim consulta As Npgsql.NpgsqlCommand
        Dim NoExiste As Boolean = False
        Dim CuentaTipoMaterial As Integer = 0
        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If String.IsNullOrEmpty(numficha) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                LaConexion.Open()

                laconsulta = "SELECT fichas.idficha from analisis.fichas INNER JOIN analisis.ejemplares ON fichas.idficha=ejemplares.idficha WHERE ejemplares.idtipomaterial=19 and ejemplares.idcoleccion=28 and fichas.idficha=" & numficha


                consulta = New Npgsql.NpgsqlCommand(laconsulta, LaConexion)
                dtrd = consulta.ExecuteReader()
                If dtrd.HasRows Then
                    RegresaEjemplarTipoMaterial = True

                Else
                    Return Nothing
                End If
            End Using

        Catch ex As Npgsql.NpgsqlException
            ' Code 25006 is swallowed and the function returns 0, the same as no match.
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación BuscaAlumno"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscaEjemplarTipoMaterial"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns one page of up to ten cards that match up to three term/field conditions, optionally
    ''' restricted by material type and library. Every returned record carries the total row count
    ''' in TotalReg. The combined subquery is built as in BusquedaAvanzadaBibliotecas and wrapped in
    ''' a card query. On the same open connection, the method then runs a count over the unpaginated
    ''' text and a second query for the page.
    ''' </summary>
    Public Function BusquedaAvanzadaFicha(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal op1 As String, ByVal op2 As String, Optional ByVal tipomat As Integer = 0, Optional ByVal idbib As Integer = 0, Optional ByVal pagina As Integer = 0) As RegistroABCSISFicha() Implements IAcervo.BusquedaAvanzadaFicha

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As New ABCSISFault
        Dim consulta As String = ""
        Dim consultaespecial As String = ""
        Dim casobusqueda As Integer = 0
        Dim strError As String = ""
        Dim strCad = ""
        Dim CabMarcA As String = ""
        Dim CabMarcB As String = ""
        Dim subq1 As String = ""
        Dim subquerysencilla As String = ""
        Dim querycomp As String = ""
        Dim subqueries As String = ""
        Dim sm1 As String = ""
        Dim sm2 As String = ""
        Dim q1 As String = ""
        Dim q2 As String = ""
        Dim paginacion As Integer
        Dim condicionBiblio As String
        Dim consultaconteo As String
        Dim listaFichas As New List(Of RegistroABCSISFicha), total As Integer
        Dim regs As New List(Of RegistroABCSISFicha)


        ' Converts the zero-based page number to a row offset: pagina 3 becomes OFFSET 30.
        paginacion = pagina * 10
        condicionBiblio = ""
        sm2 = ""
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If op1 = "1" Then
                    q1 = "INTERSECT"
                End If
                If op1 = "2" Then
                    q1 = " UNION "
                End If
                If op1 = "3" Then
                    q1 = " EXCEPT "
                End If
                If op2 = "1" Then
                    q2 = " INTERSECT "
                End If
                If op2 = "2" Then
                    q2 = " UNION "
                End If
                If op2 = "3" Then
                    q2 = " EXCEPT "
                End If

                If Not (String.IsNullOrEmpty(t1)) And Not (String.IsNullOrEmpty(c1)) Then
                    sm1 = ObtieneConsultaAvanzada(t1, c1)
                End If

                ' Unlike the library-count method, the second term is used only when the first is
                ' present, and the third only when the first two are present.
                If Not (String.IsNullOrEmpty(t1)) And Not (String.IsNullOrEmpty(c1)) And Not (String.IsNullOrEmpty(t2)) And Not (String.IsNullOrEmpty(c2)) Then

                    sm2 = ObtieneConsultaAvanzada(t2, c2)
                    If op1 = "2" Or op1 = "3" Then
                        sm1 = "(" & sm1 & " " & q1 & " " & sm2 & ")"
                    Else

                        If op1 = "1" And op2 = "" Then
                            sm1 = sm1 & " " & q1 & " " & sm2
                        Else
                            If op1 = "1" And op2 = "2" Then
                                sm1 = sm1 & " " & q1 & "( " & sm2
                            End If
                        End If

                    End If
                End If

                If Not (String.IsNullOrEmpty(t1)) And Not (String.IsNullOrEmpty(c1)) And Not (String.IsNullOrEmpty(t2)) And Not (String.IsNullOrEmpty(c2)) And Not (String.IsNullOrEmpty(t3)) And Not (String.IsNullOrEmpty(c3)) Then

                    sm2 = ObtieneConsultaAvanzada(t3, c3)
                    If (op1 = "2" And (op2 = "1" Or op2 = "3")) Or (op1 = "3" And (op2 = "1" Or op2 = "3")) Then
                        sm1 = sm1 & " " & q2 & " " & sm2
                    Else
                        If (op1 = "1" And op2 = "2") Then
                            sm1 = sm1 & " " & q2 & " " & sm2 & ")"
                        End If
                    End If
                End If
                ' Type 16 keeps t1.idholding so the page can later be joined through
                ' analisis.holdings to the card that owns the holding. That card's title becomes
                ' titulorev.
                If tipomat = 16 Then
                    CabMarcA = "Select c1.*,c2.idficha as idficharev, c3.titulo as titulorev from (SELECT DISTINCT t1.idficha,t1.idholding, t1.ficha_no, t1.titulo, t1.autor, t1.clasificacion, t1.isbn,ejemplares.idbiblioteca,bib.nombre, " & _
                                " t1.idtipomaterial  AS idtipomaterial  " & _
                                "FROM analisis.fichas AS t1  INNER JOIN ( "
                Else
                    CabMarcA = "SELECT DISTINCT t1.idficha, t1.ficha_no, t1.titulo, t1.autor, t1.clasificacion, t1.isbn,ejemplares.idbiblioteca,bib.nombre, " & _
                                    "t1.idtipomaterial  " & _
                                    "FROM  analisis.fichas AS t1 INNER JOIN ("

                End If
                consulta = CabMarcA & sm1

                ' Ajusta condicion bibliotecas
                If tipomat = 16 Then ' condicion para seriadas

                    consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca  inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16 "
                Else
                    ' In the ON clause AND binds tighter than OR, so the join accepts items with
                    ' accesible 2, or items with accesible 3 on a card whose id is above 1. brep2
                    ' is a placeholder for the WHERE clause built next.
                    consulta = consulta & " ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha left join catalogos.bibliotecas bib on t1.idbiblioteca=bib.idbiblioteca LEFT JOIN analisis.ejemplares ON ejemplares.idficha=t1.idficha and (ejemplares.accesible = 2 Or ejemplares.accesible = 3 AND t1.idficha > 1 )  brep2 "
                    Dim cb2 As String = " "
                    Dim cm3 As String = " "
                    ' WHERE choices: idbib 0 or more with a positive type filters both library and
                    ' type, and idbib 0 or more with zero or a negative type filters the library.
                    ' A negative idbib with a positive type filters the type; otherwise cb2 stays
                    ' a single space and no WHERE is added. As elsewhere, the default idbib 0
                    ' filters on library 0.
                    If idbib >= 0 And tipomat > 0 Then
                        cb2 = " where ejemplares.idbiblioteca= " & idbib & " and t1.idtipomaterial=" & tipomat
                    Else
                        If idbib >= 0 And tipomat <= 0 Then
                            cb2 = " where ejemplares.idbiblioteca= " & idbib
                        Else
                            If idbib < 0 And tipomat > 0 Then
                                cb2 = " where t1.idtipomaterial=" & tipomat
                            End If
                        End If
                    End If

                    consulta = consulta.Replace("brep2", cb2)
                    cm3 = " "
                    ' Only a type of exactly 0 opens the UNION branch over analisis.fichas, which
                    ' brings in type 16 cards through their holdings. Its tail is added in the
                    ' block below.
                    If tipomat = 0 Then
                        consulta = consulta & "union SELECT DISTINCT t1.idficha, t1.ficha_no, t1.titulo, t1.autor, t1.clasificacion, t1.isbn,ejemplares.idbiblioteca,bib.nombre, " & _
                        " t1.idtipomaterial  AS idtipomaterial " & _
                        "FROM  analisis.fichas AS t1 INNER JOIN (  " & sm1
                    End If
                End If
                Dim consultaconteo2 As String = ""
                ' Ajusta condicion bibliotecas
                If idbib >= 0 Then

                    ' Each path builds two texts from the same query: consultaconteo without LIMIT
                    ' for the total, and consulta with LIMIT 10 OFFSET paginacion for the page.
                    ' For type 16 the LIMIT sits inside c1, so the page is cut before the holding
                    ' and its parent card are joined in.
                    If tipomat > 0 And tipomat <> 16 Then
                        consultaconteo = consulta & " ORDER BY idficha"
                        consulta = consulta & " ORDER BY idficha LIMIT 10 OFFSET " & paginacion
                    Else

                        If tipomat = 16 Then
                            consultaconteo = consulta & "  and t1.idbiblioteca=" & idbib & " ORDER BY idficha" & " ) as c1 inner join analisis.holdings as c2 on c1.idholding=c2.idholding inner join analisis.fichas as c3 on c2.idficha= c3.idficha"
                            consulta = consulta & " and t1.idbiblioteca=" & idbib & " ORDER BY idficha" & " LIMIT 10 OFFSET " & paginacion & "  ) as c1 inner join analisis.holdings as c2 on c1.idholding=c2.idholding inner join analisis.fichas as c3 on c2.idficha= c3.idficha"
                        Else

                            ' Completes the opened UNION branch with the type 16 holding join and
                            ' the item library filter. The count and page texts differ only in the
                            ' trailing ORDER BY, LIMIT and OFFSET.
                            consultaconteo = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3 ) and t1.idtipomaterial = 16 and ejemplares.idbiblioteca= " & idbib
                            consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) and t1.idtipomaterial = 16 and ejemplares.idbiblioteca= " & idbib & " ORDER BY idficha LIMIT 10 OFFSET " & paginacion

                        End If

                    End If
                Else

                    If tipomat > 0 Then
                        ' cierre wraps the page as c1 and joins the parent card only when the type
                        ' is 16; for other positive types it is an empty string.
                        Dim cierre As String = IIf(tipomat = 16, " ) as c1 inner join analisis.holdings as c2 on c1.idholding=c2.idholding inner join analisis.fichas as c3 on c2.idficha= c3.idficha", "")
                        consultaconteo = consulta & "  ORDER BY idficha" & cierre
                        consulta = consulta & "  ORDER BY idficha LIMIT 10 OFFSET " & paginacion & cierre
                    Else
                        consultaconteo = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) and t1.idtipomaterial = 16  "
                        consulta = consulta & "ORDER BY idficha ASC) tablota ON tablota.idficha = t1.idficha inner join catalogos.bibliotecas on t1.idbiblioteca=bibliotecas.idbiblioteca inner join analisis.ejemplares on t1.idholding=ejemplares.idholding left join catalogos.bibliotecas bib on ejemplares.idbiblioteca =bib.idbiblioteca where t1.idficha>1  AND (ejemplares.accesible=2 OR ejemplares.accesible=3) and t1.idtipomaterial = 16 ORDER BY idficha LIMIT 10 OFFSET " & paginacion

                    End If
                End If
                Dim total2 As Integer = 0
                LaConexion.Open()

                ' Da conteo de registros efectivo
                consultaconteo = "SELECT count(CM.*) AS total FROM (" & consultaconteo & ") AS CM"
                ' The count runs over the unpaginated query. Because DISTINCT includes the library
                ' id and name, a card held in two libraries counts as two rows, just as it appears
                ' twice across the pages.
                Dim objSql As New Npgsql.NpgsqlCommand(consultaconteo, LaConexion)
                Dim InfoFicha As Npgsql.NpgsqlDataReader

                InfoFicha = objSql.ExecuteReader()
                If InfoFicha.HasRows Then
                    InfoFicha.Read()
                    ' If the count query returns no row, total keeps its default of 0.
                    total = InfoFicha("total")
                End If
                InfoFicha.Close()

                Dim lec As RegistroABCSISFicha

                objSql = New Npgsql.NpgsqlCommand(consulta, LaConexion)
                InfoFicha = objSql.ExecuteReader()

                If InfoFicha.HasRows Then
                    While InfoFicha.Read
                        lec = New RegistroABCSISFicha
                        With lec
                            .ElAutor = IIf(IsDBNull(InfoFicha("autor")) = True, "", InfoFicha("autor"))
                            .LaClasificacion = IIf(IsDBNull(InfoFicha("clasificacion")) = True, "", InfoFicha("clasificacion"))
                            .ElISBN = IIf(IsDBNull(InfoFicha("isbn")) = True, "", InfoFicha("isbn"))
                            .ElTitulo = IIf(IsDBNull(InfoFicha("titulo")) = True, "", InfoFicha("titulo"))
                            .IdFicha = IIf(IsDBNull(InfoFicha("idficha")) = True, 0, InfoFicha("idficha"))
                            .FichaNo = IIf(IsDBNull(InfoFicha("ficha_no")) = True, 0, InfoFicha("ficha_no"))
                            .TipoMaterial = IIf(IsDBNull(InfoFicha("idtipomaterial")) = True, 0, InfoFicha("idtipomaterial"))
                            .Biblioteca = IIf(IsDBNull(InfoFicha("nombre")) = True, "", InfoFicha("nombre"))
                            .idbiblio = IIf(IsDBNull(InfoFicha("idbiblioteca")) = True, 0, InfoFicha("idbiblioteca"))
                            ' titulorev exists only in the type 16 query, so it is read for that
                            ' type alone.
                            If tipomat = 16 Then
                                .TitRev = IIf(IsDBNull(InfoFicha("titulorev")) = True, "", InfoFicha("titulorev"))
                            End If

                        End With
                        listaFichas.Add(lec)
                        lec.TotalReg = total
                    End While
                    InfoFicha.Close()

                    BusquedaAvanzadaFicha = listaFichas.ToArray
                Else
                    ' Nothing also covers a page number beyond the last page.
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException

            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                If Err.Description.Contains("idxfti") Then
                    Err.Description = "Esta versión es para Postgresql9"
                End If

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación BuscarFicha_Biblio"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscarFicha_Biblio"
            fault.TipoProblema = ex.ToString()

            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns one page of up to ten cards matching every word of a free-text search, with the
    ''' total match count in TotalReg and the row offset in PagActual. Words are lower-cased and
    ''' turned into an INTERSECT chain of full-text subqueries. The chain fills two UNION branches:
    ''' cards with directly attached items, and type 16 cards reached through their holding. A count
    ''' over the unpaginated union runs first, then the page query; NumBiblioteca -1, the default,
    ''' means all libraries.
    ''' </summary>
    Public Function BusquedaSimpleFicha(ByVal TerminoDeBusqueda As String, ByVal pagina As Integer, Optional ByVal NumBiblioteca As Integer = -1) As RegistroABCSISFicha() Implements IAcervo.BusquedaSimpleFicha
        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As New ABCSISFault
        Dim CampoSubCadena As Integer = -1

        Dim consulta As String

        Dim Reg As RegistroABCSISFicha
        Dim coleccionRegistros As New List(Of RegistroABCSISFicha)
        Dim CabMarcA As String = ""
        Dim CabMarcB As String = ""
        Dim subQuerySencilla As String = ""
        Dim CamposFaltantes As String = ""
        Dim fmat As String = ""
        Dim subQueries As String = ""
        Dim i As Integer, pag As Integer
        Dim querysinpag As String
        Dim consultatotal As String

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                TerminoDeBusqueda = LCase(TerminoDeBusqueda)
                pag = 10 * pagina
                CabMarcA = "SELECT DISTINCT t1.idficha, t1.ficha_no, t1.titulo, t1.autor, t1.clasificacion, t1.isbn, " & _
                                "t1.idbiblioteca, " & _
                                "t1.idtipomaterial, t2.titulo  AS titulorev " & _
                            "FROM analisis.fichas AS t1 "
                consulta = ""
                subQuerySencilla = ""
                Dim consultaSQL As String = ""

                Dim arpalabras() As String = TerminoDeBusqueda.Split(" "c)

                Dim palabra As String

                For Each palabra In arpalabras
                    consulta = ObtieneConsultaSimple(palabra)

                    subQuerySencilla = subQuerySencilla & consulta
                Next
                subQuerySencilla = Trim(subQuerySencilla)
                i = subQuerySencilla.Length
                ' Removes the trailing ' INTERSECT' left by the last word, exactly 10 characters
                ' after Trim.
                subQuerySencilla = subQuerySencilla.Substring(0, i - 10)


                ' Although ejemplares is LEFT JOINed, the WHERE test on its accesible column drops
                ' cards with no matching item, so only cards with an item of accesible 2 or 3
                ' remain. Here t2 joins on ejemplares.idficha, which equals t1.idficha, so
                ' titulorev repeats the card's own title.
                CamposFaltantes = "INNER JOIN (aqui AND idficha > 1 ORDER BY idficha ASC) tablota " & _
                            "ON tablota.idficha = t1.idficha " & _
                            "INNER JOIN catalogos.bibliotecas ON t1.idbiblioteca = bibliotecas.idbiblioteca " & _
                            " LEFT JOIN analisis.ejemplares ON ejemplares.idficha=t1.idficha " & _
                            "LEFT JOIN analisis.fichas t2 ON t2.idficha=ejemplares.idficha " & _
                            " LEFT JOIN catalogos.bibliotecas bib ON ejemplares.idbiblioteca = bib.idbiblioteca " & _
                            "WHERE t1.idficha > 1 " & _
                            "AND (ejemplares.accesible=2 OR ejemplares.accesible=3) "
                ' The second branch joins items by t1.idholding, so t2 is the card each item under
                ' that holding belongs to, and titulorev carries that card's title. The INTERSECT
                ' chain is wrapped as the derived table res before the join.
                fmat = " UNION SELECT DISTINCT t1.idficha, t1.ficha_no, t1.titulo, t1.autor, t1.clasificacion, t1.isbn, " & _
                "t1.idbiblioteca, " & _
                " t1.idtipomaterial  AS idtipomaterial, t2.titulo  AS titulorev " & _
                "FROM  analisis.fichas AS t1 " & _
                "INNER JOIN (SELECT res.idficha FROM (aqui ) AS res) " & _
                "tablota ON tablota.idficha = t1.idficha  INNER JOIN catalogos.bibliotecas ON t1.idbiblioteca = bibliotecas.idbiblioteca " & _
                "INNER JOIN analisis.ejemplares  ON t1.idholding=ejemplares.idholding LEFT JOIN analisis.fichas t2 ON t2.idficha=ejemplares.idficha " & _
                " LEFT JOIN catalogos.bibliotecas bib ON ejemplares.idbiblioteca = bib.idbiblioteca " & _
                " WHERE t1.idficha > 1 AND (ejemplares.accesible=2 OR ejemplares.accesible=3) AND t1.idtipomaterial = 16 "

                ' A library of 0 or more is applied to both branches as a condition on the item's
                ' library.
                If NumBiblioteca >= 0 Then
                    CamposFaltantes = CamposFaltantes & "   AND ejemplares.idbiblioteca = " & NumBiblioteca
                    fmat = fmat & "  AND ejemplares.idbiblioteca = " & NumBiblioteca
                End If

                ' The trailing ORDER BY idficha sorts the whole UNION. The page text adds LIMIT 10
                ' OFFSET pag to the same union, so the count and the pages cover the same rows.
                querysinpag = CamposFaltantes & fmat & " ORDER BY idficha"
                querysinpag = querysinpag.Replace("aqui", subQuerySencilla)
                fmat = CamposFaltantes & fmat & " ORDER BY idficha LIMIT 10 OFFSET " & pag
                fmat = fmat.Replace("aqui", subQuerySencilla)

                ' If the assembled text contains ERROR, code 2525 is raised, and the general Catch
                ' uses this query text as the fault reason.
                If InStr(fmat, "ERROR") > 0 Then
                    CodigoError = 2525  ' El registro que solicito no existe
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                LaConexion.Open()
                fmat = CabMarcA & fmat
                querysinpag = CabMarcA & querysinpag
                ' The count wraps the unpaginated query as a derived table, so UNION has already
                ' removed duplicate rows before they are counted.
                consultatotal = "SELECT count(CM.*) AS total FROM (" & querysinpag & ") AS CM"

                Dim objSql As New Npgsql.NpgsqlCommand(consultatotal, LaConexion)
                Dim InfoFicha As Npgsql.NpgsqlDataReader, tot As Long

                InfoFicha = objSql.ExecuteReader()
                If InfoFicha.HasRows Then
                    InfoFicha.Read()
                    tot = InfoFicha("total")
                End If
                InfoFicha.Close()

                objSql = New Npgsql.NpgsqlCommand(fmat, LaConexion)
                InfoFicha = objSql.ExecuteReader()

                If InfoFicha.HasRows Then
                    While InfoFicha.Read
                        Reg = New RegistroABCSISFicha
                        With Reg
                            .ElAutor = IIf(IsDBNull(InfoFicha("autor")) = True, "", InfoFicha("autor"))
                            .LaClasificacion = IIf(IsDBNull(InfoFicha("clasificacion")) = True, "", InfoFicha("clasificacion"))
                            .ElISBN = IIf(IsDBNull(InfoFicha("isbn")) = True, "", InfoFicha("isbn"))
                            .ElTitulo = IIf(IsDBNull(InfoFicha("titulo")) = True, "", InfoFicha("titulo"))
                            .IdFicha = IIf(IsDBNull(InfoFicha("idficha")) = True, 0, InfoFicha("idficha"))
                            .FichaNo = IIf(IsDBNull(InfoFicha("ficha_no")) = True, 0, InfoFicha("ficha_no"))
                            .TipoMaterial = IIf(IsDBNull(InfoFicha("idtipomaterial")) = True, 0, InfoFicha("idtipomaterial"))
                            .idbiblio = IIf(IsDBNull(InfoFicha("idbiblioteca")) = True, 0, InfoFicha("idbiblioteca"))
                            .TitRev = IIf(IsDBNull(InfoFicha("titulorev")) = True, "", InfoFicha("titulorev"))

                        End With
                        coleccionRegistros.Add(Reg)
                        ' PagActual receives the row offset rather than the page number, so pagina
                        ' 3 reports 30.
                        Reg.TotalReg = tot
                        Reg.PagActual = pag

                    End While
                    InfoFicha.Close()
                    BusquedaSimpleFicha = coleccionRegistros.ToArray
                Else
                    Return Nothing
                End If
            End Using


        Catch ex As Npgsql.NpgsqlException

            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                If Err.Description.Contains("idxfti") Then
                    Err.Description = "Esta versión es para Postgresql9"
                End If

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación BuscarFicha"

                Case 4546
                    strMensaje = "Debe proporcionar un valor para FichaNext o FichaPrev"

                Case 2525
                    strMensaje = fmat

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación BuscarFicha"
            fault.TipoProblema = ex.ToString()

            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Builds one full-text subquery for a search word and appends ' INTERSECT ' so several calls
    ''' can be concatenated; callers strip the final operator. Backslashes and apostrophes are
    ''' doubled before the word is quoted, so O'Brien becomes 'O''Brien'. plainto_tsquery with the
    ''' espanol configuration turns the word into a query matched against idxfti.
    ''' </summary>
    Public Function ObtieneConsultaSimple(ByVal palabra As String) As String
        Dim subconj As String
        subconj = "SELECT distinct idficha FROM analisis.etiquetasmarc WHERE idxfti @@ plainto_tsquery('espanol', ('" & Replace(Replace(palabra, "\", "\\"), "'", "''") & "')) INTERSECT "
        Return subconj
    End Function
    ''' <summary>
    ''' Builds one full-text subquery for a term, without a trailing set operator; the advanced
    ''' searches put INTERSECT, UNION or EXCEPT between calls. A positive campo adds the condition
    ''' tipo = campo. Callers pass the field as a String, which VB converts to Integer here, so a
    ''' non-numeric value throws. Example: 'sol' with campo 3 gives ... plainto_tsquery('espanol',
    ''' ('sol')) And tipo=3.
    ''' </summary>
    Public Function ObtieneConsultaAvanzada(ByVal palabra As String, ByVal campo As Integer) As String
        Dim subconj As String
        Dim condcam As String = ""
        If campo > 0 Then
            condcam = "And tipo=" & campo & " "
        Else
            condcam = ""
        End If
        subconj = "SELECT distinct idficha FROM analisis.etiquetasmarc WHERE idxfti @@ plainto_tsquery('espanol', ('" & Replace(Replace(palabra, "\", "\\"), "'", "''") & "')) " & condcam
        Return subconj
    End Function
    Public Function LogIn(ByVal NumCta As String, ByVal ElNIP As String) As nombreUsuario Implements IAcervo.LogIn
        Dim laconsulta As String
        Dim consulta As Npgsql.NpgsqlCommand
        Dim NoExiste As Boolean = False
        Dim TotalNoEntregados As Integer = 0
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim noCuenta As String
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0
        Dim nUsuario As nombreUsuario

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If String.IsNullOrEmpty(NumCta) Or String.IsNullOrEmpty(ElNIP) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                nUsuario = New nombreUsuario
                LaConexion.Open()
                noCuenta = SQL_Sin_Apostrofe(NumCta.Trim)
                laconsulta = "SELECT no_cuenta,nombre FROM catalogos.usuarios WHERE no_cuenta = '" & noCuenta & "' and nip = @nip"

                consulta = New Npgsql.NpgsqlCommand(laconsulta, LaConexion)
                consulta.Parameters.AddWithValue("@nip", ElNIP)
                dtrd = consulta.ExecuteReader()

                If dtrd.HasRows Then
                    While dtrd.Read
                        With nUsuario
                            .cuenta = IIf(IsDBNull(dtrd("no_cuenta")) = True, "", dtrd("no_cuenta"))
                            .nombre = IIf(IsDBNull(dtrd("nombre")) = True, "", dtrd("nombre"))
                        End With
                    End While
                    dtrd.Close()
                    LogIn = nUsuario
                Else
                    Return Nothing
                End If

            End Using
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación ValidaUsuario"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación ValidaUsuario"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns the profile of a user by account number, with the school name taken from
    ''' catalogos.escuelas. Because of the INNER JOIN, a user whose idescuela has no school row is
    ''' reported as Nothing, like an unknown account. DBNull text columns become empty strings and
    ''' the others become 0; every error reaches the single general Catch.
    ''' </summary>
    Public Function ObtieneDatosUsuario(ByVal NumCta As String) As datosusuario Implements IAcervo.ObtieneDatosUsuario
        Dim consulta As Npgsql.NpgsqlCommand
        Dim NoExiste As Boolean = False
        Dim TotalNoEntregados As Integer = 0
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim noCuenta As String
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim totalAfectados As Long = 0
        Dim CodigoError As Integer = 0
        Dim ndatosusuario As datosusuario
        Dim elstr As String

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If String.IsNullOrEmpty(NumCta) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                LaConexion.Open()
                noCuenta = SQL_Sin_Apostrofe(NumCta.Trim)
                elstr = "SELECT u.no_cuenta, u.nombre, e.nombre as escuela, u.correo, telefono,notas, inicio_vigencia, fin_vigencia, reserva_actuales FROM catalogos.usuarios as u INNER JOIN catalogos.escuelas as e ON u.idescuela=e.idescuela WHERE no_cuenta= '" & noCuenta & "'"
                consulta = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                dtrd = consulta.ExecuteReader()
                ndatosusuario = New datosusuario

                If dtrd.HasRows Then
                    ' If several rows match, the last one read overwrites the earlier ones.
                    While dtrd.Read()

                        With ndatosusuario
                            .cuenta = IIf(IsDBNull(dtrd("no_cuenta")) = True, "", dtrd("no_cuenta"))
                            .nombre = IIf(IsDBNull(dtrd("nombre")) = True, "", dtrd("nombre"))
                            .escuela = IIf(IsDBNull(dtrd("escuela")) = True, "", dtrd("escuela"))
                            .correo = IIf(IsDBNull(dtrd("correo")) = True, "", dtrd("correo"))
                            .telefono = IIf(IsDBNull(dtrd("telefono")) = True, 0, dtrd("telefono"))
                            .notas = IIf(IsDBNull(dtrd("notas")) = True, 0, dtrd("notas"))
                            .inicio_vigencia = IIf(IsDBNull(dtrd("inicio_vigencia")) = True, 0, dtrd("inicio_vigencia"))
                            .fin_vigengcia = IIf(IsDBNull(dtrd("fin_vigencia")) = True, 0, dtrd("fin_vigencia"))
                            .reserva_actuales = IIf(IsDBNull(dtrd("reserva_actuales")) = True, 0, dtrd("reserva_actuales"))
                        End With
                    End While
                    dtrd.Close()
                    ObtieneDatosUsuario = ndatosusuario
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación ValidaUsuario"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación ValidaUsuario"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Tries to reserve an item for a user: prestamo.checa_ejemplar2 reports the item's state for
    ''' the given library, and that state picks the next step. PD, PIB, PS, INTERBIBLIOTECARIO and
    ''' RESERVADO first call ChecaReservado and return its answer unless it is 'OK', then call
    ''' SiSePuedeReservar. DISPONIBLE goes straight to SiSePuedeReservar, and the remaining known
    ''' states map to fixed messages. Each state yields a message string rather than a fault.
    ''' </summary>
    Public Function Reservar(ByVal NoCta As String, ByVal NiP As String, ByVal NoAdq As String, ByVal IdBiblio As Long) As String Implements IAcervo.Reservar
        Dim LaConsulta As String
        Dim respuesta As String
        Dim SiPuede As Boolean = True
        Dim consulta As Npgsql.NpgsqlCommand
        Dim dtrd As Npgsql.NpgsqlDataReader
        Dim EstatusEjemplar As Object
        Dim CodigoError As Integer = 0
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Dim totalAfectados As Long = 0

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                ' NiP is not checked here; a Nothing NiP makes NiP.Trim throw, and the general
                ' Catch reports it with code 0.
                If String.IsNullOrEmpty(NoCta) Or String.IsNullOrEmpty(NoAdq) Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If

                NoAdq = SQL_Sin_Apostrofe(NoAdq.Trim)
                NoCta = SQL_Sin_Apostrofe(NoCta.Trim)
                NiP = SQL_Sin_Apostrofe(NiP.Trim)

                LaConexion.Open()
                ' The item number is pasted into the function call between quotes and the library
                ' id as a bare number. The first column of the single result row is the state.
                LaConsulta = "SELECT * FROM prestamo.checa_ejemplar2('" & NoAdq & "', " & IdBiblio & ") AS estado"

                consulta = New Npgsql.NpgsqlCommand(LaConsulta, LaConexion)
                dtrd = consulta.ExecuteReader()

                If dtrd.HasRows Then
                    dtrd.Read()
                    EstatusEjemplar = dtrd(0)

                    If EstatusEjemplar = "PD" OrElse EstatusEjemplar = ("PIB") OrElse EstatusEjemplar = ("PS") OrElse EstatusEjemplar = ("INTERBIBLIOTECARIO") Then
                        ' The reader is closed before the helpers reuse LaConexion, because Npgsql
                        ' cannot start another command on a connection while a reader is open.
                        dtrd.Close()
                        respuesta = ChecaReservado(NoAdq, LaConexion)
                        If (respuesta <> "OK") Then
                            Reservar = respuesta
                            Exit Function
                        Else
                            respuesta = SiSePuedeReservar(NoAdq, NoCta, NiP, True, LaConexion, IdBiblio) ' No importa si el ultimo parametro sea true o false en este momento
                            Reservar = respuesta
                        End If

                    ElseIf EstatusEjemplar = "RESERVADO" Then
                        dtrd.Close()
                        respuesta = ChecaReservado(NoAdq, LaConexion)
                        If (respuesta <> "OK") Then
                            Reservar = respuesta
                            Exit Function
                        Else
                            ' RESERVADO passes False as the fourth argument to SiSePuedeReservar,
                            ' where the PD, PIB, PS and INTERBIBLIOTECARIO branch passes True.
                            respuesta = SiSePuedeReservar(NoAdq, NoCta, NiP, False, LaConexion, IdBiblio)
                            Reservar = respuesta
                        End If

                    ElseIf EstatusEjemplar = "DISPONIBLE" Then
                        dtrd.Close()
                        respuesta = SiSePuedeReservar(NoAdq, NoCta, NiP, False, LaConexion, IdBiblio)
                        Reservar = respuesta

                    ElseIf EstatusEjemplar = "NO_EXISTE" Then
                        Reservar = "El ejemplar que intenta reservar no existe"
                    ElseIf EstatusEjemplar = "MANTENIMIENTO" Then
                        Reservar = "El ejemplar que intenta reservar se encuentra en mantenimiento"
                    ElseIf EstatusEjemplar = "NO_PROCESADO" Then
                        Reservar = "El ejemplar que intenta reservar aun no esta procesado en su totalidad, para mayor información pregunte al bibliotecario"
                    ElseIf EstatusEjemplar = "RESERVA" Then
                        Reservar = "El ejemplar que intenta reservar solo esta disponible para consulta en sala"
                    Else
                        Reservar = "Acción desconocida, inténtalo nuevamente"
                    End If
                Else
                    ' When checa_ejemplar2 returns no row, the caller gets this message rather
                    ' than a fault.
                    Reservar = "No se logro ejecutar la funcion para localizar el ejemplar " & Chr(34) & "checa_ejemplar2" & Chr(34)
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación Reservar"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()
            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Reservar"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Reservar"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns every MARC field and subfield of a card ordered by tag, jerarquia and posicion, or
    ''' Nothing when the card has none. Unlike CargaMarc856 and CargaTemas, a null subcampo,
    ''' contenido or etiquetasinfo becomes an empty string, and a null idficha becomes 0.
    ''' </summary>
    Public Function VerFichaCampos2(ByVal IdFicha As Long) As FichaLibrosCampos2() Implements IAcervo.VerFichaCampos2
        Dim lecta As FichaLibrosCampos2
        Dim registros As New List(Of FichaLibrosCampos2)
        Dim lista As FichaLibrosCampos2(), elstr As String, consultasql As Npgsql.NpgsqlCommand

        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If IdFicha = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                elstr = "select idficha,numetiqueta,subcampo, jerarquia, posicion,indicador1,indicador2, contenido, etiquetasinfo from analisis.etiquetasmarc where idficha=" & IdFicha & " order by numetiqueta,jerarquia, posicion "
                LaConexion.Open()
                consultasql = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                dtrd = consultasql.ExecuteReader()
                If dtrd.HasRows Then
                    While dtrd.Read
                        lecta = New FichaLibrosCampos2
                        With lecta
                            .idficha = IIf(IsDBNull(dtrd("idficha")) = True, 0, dtrd("idficha").ToString.Trim)
                            .numetiqueta = IIf(IsDBNull(dtrd("numetiqueta")) = True, 0, dtrd("numetiqueta").ToString.Trim)
                            .subcampo = IIf(IsDBNull(dtrd("subcampo")) = True, "", dtrd("subcampo").ToString.Trim)
                            .jerarquia = IIf(IsDBNull(dtrd("jerarquia")) = True, 0, dtrd("jerarquia").ToString.Trim)
                            .posicion = IIf(IsDBNull(dtrd("posicion")) = True, 0, dtrd("posicion").ToString.Trim)
                            .indicador1 = IIf(IsDBNull(dtrd("indicador1")) = True, "", dtrd("indicador1").ToString.Trim)
                            .indicador2 = IIf(IsDBNull(dtrd("indicador2")) = True, "", dtrd("indicador2").ToString.Trim)
                            .contenido = IIf(IsDBNull(dtrd("contenido")) = True, "", dtrd("contenido").ToString.Trim)
                            .etiquetasinfo = IIf(IsDBNull(dtrd("etiquetasinfo")) = True, "", dtrd("etiquetasinfo").ToString.Trim)
                            registros.Add(lecta)
                        End With
                    End While
                    lista = registros.ToArray
                    Return lista
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Counts the card rows that share a ficha_no; 0 is rejected as missing. The number is quoted
    ''' in the text, and PostgreSQL casts the literal for the comparison. Code 25006 is swallowed
    ''' and yields 0.
    ''' </summary>
    Public Function CuentaIdFichasFichaNo(ByVal FichaNo As Long) As Integer Implements IAcervo.CuentaIdFichasFichaNo
        Dim ConsultaSql As Npgsql.NpgsqlCommand
        Dim consulta As String
        Dim cuenta As Integer

        Dim CodigoError As Integer
        Dim fault As ABCSISFault
        Dim strMensaje As String
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)

                If FichaNo = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                consulta = "SELECT count(*) AS NumIdFichas FROM analisis.fichas where ficha_no= '" & FichaNo & "' "

                LaConexion.Open()

                ConsultaSql = New Npgsql.NpgsqlCommand(consulta, LaConexion)

                cuenta = ConsultaSql.ExecuteScalar()

                If cuenta > 0 Then
                    CuentaIdFichasFichaNo = cuenta
                Else
                    CuentaIdFichasFichaNo = 0
                End If

            End Using

        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then
                fault = New ABCSISFault()
                fault.Operacion = "Operación CuentaEjemplares"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Cuenta Ejemplares"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Cuenta Ejemplares"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Returns up to ten rows for a ficha_no, one per distinct combination of card, title, author,
    ''' classification, item library and item material type. A card with items in two libraries
    ''' therefore appears twice, and cards without items are absent because of the INNER JOIN.
    ''' pagina 1 gives OFFSET 10. DBNull becomes 0 even for the text columns.
    ''' </summary>
    Public Function IdFichasDeFichaNo(ByVal fichano As Long, ByVal pagina As Integer) As FichaNo2() Implements IAcervo.IdFichasDeFichaNo
        Dim lecta As FichaNo2
        Dim registros As New List(Of FichaNo2)
        Dim lista As FichaNo2(), elstr As String, consultasql As Npgsql.NpgsqlCommand
        Dim pag As Integer
        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If fichano = 0 Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                pag = pagina * 10
                elstr = "select distinct f.idficha,titulo, autor, clasificacion,e.idbiblioteca,e.idtipomaterial from analisis.fichas as f inner join analisis.ejemplares as e on f.idficha=e.idficha where f.ficha_no=" & fichano & " order by idficha limit 10 offset " & pag

                LaConexion.Open()
                consultasql = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                dtrd = consultasql.ExecuteReader()
                If dtrd.HasRows Then
                    While dtrd.Read
                        lecta = New FichaNo2
                        With lecta
                            .idficha = IIf(IsDBNull(dtrd("idficha")) = True, 0, dtrd("idficha").ToString.Trim)
                            .titulo = IIf(IsDBNull(dtrd("titulo")) = True, 0, dtrd("titulo").ToString.Trim)
                            .autor = IIf(IsDBNull(dtrd("autor")) = True, 0, dtrd("autor").ToString.Trim)
                            .clasificacion = IIf(IsDBNull(dtrd("clasificacion")) = True, 0, dtrd("clasificacion").ToString.Trim)
                            .idbiblioteca = IIf(IsDBNull(dtrd("idbiblioteca")) = True, 0, dtrd("idbiblioteca").ToString.Trim)
                            .idtipomaterial = IIf(IsDBNull(dtrd("idtipomaterial")) = True, 0, dtrd("idtipomaterial").ToString.Trim)
                            registros.Add(lecta)
                        End With
                    End While
                    lista = registros.ToArray
                    Return lista
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Finds the card of the item with the given acquisition number, bound as a parameter; Nothing
    ''' or "0" is rejected as missing. If several item rows share the number, each read overwrites
    ''' the same FichaNo2 and the last row wins. The CASE yields f.idtipomaterial in both arms, so
    ''' the type reported is always the card's.
    ''' </summary>
    Public Function IdFichasDeNumAdqui(ByVal numadqui As String) As FichaNo2 Implements IAcervo.IdFichasDeNumAdqui
        Dim lecta As FichaNo2
        Dim registros As New List(Of FichaNo2)
        Dim elstr As String, consultasql As Npgsql.NpgsqlCommand

        Dim dtrd As Npgsql.NpgsqlDataReader

        Dim CodigoError As Integer
        Dim strMensaje As String
        Dim fault As ABCSISFault
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                If String.IsNullOrEmpty(numadqui) OrElse numadqui = "0" Then
                    fault = New ABCSISFault
                    CodigoError = 4545
                    Throw New FaultException(Of ABCSISFault)(fault)
                End If
                elstr = "select f.idficha,f.ficha_no,titulo, autor, clasificacion,e.idbiblioteca,CASE (e.idtipomaterial) IS NULL WHEN TRUE THEN f.idtipomaterial ELSE f.idtipomaterial END AS idtipomaterial from analisis.fichas as f inner join analisis.ejemplares as e on f.idficha=e.idficha where e.no_adqui= @numadqui"
                LaConexion.Open()
                consultasql = New Npgsql.NpgsqlCommand(elstr, LaConexion)
                consultasql.Parameters.AddWithValue("@numadqui", numadqui)
                dtrd = consultasql.ExecuteReader()
                lecta = New FichaNo2
                If dtrd.HasRows Then
                    While dtrd.Read
                        With lecta
                            .idficha = IIf(IsDBNull(dtrd("idficha")) = True, 0, dtrd("idficha").ToString.Trim)
                            .fichano = IIf(IsDBNull(dtrd("ficha_no")) = True, 0, dtrd("ficha_no").ToString.Trim)
                            .titulo = IIf(IsDBNull(dtrd("titulo")) = True, 0, dtrd("titulo").ToString.Trim)
                            .autor = IIf(IsDBNull(dtrd("autor")) = True, 0, dtrd("autor").ToString.Trim)
                            .clasificacion = IIf(IsDBNull(dtrd("clasificacion")) = True, 0, dtrd("clasificacion").ToString.Trim)
                            .idbiblioteca = IIf(IsDBNull(dtrd("idbiblioteca")) = True, 0, dtrd("idbiblioteca").ToString.Trim)
                            .idtipomaterial = IIf(IsDBNull(dtrd("idtipomaterial")) = True, 0, dtrd("idtipomaterial").ToString.Trim)
                        End With
                    End While
                    IdFichasDeNumAdqui = lecta
                Else

                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                fault = New ABCSISFault()
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            fault = New ABCSISFault()

            Select Case CodigoError

                Case 4545
                    strMensaje = "Faltan valores en los parámetros de la operación Disponibilidad2"

                Case Else
                    strMensaje = Err.Description

            End Select
            fault.Operacion = "Operación Disponibilidad2"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(strMensaje), New FaultCode(CodigoError))
        End Try
    End Function
    ''' <summary>
    ''' Tells whether palabra begins inside the value of some href=" attribute, comparing
    ''' case-insensitively. For each href=" found, it looks for palabra from that position and for
    ''' the closing quote from pos + 6, the first character of the value. It succeeds when palabra
    ''' starts after pos and before that quote. Example: in &lt;a href="x/sol"&gt;, pos is 4, the
    ''' quote closes at 15 and 'sol' starts at 12, so the result is True.
    ''' </summary>
    Public Function EstaEnEnlace(ByVal cadena As String, ByVal palabra As String) As Boolean
        Dim pos, inicio, fin As Integer
        inicio = 1
        pos = InStr(inicio, cadena, "href=" & Chr(34), vbTextCompare)
        While (pos > 0)
            ' InStr returns 0 when palabra is absent, which fails inicio > pos. A match beyond
            ' this link's closing quote fails inicio < fin, and the loop moves on to the next
            ' href.
            inicio = InStr(pos, cadena, palabra, vbTextCompare)
            fin = InStr(pos + 6, cadena, Chr(34), vbTextCompare)
            If (inicio > pos And inicio < fin) Then
                Return True
            End If
            pos = InStr(pos + 1, cadena, "href=" & Chr(34), vbTextCompare)
        End While
        Return False
    End Function
    ''' <summary>
    ''' Whole-word test for a match of Pal that starts at 1-based position i in Cad. It fails when
    ''' the character just before or just after the match is a letter a-z or A-Z or a digit, as
    ''' matched by Like. Example: in 'casa grande', Pal 'casa' at i 1 passes because position 5 is a
    ''' space; in 'casas' it fails because position 5 is 's'.
    ''' </summary>
    Private Function InStrPal(ByVal i As Integer, ByVal Cad As String, ByVal Pal As String) As Boolean
        Dim caracter As String
        InStrPal = True
        If (i > 1) Then
            caracter = Mid(Cad, i - 1, 1)
            If caracter Like "[a-z]" Or caracter Like "[A-Z]" Or caracter Like "[0-9]" Then
                InStrPal = False
            End If
        End If
        ' The after-match check runs only when a character follows the match, so a match ending at
        ' the last character counts as a word end.
        If (i + Len(Pal) <= Len(Cad)) Then
            caracter = Mid(Cad, i + Len(Pal), 1)
            If caracter Like "[a-z]" Or caracter Like "[A-Z]" Or caracter Like "[0-9]" Then
                InStrPal = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs cadSQL on the caller's open connection and returns its reader, which the caller reads
    ''' and closes. When cadConteo is given, it is appended to 'SELECT count(*) as total ', so it
    ''' must start with the FROM clause, and the count goes to registrosAfectados; otherwise
    ''' registrosAfectados is 0. Errors are not thrown: MsgError gets the message and the result is
    ''' Nothing.
    ''' </summary>
    Public Function ExecuteSQLrs(ByVal cadSQL As String, ByVal LaConexion As Npgsql.NpgsqlConnection, ByRef MsgError As String, Optional ByRef registrosAfectados As Long = 0, Optional ByVal cadConteo As String = "") As Npgsql.NpgsqlDataReader
        Dim cmb As Npgsql.NpgsqlCommand, rs As Npgsql.NpgsqlDataReader
        Dim consulta As String
        MsgError = ""
        Try
            If cadConteo <> "" Then
                consulta = "SELECT count(*) as total " & cadConteo
                cmb = New Npgsql.NpgsqlCommand(consulta, LaConexion)
                rs = cmb.ExecuteReader()
                If rs.HasRows = True Then
                    rs.Read()
                    registrosAfectados = rs("total")
                End If
            Else
                registrosAfectados = 0
            End If
            cmb = New Npgsql.NpgsqlCommand(cadSQL, LaConexion)
            rs = cmb.ExecuteReader()
            ExecuteSQLrs = rs
        Catch ex As Exception
            MsgError = "Ocurrió la siguiente excepción: " & ex.Message & " [Function] ExecuteSQLrs"
            ExecuteSQLrs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Converts a field value according to queTipo, substituting a default for DBNull: 1 for entero
    ''' and Real, an empty string for Cadena, Nothing for fecha and False for Booleano. The numeric,
    ''' string and boolean branches read queCampo.Item(0), a late-bound call, while the date branch
    ''' uses queCampo itself. Every result passes through the String cadRes, so the caller receives
    ''' text such as "True" or "12". Exceptions set MsgError and return Nothing.
    ''' </summary>
    Public Function VBchkNULL(ByVal queCampo As Object, ByVal queTipo As tiposDatos, ByRef MsgError As String, Optional ByVal EstiloFecha As String = "") As Object
        Dim cadRes As String
        MsgError = ""
        Try
            cadRes = ""
            'Para prevenir errores de tipo en la conversión de datos se hace el casting explicito de los campos
            Select Case queTipo
                Case tiposDatos.entero, tiposDatos.Real
                    If IsDBNull(queCampo) Then
                        cadRes = 1
                    Else
                        cadRes = CInt(queCampo.Item(0)) + 0 'Se suma cero para que me permita convertir a valor
                    End If
                Case tiposDatos.Cadena
                    If IsDBNull(queCampo) Then
                        cadRes = ""
                    Else
                        cadRes = queCampo.Item(0)
                    End If
                Case tiposDatos.fecha
                    If IsDBNull(queCampo) Then
                        cadRes = Nothing
                    Else
                        If IsDate(queCampo) Then
                            ' ISO gives a 24-hour yyyy-MM-dd HH:mm:ss, and LATIN or an empty style
                            ' gives dd/MM/yyyy. US gives MM-dd-yyyy hh:mm:ss on a 12-hour clock
                            ' with no AM/PM marker. Any other style leaves cadRes as the empty
                            ' string, and UCase makes the style name case-insensitive.
                            Select Case UCase(EstiloFecha)
                                Case "ISO"
                                    cadRes = Format(CDate(queCampo), "yyyy-MM-dd HH:mm:ss")
                                Case "LATIN", ""
                                    cadRes = Format(CDate(queCampo), "dd/MM/yyyy") 'primer caso
                                Case "US"
                                    cadRes = Format(CDate(queCampo), "MM-dd-yyyy hh:mm:ss")
                            End Select
                        Else
                            cadRes = Nothing
                        End If
                    End If
                Case tiposDatos.Booleano
                    If IsDBNull(queCampo) Then
                        cadRes = False
                    Else
                        If queCampo.Item(0) = True Then
                            cadRes = True
                        Else
                            cadRes = False
                        End If
                    End If
            End Select
            VBchkNULL = cadRes
        Catch ex As Exception
            MsgError = "Ocurrió la siguiente excepción " & ex.Message & " [Funcion] VBchkNULL"
            VBchkNULL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Copies every remaining row of a reader into a two-dimensional Object array, with columns in
    ''' the first dimension and rows in the second, because ReDim Preserve can change only the last
    ''' dimension. Example: 3 rows of 13 columns give vec(12, 2) and cantNumAdquis 3. With no rows
    ''' vec stays Nothing, UBound throws, and the Catch sets cantNumAdquis to -1 and returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNumAdquisFromRS(ByVal elRSNum As Npgsql.NpgsqlDataReader, ByRef msgError As String, Optional ByRef cantNumAdquis As Long = 0, Optional ByVal Conexion As Npgsql.NpgsqlConnection = Nothing) As Object
        Dim vec(,) As Object, i As Integer
        msgError = ""
        Try
            vec = Nothing
            i = 0
            While elRSNum.Read
                ReDim Preserve vec(elRSNum.FieldCount - 1, i)
                For j As Integer = 0 To elRSNum.FieldCount - 1
                    vec(j, i) = elRSNum(j)
                Next
                i = i + 1
            End While
            cantNumAdquis = UBound(vec, 2) + 1
            msgError = ""
            GetNumAdquisFromRS = vec
        Catch ex As Exception
            cantNumAdquis = -1
            msgError = "Ocurrió la siguiene excepción: " & ex.Message & " [Funcion] GetNumAdquisFromRS"
            GetNumAdquisFromRS = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the items of a card into F through the caller's open connection. Type 15 selects the
    ''' serial columns ordered by library and year descending; other types select tomo, volumen and
    ''' ejemplar. With no rows, NumAdqui becomes a 1x1 array holding "&lt;NULL&gt;" and the result
    ''' is 0; otherwise it is the array from GetNumAdquisFromRS and the row count. The count is also
    ''' stored in F.NumEjemplares, and exceptions set strError and return -1.
    ''' </summary>
    Public Function CargarEjemplaresFicha(ByVal elIDFicha As Long, ByRef F As FichaLibros, ByVal LaConexion As Npgsql.NpgsqlConnection, ByRef strError As String) As Long
        Dim strSql As String, totalRegs As Long, MsgError As String, Reg As Npgsql.NpgsqlCommand, rsNumAdquis As Npgsql.NpgsqlDataReader

        ' NumAdqui is reset before the query, so a failed query does not leave a previous card's
        ' items in F.
        F.NumAdqui = vbNull
        strError = ""
        Try
            If F.TipoMaterial = 15 Then
                strSql = "SELECT e.idejemplar,e.idficha,e.ficha_no,e.no_adqui,e.fechaingreso,e.idbiblioteca,e.idescuela,e.idcoleccion,e.accesible,e.analista,e.revanio,e.revvol,e.revnum,e.revejemplar,e.revnumespecial,e.revnotaejemplar FROM analisis.ejemplares e WHERE e.idficha=" & elIDFicha & " ORDER BY e.idbiblioteca,e.revanio DESC,e.revvol,e.revnum,e.revejemplar"
            Else
                strSql = "SELECT e.idejemplar,e.idficha,e.ficha_no,e.no_adqui,e.fechaingreso,e.idbiblioteca,e.idescuela,e.idcoleccion,e.accesible,e.analista,e.ejemplar,e.volumen,e.tomo FROM analisis.ejemplares e WHERE e.idficha=" & elIDFicha & " ORDER BY e.idbiblioteca,e.tomo,e.volumen,e.ejemplar ASC"
            End If

            Reg = New Npgsql.NpgsqlCommand(strSql, LaConexion)
            rsNumAdquis = Reg.ExecuteReader()
            If Not rsNumAdquis.HasRows Then
                ReDim F.NumAdqui(0, 0)
                F.NumAdqui(0, 0) = "<NULL>" 'No Adqui
                CargarEjemplaresFicha = 0
            Else
                MsgError = ""
                F.NumAdqui = GetNumAdquisFromRS(rsNumAdquis, MsgError, totalRegs, LaConexion)
                If MsgError = "" Then
                    strError = ""
                Else
                    strError = MsgError
                End If

                ' If GetNumAdquisFromRS failed, totalRegs is -1 and strError carries its message.
                ' The caller then sees -1 with a message rather than an exception.
                CargarEjemplaresFicha = totalRegs
            End If
            F.NumEjemplares = totalRegs
            rsNumAdquis.Close()
        Catch ex As Exception
            strError = "Ocurrió la siguiente excepción: " & ex.Message & " [Funcion] CargarEjemplaresFicha"
            CargarEjemplaresFicha = -1
        End Try
    End Function
    ''' <summary>
    ''' Shared handler for XML schema validation events that writes errors and warnings to the
    ''' console. XmlSeverityType has just these two values, so every event is written.
    ''' </summary>
    Public Shared Sub ValidationEventHandler(
  ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case Xml.Schema.XmlSeverityType.Error
                Console.WriteLine("Error: {0}", e.Message)
            Case Xml.Schema.XmlSeverityType.Warning
                Console.WriteLine("Warning {0}", e.Message)
        End Select
    End Sub
    ''' <summary>
    ''' Returns fixed version text without touching the database.
    ''' </summary>
    Public Function ABCSIS_Version() As String Implements IAcervo.ABCSIS_Version
        Return "ABCSIS Version: 2"
    End Function
    ''' <summary>
    ''' Lists the libraries ordered by name, skipping any whose name begins with [* or [-. An empty
    ''' table, or a swallowed database error with Code 25006, yields Nothing. If every row is
    ''' skipped, the result is an empty array rather than Nothing.
    ''' </summary>
    Public Function ListarBibliotecas() As RegistroBiblio() Implements IAcervo.ListarBibliotecas
        Dim CadLista As String, ConsultaSql As Npgsql.NpgsqlCommand, LecturaSql As Npgsql.NpgsqlDataReader
        Dim listado As New List(Of RegistroBiblio)

        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                Dim Reg As RegistroBiblio
                LaConexion.Open()
                'Esta instruccion extrae los datos de la biblioteca 
                CadLista = "SELECT idbiblioteca, nombre FROM catalogos.bibliotecas ORDER BY nombre"
                ConsultaSql = New Npgsql.NpgsqlCommand(CadLista, LaConexion)
                LecturaSql = ConsultaSql.ExecuteReader()

                If LecturaSql.HasRows Then
                    While LecturaSql.Read
                        If (Left(LecturaSql("nombre"), 2) <> "[*") And (Left(LecturaSql("nombre"), 2) <> "[-") Then
                            Reg = New RegistroBiblio
                            With Reg
                                .IdBiblioteca = IIf(IsDBNull(LecturaSql("idbiblioteca")) = True, 0, LecturaSql("idbiblioteca"))
                                .Nombre = IIf(IsDBNull(LecturaSql("nombre")) = True, "", LecturaSql("nombre").ToString.Trim)
                            End With
                            listado.Add(Reg)
                        End If
                    End While
                    ListarBibliotecas = listado.ToArray
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                Dim fault As New ABCSISFault
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()

                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            Dim fault As New ABCSISFault
            fault.Operacion = "Operación ListarBibliotecas"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
        End Try
    End Function
    ''' <summary>
    ''' Lists every material type ordered by id, with its trimmed name. Unlike ListarBibliotecas no
    ''' rows are skipped, and an empty table gives Nothing.
    ''' </summary>
    Public Function ListarMateriales() As RegistroMaterial() Implements IAcervo.ListarMateriales
        Dim CadListaMateriales As String, ConsultaSqlMateriales As Npgsql.NpgsqlCommand, LecturaSqlMateriales As Npgsql.NpgsqlDataReader
        Dim listadoMateriales As New List(Of RegistroMaterial)
        Try
            Using LaConexion As New Npgsql.NpgsqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("PostgreSQLProvider").ConnectionString)
                LaConexion.Open()
                Dim Reg As RegistroMaterial
                CadListaMateriales = "SELECT idtipomaterial, nombre FROM catalogos.tiposmateriales ORDER BY idtipomaterial ASC"
                ConsultaSqlMateriales = New Npgsql.NpgsqlCommand(CadListaMateriales, LaConexion)
                LecturaSqlMateriales = ConsultaSqlMateriales.ExecuteReader()

                If LecturaSqlMateriales.HasRows Then
                    While LecturaSqlMateriales.Read
                        Reg = New RegistroMaterial
                        With Reg
                            .IdMaterial = IIf(IsDBNull(LecturaSqlMateriales("idtipomaterial")) = True, 0, LecturaSqlMateriales("idtipomaterial"))
                            .Material = IIf(IsDBNull(LecturaSqlMateriales("nombre")) = True, "", LecturaSqlMateriales("nombre").ToString.Trim)
                        End With
                        listadoMateriales.Add(Reg)
                    End While
                    ListarMateriales = listadoMateriales.ToArray
                Else
                    Return Nothing
                End If
            End Using
        Catch ex As Npgsql.NpgsqlException
            If ex.Code <> 25006 Then

                Dim fault As New ABCSISFault
                fault.Operacion = "Operación ListarBibliotecas"
                fault.TipoProblema = ex.ToString()
                Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
            End If
        Catch ex As Exception
            Dim fault As New ABCSISFault
            fault.Operacion = "Operación ListarMateriales"
            fault.TipoProblema = ex.ToString()
            Throw New FaultException(Of ABCSISFault)(fault, New FaultReason(Err.Description), New FaultCode(4545))
        End Try
    End Function
End Class
