namespace CatalogoWeb.ServicioAcervo {
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class AcervoClient : System.ServiceModel.ClientBase<IAcervo>, IAcervo {
        
        public AcervoClient() {
        }
        
        public string Reservar(string NoCta, string NiP, string NoAdq, long IdBiblio) {
            return base.Channel.Reservar(NoCta, NiP, NoAdq, IdBiblio);
        }
        
        public bool BuscaAlumno(string NoCta) {
            return base.Channel.BuscaAlumno(NoCta);
        }
        
        public registroUsuario BuscaUsuario(string usuario) {
            return base.Channel.BuscaUsuario(usuario);
        }
        
        public bool GrabaUsuario(string contrasenia, string usuario, string salt) {
            return base.Channel.GrabaUsuario(contrasenia, usuario, salt);
        }
        
        public datosusuario ObtieneDatosUsuario(string NumCta) {
            return base.Channel.ObtieneDatosUsuario(NumCta);
        }
        
        public RegistroABCSISFicha[] BusquedaSimpleFicha(string termino, int pagina, int NumBiblioteca) {
            return base.Channel.BusquedaSimpleFicha(termino, pagina, NumBiblioteca);
        }
        
        public RegistroABCSISFicha[] BusquedaAvanzadaFicha(string t1, string t2, string t3, string c1, string c2, string c3, string op1, string op2, int tipomat, int idbib, int pagina) {
            return base.Channel.BusquedaAvanzadaFicha(t1, t2, t3, c1, c2, c3, op1, op2, tipomat, idbib, pagina);
        }
        
        public RegistroBiblio[] BusquedaSimpleBibliotecas(string termino) {
            return base.Channel.BusquedaSimpleBibliotecas(termino);
        }
        
        public RegistroBiblio[] BusquedaAvanzadaBibliotecas(string t1, string t2, string t3, string c1, string c2, string c3, string op1, string op2, int tipomat, int idbib) {
            return base.Channel.BusquedaAvanzadaBibliotecas(t1, t2, t3, c1, c2, c3, op1, op2, tipomat, idbib);
        }
        
        public RegistroABCSISEjemplares[] Disponibilidad2(long idficha, int TipoMaterial, int idbiblioteca, int pagina) {
            return base.Channel.Disponibilidad2(idficha, TipoMaterial, idbiblioteca, pagina);
        }
        
        public int CuentaEjemplares(long IdFicha, int idbiblioteca, int idmat) {
            return base.Channel.CuentaEjemplares(IdFicha, idbiblioteca, idmat);
        }
        
        public cuentaAcervo CuentaElAcervo() {
            return base.Channel.CuentaElAcervo();
        }
        
        public int CuentaIdFichasFichaNo(long FichaNo) {
            return base.Channel.CuentaIdFichasFichaNo(FichaNo);
        }
        
        public FichaLibrosCampos2[] VerFichaCampos2(long IdFicha) {
            return base.Channel.VerFichaCampos2(IdFicha);
        }
        
        public FichaLibrosCampos2[] CargaMarc856(long IdFicha) {
            return base.Channel.CargaMarc856(IdFicha);
        }
        
        public FichaLibrosCampos2[] CargaTemas(long IdFicha) {
            return base.Channel.CargaTemas(IdFicha);
        }
        
        public FichaNo2[] IdFichasDeFichaNo(long FichaNo, int pagina) {
            return base.Channel.IdFichasDeFichaNo(FichaNo, pagina);
        }
        
        public FichaNo2 IdFichasDeNumAdqui(string numadqui) {
            return base.Channel.IdFichasDeNumAdqui(numadqui);
        }
        
        public nombreUsuario LogIn(string NumCta, string ElNIP) {
            return base.Channel.LogIn(NumCta, ElNIP);
        }
        
        public string ABCSIS_Version() {
            return base.Channel.ABCSIS_Version();
        }
        
        public RegistroBiblio[] ListarBibliotecas() {
            return base.Channel.ListarBibliotecas();
        }
        
        public RegistroMaterial[] ListarMateriales() {
            return base.Channel.ListarMateriales();
        }
        
        public string VerBiblioteca(int idbiblio) {
            return base.Channel.VerBiblioteca(idbiblio);
        }
    }
}
