namespace CatalogoWeb.ServicioAcervo {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ServicioAcervo.IAcervo")]
    public interface IAcervo {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/Reservar", ReplyAction="http://tempuri.org/IAcervo/ReservarResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/ReservarABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        string Reservar(string NoCta, string NiP, string NoAdq, long IdBiblio);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BuscaAlumno", ReplyAction="http://tempuri.org/IAcervo/BuscaAlumnoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BuscaAlumnoABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        bool BuscaAlumno(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BuscaUsuario", ReplyAction="http://tempuri.org/IAcervo/BuscaUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BuscaUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.registroUsuario BuscaUsuario(string usuario);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/GrabaUsuario", ReplyAction="http://tempuri.org/IAcervo/GrabaUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/GrabaUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        bool GrabaUsuario(string contrasenia, string usuario, string salt);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/ObtieneDatosUsuario", ReplyAction="http://tempuri.org/IAcervo/ObtieneDatosUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/ObtieneDatosUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.datosusuario ObtieneDatosUsuario(string NumCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BusquedaSimpleFicha", ReplyAction="http://tempuri.org/IAcervo/BusquedaSimpleFichaResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BusquedaSimpleFichaABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.RegistroABCSISFicha[] BusquedaSimpleFicha(string termino, int pagina, int NumBiblioteca);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BusquedaAvanzadaFicha", ReplyAction="http://tempuri.org/IAcervo/BusquedaAvanzadaFichaResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BusquedaAvanzadaFichaABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.RegistroABCSISFicha[] BusquedaAvanzadaFicha(string t1, string t2, string t3, string c1, string c2, string c3, string op1, string op2, int tipomat, int idbib, int pagina);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BusquedaSimpleBibliotecas", ReplyAction="http://tempuri.org/IAcervo/BusquedaSimpleBibliotecasResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BusquedaSimpleBibliotecasABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.RegistroBiblio[] BusquedaSimpleBibliotecas(string termino);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/BusquedaAvanzadaBibliotecas", ReplyAction="http://tempuri.org/IAcervo/BusquedaAvanzadaBibliotecasResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/BusquedaAvanzadaBibliotecasABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.RegistroBiblio[] BusquedaAvanzadaBibliotecas(string t1, string t2, string t3, string c1, string c2, string c3, string op1, string op2, int tipomat, int idbib);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/Disponibilidad2", ReplyAction="http://tempuri.org/IAcervo/Disponibilidad2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/Disponibilidad2ABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.RegistroABCSISEjemplares[] Disponibilidad2(long idficha, int TipoMaterial, int idbiblioteca, int pagina);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/CuentaEjemplares", ReplyAction="http://tempuri.org/IAcervo/CuentaEjemplaresResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/CuentaEjemplaresABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        int CuentaEjemplares(long IdFicha, int idbiblioteca, int idmat);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/CuentaElAcervo", ReplyAction="http://tempuri.org/IAcervo/CuentaElAcervoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/CuentaElAcervoABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.cuentaAcervo CuentaElAcervo();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/CuentaIdFichasFichaNo", ReplyAction="http://tempuri.org/IAcervo/CuentaIdFichasFichaNoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/CuentaIdFichasFichaNoABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        int CuentaIdFichasFichaNo(long FichaNo);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/VerFichaCampos2", ReplyAction="http://tempuri.org/IAcervo/VerFichaCampos2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/VerFichaCampos2ABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.FichaLibrosCampos2[] VerFichaCampos2(long IdFicha);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/CargaMarc856", ReplyAction="http://tempuri.org/IAcervo/CargaMarc856Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/CargaMarc856ABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.FichaLibrosCampos2[] CargaMarc856(long IdFicha);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/CargaTemas", ReplyAction="http://tempuri.org/IAcervo/CargaTemasResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/CargaTemasABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.FichaLibrosCampos2[] CargaTemas(long IdFicha);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/IdFichasDeFichaNo", ReplyAction="http://tempuri.org/IAcervo/IdFichasDeFichaNoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/IdFichasDeFichaNoABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.FichaNo2[] IdFichasDeFichaNo(long FichaNo, int pagina);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/IdFichasDeNumAdqui", ReplyAction="http://tempuri.org/IAcervo/IdFichasDeNumAdquiResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/IdFichasDeNumAdquiABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.FichaNo2 IdFichasDeNumAdqui(string numadqui);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/LogIn", ReplyAction="http://tempuri.org/IAcervo/LogInResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAcervo.ABCSISFault), Action="http://tempuri.org/IAcervo/LogInABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAcervo2")]
        CatalogoWeb.ServicioAcervo.nombreUsuario LogIn(string NumCta, string ElNIP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/ABCSIS_Version", ReplyAction="http://tempuri.org/IAcervo/ABCSIS_VersionResponse")]
        string ABCSIS_Version();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/ListarBibliotecas", ReplyAction="http://tempuri.org/IAcervo/ListarBibliotecasResponse")]
        CatalogoWeb.ServicioAcervo.RegistroBiblio[] ListarBibliotecas();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/ListarMateriales", ReplyAction="http://tempuri.org/IAcervo/ListarMaterialesResponse")]
        CatalogoWeb.ServicioAcervo.RegistroMaterial[] ListarMateriales();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAcervo/VerBiblioteca", ReplyAction="http://tempuri.org/IAcervo/VerBibliotecaResponse")]
        string VerBiblioteca(int idbiblio);
    }
}
