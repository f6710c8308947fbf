namespace CatalogoWeb.Models
{
    /// <summary>
    /// A library offered by the advanced search form.
    /// </summary>
    public class Biblioteca
    {
    }
}
