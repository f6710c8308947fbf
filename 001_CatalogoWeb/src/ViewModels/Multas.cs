/*
 * Flat copy of the RegistroABCSISMulta fields: block date, long amount and observation.
 */
using System;
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class Multas
    {
        public DateTime fechaBloqueo { get; set; }
        public long monto { get; set; }
        public string observacion { get; set; }
    }
}
