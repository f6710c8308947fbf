''' <summary>
''' Holds two strings, an operation and a problem type, as a data contract; only the two DataMember
''' properties are serialized, and the private backing fields are read and written only through
''' them.
''' </summary>
<System.Runtime.Serialization.DataContract()> Public Class ABCSISFault
    Dim f_operacion As String
    Dim f_tipoproblema As String

    <System.Runtime.Serialization.DataMember()> Public Property Operacion() As String
        Get
            Return f_operacion
        End Get
        Set(ByVal value As String)
            f_operacion = value
        End Set
    End Property
    <System.Runtime.Serialization.DataMember()> Public Property TipoProblema() As String
        Get
            Return f_tipoproblema
        End Get
        Set(ByVal value As String)
            f_tipoproblema = value
        End Set
    End Property
End Class
