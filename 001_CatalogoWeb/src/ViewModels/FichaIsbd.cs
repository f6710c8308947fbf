/*
 * Holds a record display split into text areas area0 to area8 plus a subjects area, with a link
 * count, a list of Etiqueta856 entries and the record's copies.
 */
using System.Collections.Generic;
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class FichaIsbd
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
        public string areaTemas { get; set; }
        /// <summary>
        /// numvinculos is set independently; nothing in this class ties it to eti856.Count.
        /// </summary>
        public int numvinculos { get; set; }
        public List<Etiqueta856> eti856 { get; set; }
        public List<EjemplaresFicha> ejemplares { get; set; }
    }
}
