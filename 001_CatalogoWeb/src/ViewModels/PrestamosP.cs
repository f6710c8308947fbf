/*
 * Represents one loan for display, combining fields of the pending and historical loan records
 * with three status flags named caduco, vaAcaducar and aTiempo.
 */
using System;
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class PrestamosP
    {
        public string Clasificacion { get; set; }
        public DateTime FEntrega { get; set; }
        public DateTime FDevolucion { get; set; }
        public DateTime FPrestamo { get; set; }
        public string NumAdqui { get; set; }
        public bool caduco { get; set; }
        public bool vaAcaducar { get; set; }
        public bool aTiempo { get; set; }
        public byte Renovaciones { get; set; }
        public string TipoPrestamo { get; set; }
        public string Titulo { get; set; }
        public int IdBiblioteca { get; set; }
        public string TipoMaterial { get; set; }
    }
}
