' A WCF service contract for account-based operations: user validation, debt, fines, reservations,
' pending and historical loans, registration, renewal and reservation cancellation. Most queries
' are keyed by an account-number string. Operations marked with FaultContract can return
' ABCSISFault details that clients receive as typed faults.
Imports System.ServiceModel

' NOTE: If you change the interface name "IAlumno" here, you must also update the reference to "IAlumno" in Web.config.
<ServiceContract()>
Public Interface IAlumno

    ''' <summary>
    ''' Returns a Byte status, while ValidaUsuario2 returns a full account record for the same
    ''' inputs.
    ''' </summary>
    <OperationContract()>
    Function ValidaUsuario(ByVal NoCta As String, ByVal NiP As String) As Byte
    <OperationContract()>
    Function VAdeudo(ByVal NoCta As String) As RegistroABCSISAdeudo
    <OperationContract()>
    Function VMulta(ByVal NoCta As String) As RegistroABCSISMulta()
    <OperationContract()>
    Function ListarReservados(ByVal NoCta As String) As RegistroABCSISReservado()
    <OperationContract()>
    Function PPendientes(ByVal NoCta As String) As RegistroABCSISpPendientes()
    ''' <summary>
    ''' The date range is sent as strings, so their format is agreed with the implementation, not
    ''' checked by the contract.
    ''' </summary>
    <OperationContract()>
    Function PHistoricos(ByVal NoCta As String, ByVal FInicio As String, ByVal FFin As String) As RegistroABCSISpHistoricos()

    ''' <summary>
    ''' Clients receive typed ABCSISFault details only from operations declaring this attribute, and
    ''' other faults arrive untyped.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function RegUsuario(ByVal NumCuenta As String, ByVal Nombre As String, ByVal Escuela As Integer, ByVal Correo As String, ByVal Domicilio As String, ByVal Colonia As String, ByVal Ciudad As String, ByVal CodPos As String, ByVal Telefono As String, ByVal NumGrupo As Integer, ByVal VigenciaIni As String, ByVal VigenciaFin As String) As String

    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function ListarEscuelas(ByVal IdBiblio As Integer) As RegistroABCSISEscuela()

    ''' <summary>
    ''' The empty-string default of login only helps callers of this interface in code. In the
    ''' service contract it is an ordinary parameter that clients still send.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function Renovar(ByVal NoCta As String, ByVal ElNiP As String, ByVal NoAdq As String, ByVal RenovarUnaVez As Boolean, ByVal IdBiblio As Long, ByVal antesUltimoDia As Boolean, Optional ByVal login As String = "") As String
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CancelarLaReservacion(ByVal NoCta As String, ByVal ElNiP As String, ByVal NoAdq As String, ByVal idBiblio As Integer) As String

    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CancelarReservVencidos(ByVal NoCta As String) As String

    ''' <summary>
    ''' Takes no account number, unlike CancelarReservVencidos.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CancelarReservVencidosT() As String

    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function ValidaUsuario2(ByVal NoCta As String, ByVal NiP As String) As RegistroABCSISDatosCuenta

    <OperationContract>
    Function ABCSIS_Version() As String
End Interface
