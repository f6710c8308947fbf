namespace CatalogoWeb.ServicioAlumno {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ServicioAlumno.IAlumno")]
    public interface IAlumno {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ValidaUsuario", ReplyAction="http://tempuri.org/IAlumno/ValidaUsuarioResponse")]
        byte ValidaUsuario(string NoCta, string NiP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/VAdeudo", ReplyAction="http://tempuri.org/IAlumno/VAdeudoResponse")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISAdeudo VAdeudo(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/VMulta", ReplyAction="http://tempuri.org/IAlumno/VMultaResponse")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISMulta[] VMulta(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ListarReservados", ReplyAction="http://tempuri.org/IAlumno/ListarReservadosResponse")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISReservado[] ListarReservados(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/PPendientes", ReplyAction="http://tempuri.org/IAlumno/PPendientesResponse")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISpPendientes[] PPendientes(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/PHistoricos", ReplyAction="http://tempuri.org/IAlumno/PHistoricosResponse")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISpHistoricos[] PHistoricos(string NoCta, string FInicio, string FFin);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/RegUsuario", ReplyAction="http://tempuri.org/IAlumno/RegUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/RegUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string RegUsuario(string NumCuenta, string Nombre, int Escuela, string Correo, string Domicilio, string Colonia, string Ciudad, string CodPos, string Telefono, int NumGrupo, string VigenciaIni, string VigenciaFin);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ListarEscuelas", ReplyAction="http://tempuri.org/IAlumno/ListarEscuelasResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ListarEscuelasABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISEscuela[] ListarEscuelas(int IdBiblio);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/Renovar", ReplyAction="http://tempuri.org/IAlumno/RenovarResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/RenovarABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string Renovar(string NoCta, string NoAdq, bool RenovarUnaVez, long IdBiblio, bool antesUltimoDia);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarLaReservacion", ReplyAction="http://tempuri.org/IAlumno/CancelarLaReservacionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarLaReservacionABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarLaReservacion(string NoCta, string NoAdq, int idBiblio);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarReservVencidos", ReplyAction="http://tempuri.org/IAlumno/CancelarReservVencidosResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarReservVencidosABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarReservVencidos(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarReservVencidosT", ReplyAction="http://tempuri.org/IAlumno/CancelarReservVencidosTResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarReservVencidosTABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarReservVencidosT();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ValidaUsuario2", ReplyAction="http://tempuri.org/IAlumno/ValidaUsuario2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ValidaUsuario2ABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISDatosCuenta ValidaUsuario2(string NoCta, string NiP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ABCSIS_Version", ReplyAction="http://tempuri.org/IAlumno/ABCSIS_VersionResponse")]
        string ABCSIS_Version();
    }
}
