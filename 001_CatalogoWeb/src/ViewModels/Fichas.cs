/*
 * Holds an alternative record display with the same area0 to area8 text fields, an
 * electronic-resource area, separate url, pta, doc, toc and img strings, and the record's copies
 * as a sequence rather than a list.
 */
using System.Collections.Generic;
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class Fichas
    {
        public string area0 { get; set; }
        public string area1 { get; set; }
        public string area2 { get; set; }
        public string area3 { get; set; }
        public string area4 { get; set; }
        public string area5 { get; set; }
        public string area6 { get; set; }
        public string area7 { get; set; }
        public string area8 { get; set; }
        public string areaRecElect { get; set; }
        public string url { get; set; }
        public string pta { get; set; }
        public string doc { get; set; }
        public string toc { get; set; }
        public string img { get; set; }
        public IEnumerable<EjemplaresFicha> ListaEjemplares { get; set; }
    }
}
