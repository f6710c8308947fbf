/*
 * Holds the state of an advanced search form: up to three term and field pairs joined by two
 * operators, library and material filters, paging and section counters, the current page of
 * results and the option lists used to fill the library and material choices.
 */
using CatalogoWeb.Models;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Web;
using System.Web.Mvc;

namespace CatalogoWeb.ViewModels
{
    public class DatosAvanzada
    {
        public string Termino1 { get; set; }
        public string Campo1 { get; set; }
        public string Operador1 { get; set; }
        public string Termino2 { get; set; }
        public string Campo2 { get; set; }
        public string Operador2 { get; set; }
        public string Termino3 { get; set; }
        public string Campo3 { get; set; }
        /// <summary>
        /// Nullable, so a request with no page value stays distinguishable from page zero.
        /// </summary>
        public int? Page { get; set; }
        public int IdBiblioteca { get; set; }
        public int IdMaterial { get; set; }
        public int Registros { get; set; }
        public int NumPagTotales { get; set; }
        public int SeccionActual { get; set; }
        public int SeccionesTotales { get; set; }
        public bool TodasLasBibliotecas { get; set; }
        public IEnumerable<EjemplaresEncontrados> SearchResults { get; set; }
        /// <summary>
        /// ListaBibliotecas and ListaMateriales match the return types of IDatosAvanzada's
        /// obtieneBibliotecas and obtieneMateriales.
        /// </summary>
        public IEnumerable<Biblioteca> ListaBibliotecas { get; set; }
        public IEnumerable<Material> ListaMateriales { get; set; }
        public string SearchButton { get; set; }
    }
}
