/*
 * Represents one search hit: the catalog record's identifiers and bibliographic fields, its
 * copies, and the paging flags and total count carried alongside it for the result view.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.ComponentModel.DataAnnotations;

namespace CatalogoWeb.ViewModels
{
    public class EjemplaresEncontrados
    {
        /// <summary>
        /// Key marks idficha as the entity key for data-annotation consumers such as Entity
        /// Framework.
        /// </summary>
        [Key]
        public long idficha { get; set; }
        public long ficha_no { get; set; }
        public string titulo { get; set; }
        public string autor { get; set; }
        public DateTime fechaingreso { get; set; }
        public string clasificacion { get; set; }
        public string isbn { get; set; }
        public int idcoleccion { get; set; }
        public int idtipomaterial { get; set; }
        public int idbiblioteca { get; set; }
        public string contenidoUrl { get; set; }
        public string contenidoPta { get; set; }
        public long numreg { get; set; }
        /// <summary>
        /// Copies of this record, the same EjemplaresFicha type that IDatosAvanzada.CargaEjemplares
        /// returns.
        /// </summary>
        public IEnumerable<EjemplaresFicha> ejemplaresFichas { get; set; }
        public bool IsFirstPage { get; set; }
        public bool IsLastPage { get; set; }
        public bool HasNextPage { get; set; }
        public bool HasPreviousPage { get; set; }
        public int RegistrosTotales { get; set; }
        public string TituloRev { get; set; }
    }
}
