namespace CatalogoWeb.Models
{
    /// <summary>
    /// Account number and NIP that a patron types in the log-in form.
    /// </summary>
    public class Usuario
    {
        public string numCta { get; set; }
        public string nip { get; set; }
    }
}
