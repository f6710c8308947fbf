namespace CatalogoWeb.Models
{
    /// <summary>
    /// A material type offered by the advanced search form.
    /// </summary>
    public class Material
    {
    }
}
