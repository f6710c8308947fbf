namespace CatalogoWeb.ServicioAlumno {
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class AlumnoClient : System.ServiceModel.ClientBase<IAlumno>, IAlumno {
        
        public AlumnoClient() {
        }
        
        public AlumnoClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public AlumnoClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public AlumnoClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public AlumnoClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public byte ValidaUsuario(string NoCta, string NiP) {
            return base.Channel.ValidaUsuario(NoCta, NiP);
        }
        
        public RegistroABCSISAdeudo VAdeudo(string NoCta) {
            return base.Channel.VAdeudo(NoCta);
        }
        
        public RegistroABCSISMulta[] VMulta(string NoCta) {
            return base.Channel.VMulta(NoCta);
        }
        
        public RegistroABCSISReservado[] ListarReservados(string NoCta) {
            return base.Channel.ListarReservados(NoCta);
        }
        
        public RegistroABCSISpPendientes[] PPendientes(string NoCta) {
            return base.Channel.PPendientes(NoCta);
        }
        
        public RegistroABCSISpHistoricos[] PHistoricos(string NoCta, string FInicio, string FFin) {
            return base.Channel.PHistoricos(NoCta, FInicio, FFin);
        }
        
        public string RegUsuario(string NumCuenta, string Nombre, int Escuela, string Correo, string Domicilio, string Colonia, string Ciudad, string CodPos, string Telefono, int NumGrupo, string VigenciaIni, string VigenciaFin) {
            return base.Channel.RegUsuario(NumCuenta, Nombre, Escuela, Correo, Domicilio, Colonia, Ciudad, CodPos, Telefono, NumGrupo, VigenciaIni, VigenciaFin);
        }
        
        public RegistroABCSISEscuela[] ListarEscuelas(int IdBiblio) {
            return base.Channel.ListarEscuelas(IdBiblio);
        }
        
        public string Renovar(string NoCta, string ElNiP, string NoAdq, bool RenovarUnaVez, long IdBiblio, bool antesUltimoDia) {
            return base.Channel.Renovar(NoCta, ElNiP, NoAdq, RenovarUnaVez, IdBiblio, antesUltimoDia);
        }
        
        public string CancelarLaReservacion(string NoCta, string ElNiP, string NoAdq, int idBiblio) {
            return base.Channel.CancelarLaReservacion(NoCta, ElNiP, NoAdq, idBiblio);
        }
        
        public string CancelarReservVencidos(string NoCta) {
            return base.Channel.CancelarReservVencidos(NoCta);
        }
        
        public string CancelarReservVencidosT() {
            return base.Channel.CancelarReservVencidosT();
        }
        
        public RegistroABCSISDatosCuenta ValidaUsuario2(string NoCta, string NiP) {
            return base.Channel.ValidaUsuario2(NoCta, NiP);
        }
        
        public string ABCSIS_Version() {
            return base.Channel.ABCSIS_Version();
        }
    }
}
