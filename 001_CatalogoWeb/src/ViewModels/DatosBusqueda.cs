/*
 * Holds simple search form state: three term and field pairs with two joining operators, library
 * and material filters, and page and section counters.
 */
using System.ComponentModel.DataAnnotations;
using System.Web;
using System.Web.Mvc;

namespace CatalogoWeb.ViewModels
{
    public class DatosBusqueda
    {
        public string Termino1 { get; set; }
        public string Campo1 { get; set; }
        public string Operador1 { get; set; }
        public string Termino2 { get; set; }
        public string Campo2 { get; set; }
        public string Operador2 { get; set; }
        public string Termino3 { get; set; }
        public string Campo3 { get; set; }
        public int? Page { get; set; }
        /// <summary>
        /// Unlike DatosAvanzada, the library id here is a long rather than an int.
        /// </summary>
        public long IdBiblioteca { get; set; }
        public int IdMaterial { get; set; }
        public int Registros { get; set; }
        public int NumPagTotales { get; set; }
        public int SeccionActual { get; set; }
        public int SeccionesTotales { get; set; }
    }
}
