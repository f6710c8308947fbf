/*
 * Describes one physical copy of a record: its status, owning library id and name, acquisition
 * number, volume and tomo, material name, and FEntrega kept as a string rather than a date.
 */
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class EjemplaresFicha
    {
        public string Estado { get; set; }
        public long Ejemplar { get; set; }
        public string NombreBib { get; set; }
        public long IdBiblio { get; set; }
        public string NumAdqui { get; set; }
        public int Volumen { get; set; }
        public int Tomo { get; set; }
        public string FEntrega { get; set; }
        public string nommaterial { get; set; }
    }
}
