/*
 * Holds the date range of a loan-history query together with the loans found within it.
 */
using System.Collections.Generic;

namespace CatalogoWeb.ViewModels
{
    public class Historico
    {
        public System.DateTime fechaInicial { get; set; }
        public System.DateTime fechaFinal { get; set; }
        public IEnumerable<PrestamosP> historicoP { get; set; }
    }
}
