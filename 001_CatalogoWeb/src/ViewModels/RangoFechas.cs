/*
 * Holds the start and end dates entered for a date-range query.
 */
using System;
using System.Web;

namespace CatalogoWeb.ViewModels
{
    public class RangoFechas
    {
        public DateTime fechaInicial { get; set; }
        public DateTime fechaFinal { get; set; }
    }
}
