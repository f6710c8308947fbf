namespace CatalogoWeb.ServicioAlumno {
    
    /// <summary>
    /// WCF contract for the student account service; the configuration name must match the endpoint
    /// contract in the config file.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ServicioAlumno.IAlumno")]
    public interface IAlumno {
        
        /// <summary>
        /// Each operation's Action and ReplyAction strings must match the service exactly, or the
        /// call is rejected; a service-side error arrives as a FaultException of ABCSISFault.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ValidaUsuario", ReplyAction="http://tempuri.org/IAlumno/ValidaUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ValidaUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        byte ValidaUsuario(string NoCta, string NiP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/VAdeudo", ReplyAction="http://tempuri.org/IAlumno/VAdeudoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/VAdeudoABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISAdeudo VAdeudo(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/VMulta", ReplyAction="http://tempuri.org/IAlumno/VMultaResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/VMultaABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISMulta[] VMulta(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ListarReservados", ReplyAction="http://tempuri.org/IAlumno/ListarReservadosResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ListarReservadosABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISReservado[] ListarReservados(string NoCta);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/PPendientes", ReplyAction="http://tempuri.org/IAlumno/PPendientesResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/PPendientesABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISpPendientes[] PPendientes(string NoCta);
        
        /// <summary>
        /// Both dates travel as strings, so the format the service expects must be produced by the
        /// caller.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/PHistoricos", ReplyAction="http://tempuri.org/IAlumno/PHistoricosResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/PHistoricosABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISpHistoricos[] PHistoricos(string NoCta, string FInicio, string FFin);
        
        /// <summary>
        /// Every personal field is sent as a plain string, and the validity dates are strings too,
        /// not DateTime.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/RegUsuario", ReplyAction="http://tempuri.org/IAlumno/RegUsuarioResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/RegUsuarioABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string RegUsuario(string NumCuenta, string Nombre, int Escuela, string Correo, string Domicilio, string Colonia, string Ciudad, string CodPos, string Telefono, int NumGrupo, string VigenciaIni, string VigenciaFin);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ListarEscuelas", ReplyAction="http://tempuri.org/IAlumno/ListarEscuelasResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ListarEscuelasABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISEscuela[] ListarEscuelas(int IdBiblio);
        
        /// <summary>
        /// IdBiblio is a long here, while CancelarLaReservacion and ListarEscuelas take an int
        /// library id.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/Renovar", ReplyAction="http://tempuri.org/IAlumno/RenovarResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/RenovarABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string Renovar(string NoCta, string ElNiP, string NoAdq, bool RenovarUnaVez, long IdBiblio, bool antesUltimoDia);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarLaReservacion", ReplyAction="http://tempuri.org/IAlumno/CancelarLaReservacionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarLaReservacionABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarLaReservacion(string NoCta, string ElNiP, string NoAdq, int idBiblio);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarReservVencidos", ReplyAction="http://tempuri.org/IAlumno/CancelarReservVencidosResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarReservVencidosABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarReservVencidos(string NoCta);
        
        /// <summary>
        /// Takes no account number, unlike CancelarReservVencidos, so it is not limited to one
        /// student.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/CancelarReservVencidosT", ReplyAction="http://tempuri.org/IAlumno/CancelarReservVencidosTResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/CancelarReservVencidosTABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string CancelarReservVencidosT();
        
        /// <summary>
        /// The NIP is passed as a plain string parameter.
        /// </summary>
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ValidaUsuario2", ReplyAction="http://tempuri.org/IAlumno/ValidaUsuario2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ValidaUsuario2ABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        CatalogoWeb.ServicioAlumno.RegistroABCSISDatosCuenta ValidaUsuario2(string NoCta, string NiP);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IAlumno/ABCSIS_Version", ReplyAction="http://tempuri.org/IAlumno/ABCSIS_VersionResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(CatalogoWeb.ServicioAlumno.ABCSISFault), Action="http://tempuri.org/IAlumno/ABCSIS_VersionABCSISFaultFault", Name="ABCSISFault", Namespace="http://schemas.datacontract.org/2004/07/ServicioAlumnos")]
        string ABCSIS_Version();
    }
}
