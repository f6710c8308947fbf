/*
 * Pairs a type string with a URL; FichaIsbd keeps a list of these.
 */
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class Etiqueta856
    {
        public string tipo { get; set; }
        public string url { get; set; }
    }
}
