Imports System.ServiceModel

''' <summary>
''' Clients reach the service over a BasicHttpBinding, and parameters and results cross the wire as
''' the data contracts in Dts_Acervo.
''' </summary>
<ServiceContract()>
Public Interface IAcervo

    ''' <summary>
    ''' A blank argument raises an ABCSISFault whose Operacion names the operation, but a refused
    ''' reservation comes back as the returned string.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function Reservar(ByVal NoCta As String, ByVal NiP As String, ByVal NoAdq As String, ByVal IdBiblio As Long) As String
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BuscaAlumno(ByVal NoCta As String) As Boolean
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BuscaUsuario(ByVal usuario As String) As registroUsuario
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function GrabaUsuario(ByVal contrasenia As String, ByVal usuario As String, ByVal salt As String) As Boolean
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function ObtieneDatosUsuario(ByVal NumCta As String) As datosusuario
    ''' <summary>
    ''' Optional defaults are filled in by the caller's compiler, so a caller that omits
    ''' NumBiblioteca sends -1, which searches every library; pagina is zero-based, ten rows a page.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BusquedaSimpleFicha(ByVal termino As String, ByVal pagina As Integer, Optional ByVal NumBiblioteca As Integer = -1) As RegistroABCSISFicha()
    ''' <summary>
    ''' In the tests field "1" finds titles and "2" finds authors; tipomat 16 with idbib -1 searches
    ''' serial issues in all libraries, and no match returns Nothing.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BusquedaAvanzadaFicha(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal op1 As String, ByVal op2 As String, Optional ByVal tipomat As Integer = 0, Optional ByVal idbib As Integer = 0, Optional ByVal pagina As Integer = 0) As RegistroABCSISFicha()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BusquedaSimpleBibliotecas(ByVal termino As String) As RegistroBiblio()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function BusquedaAvanzadaBibliotecas(ByVal t1 As String, ByVal t2 As String, ByVal t3 As String, ByVal c1 As String, ByVal c2 As String, ByVal c3 As String, ByVal op1 As String, ByVal op2 As String, Optional ByVal tipomat As Integer = 0, Optional ByVal idbib As Integer = 0) As RegistroBiblio()
    ''' <summary>
    ''' An idficha of 0 faults as a missing value.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function Disponibilidad2(ByVal idficha As Long, ByVal TipoMaterial As Integer, ByVal idbiblioteca As Integer, ByVal pagina As Integer) As RegistroABCSISEjemplares()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CuentaEjemplares(ByVal IdFicha As Long, ByVal idbiblioteca As Integer, Optional ByVal idmat As Integer = 0) As Integer
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CuentaElAcervo() As cuentaAcervo
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CuentaIdFichasFichaNo(ByVal FichaNo As Long) As Integer
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function VerFichaCampos2(ByVal IdFicha As Long) As FichaLibrosCampos2()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CargaMarc856(ByVal IdFicha As Long) As FichaLibrosCampos2()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function CargaTemas(ByVal IdFicha As Long) As FichaLibrosCampos2()
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function IdFichasDeFichaNo(ByVal FichaNo As Long, ByVal pagina As Integer) As FichaNo2()
    ''' <summary>
    ''' Returns Nothing for an accession number that no copy has.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function IdFichasDeNumAdqui(ByVal numadqui As String) As FichaNo2
    ''' <summary>
    ''' Returns Nothing on a wrong NIP; its missing-value fault names ValidaUsuario.
    ''' </summary>
    <OperationContract(), FaultContract(GetType(ABCSISFault))>
    Function LogIn(ByVal NumCta As String, ByVal ElNIP As String) As nombreUsuario

    ''' <summary>
    ''' The four operations from here down declare no ABCSISFault contract.
    ''' </summary>
    <OperationContract()>
    Function ABCSIS_Version() As String
    <OperationContract()>
    Function ListarBibliotecas() As RegistroBiblio()
    <OperationContract()>
    Function ListarMateriales() As RegistroMaterial()
    <OperationContract()>
    Function VerBiblioteca(ByVal idbiblio As Integer) As String
End Interface
