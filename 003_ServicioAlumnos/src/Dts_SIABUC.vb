''' <summary>
''' Defines plain records as data contracts, with public fields instead of properties; each field is
''' marked DataMember, so the DataContract serializer writes and reads it by name. The classes hold
''' no logic and none refers to another; whatever code builds them fills each field directly.
''' Unassigned fields keep their defaults: zero for numbers, Date.MinValue for dates and Nothing for
''' strings.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISMulta
    ''' <summary>
    ''' Long holds only whole numbers, so an amount with a fractional part cannot be stored here.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public Monto As Long
    <System.Runtime.Serialization.DataMember()> Public Observacion As String
    <System.Runtime.Serialization.DataMember()> Public FechaBloqueo As Date

End Class

''' <summary>
''' Each of the three counts is a whole-number Long and starts at zero.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISAdeudo
    <System.Runtime.Serialization.DataMember()> Public multas As Long
    <System.Runtime.Serialization.DataMember()> Public prestamosactivos As Long
    <System.Runtime.Serialization.DataMember()> Public prestamospasados As Long

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISpPendientes
    <System.Runtime.Serialization.DataMember()> Public idbiblio As Integer
    <System.Runtime.Serialization.DataMember()> Public NumAdqui As String
    <System.Runtime.Serialization.DataMember()> Public Titulo As String
    <System.Runtime.Serialization.DataMember()> Public Clasificacion As String
    <System.Runtime.Serialization.DataMember()> Public FPrestamo As Date
    <System.Runtime.Serialization.DataMember()> Public FEntrega As Date
    ''' <summary>
    ''' Byte limits the count to 0 through 255; a conversion such as CByte(256) throws
    ''' OverflowException.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()> Public Renovaciones As Byte
    <System.Runtime.Serialization.DataMember()> Public TipoPrestamo As String

End Class

''' <summary>
''' Has the same first four fields as RegistroABCSISpPendientes but no dates or loan details.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISReservado
    <System.Runtime.Serialization.DataMember()> Public idbiblio As Integer
    <System.Runtime.Serialization.DataMember()> Public NumAdqui As String
    <System.Runtime.Serialization.DataMember()> Public Titulo As String
    <System.Runtime.Serialization.DataMember()> Public Clasificacion As String

End Class

''' <summary>
''' The members are declared in a different order from RegistroABCSISpPendientes, but with no Order
''' set the serializer writes them alphabetically, so declaration order does not change the output.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISpHistoricos
    <System.Runtime.Serialization.DataMember()> Public NumAdqui As String
    <System.Runtime.Serialization.DataMember()> Public Titulo As String
    <System.Runtime.Serialization.DataMember()> Public Clasificacion As String
    <System.Runtime.Serialization.DataMember()> Public FPrestamo As Date
    <System.Runtime.Serialization.DataMember()> Public FDevolucion As Date
    <System.Runtime.Serialization.DataMember()> Public TipoPrestamo As String
    <System.Runtime.Serialization.DataMember()> Public Renovaciones As Byte
    <System.Runtime.Serialization.DataMember()> Public TipoMaterial As String

End Class

<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISEscuela
    <System.Runtime.Serialization.DataMember()> Public IdEscuela As Integer
    <System.Runtime.Serialization.DataMember()> Public Nombre As String

End Class

''' <summary>
''' All four fields are strings, so Estado carries its value as text rather than a number or flag.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class RegistroABCSISDatosCuenta
    <System.Runtime.Serialization.DataMember()> Public Cuenta As String
    <System.Runtime.Serialization.DataMember()> Public Nombre As String
    <System.Runtime.Serialization.DataMember()> Public Dependencia As String
    <System.Runtime.Serialization.DataMember()> Public Estado As String

End Class
