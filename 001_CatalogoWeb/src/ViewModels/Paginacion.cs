/*
 * Holds paging state for a list view: search text, current filter and sort order, record count,
 * page and section counters, and the records found.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Web;
using System.Web.Mvc;

namespace CatalogoWeb.ViewModels
{
    public class Paginacion
    {
        public string searchString { get; set; }
        public string currentFilter { get; set; }
        public int registros { get; set; }
        public int SeccionActual { get; set; }
        public int SeccionesTotales { get; set; }
        public int Page { get; set; }
        public int NumPagTotales { get; set; }
        public string sortOrder { get; set; }
        public IEnumerable<EjemplaresEncontrados> Ejemplares { get; set; }
    }
}
