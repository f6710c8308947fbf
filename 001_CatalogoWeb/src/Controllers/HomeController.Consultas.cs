/*
 * Answers the signed-in user's library account queries: loan history within a date range, fines
 * and reservations. Each action takes the trimmed identity name, asks alumno for records, copies
 * the fields it needs into PrestamosP or Multas view models, and renders a view. A null result
 * from alumno leads to a redirect to a message action instead. The range query also pages its
 * results ten per page and passes paging state to the partial view through ViewBag.
 */
#region

using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Web.Mvc;
using CatalogoWeb.ServicioAlumno;
using CatalogoWeb.ViewModels;

#endregion

namespace CatalogoWeb.Controllers
{
    public partial class HomeController : Controller
    {
        public ActionResult RangoResultado(string fechaIni, string fechaFin, int? registros, int? page)
        {
            var usuario = User.Identity.Name;
            usuario = usuario.Trim();

            // Convert.ToDateTime parses with the current culture. The end date sent to PHistoricos
            // is the day after fechaFin, rewritten as a short date string.
            var fin = Convert.ToDateTime(fechaFin);
            fin = fin.AddDays(1);
            string finSiguiente = fin.ToShortDateString();

            var contador = 0;
            var prestamos = new List<PrestamosP>();
            if ((!String.IsNullOrEmpty(usuario) && (!String.IsNullOrEmpty(fechaIni) && (!String.IsNullOrEmpty(finSiguiente)))))
            {
                // fechaIni is passed as received, while the end bound is the shifted finSiguiente.
                RegistroABCSISpHistoricos[] historicos = alumno.PHistoricos(usuario, fechaIni, finSiguiente);
                if (historicos != null)
                {
                    foreach (RegistroABCSISpHistoricos objeto in historicos)
                    {
                        contador++;
                        prestamos.Add(new PrestamosP
                            {
                                Clasificacion = objeto.Clasificacion,
                                FDevolucion = objeto.FDevolucion,
                                FPrestamo = objeto.FPrestamo,
                                NumAdqui = objeto.NumAdqui,
                                Renovaciones = objeto.Renovaciones,
                                TipoPrestamo = objeto.TipoPrestamo,
                                Titulo = objeto.Titulo,
                                TipoMaterial = objeto.TipoMaterial
                            });
                    }
                    // Example: 23 records on page 3 give paginas 2.3, paginastot 3 and omitidos
                    // 20. Skip/Take then yields the last 3 loans, and the flags come out
                    // IsLastPage true and HasNextPage false.
                    var pageNumber = page ?? 1;
                    float paginas = contador/10f;
                    int omitidos = ((pageNumber - 1)*10);
                    int paginastot = (int) Math.Ceiling(paginas);
                    ViewBag.IsFirstPage = false;

                    ViewBag.HasNextPage = false;
                    ViewBag.HasPreviousPage = false;
                    ViewBag.IsLastPage = false;
                    ViewBag.registros = contador;
                    if (pageNumber == 1) ViewBag.IsFirstPage = true;
                    if (pageNumber < paginastot) ViewBag.HasNextPage = true;
                    if (pageNumber > 1) ViewBag.HasPreviousPage = true;
                    // An empty array gives paginastot 0, so no page number equals it and
                    // IsLastPage stays false. Page 1 still sets IsFirstPage.
                    if (pageNumber == paginastot) ViewBag.IsLastPage = true;

                    ViewBag.PaginasTotales = paginastot;
                    ViewBag.CurrentPage = pageNumber;
                    // Both the original dates are echoed back, not finSiguiente, so the view can
                    // rebuild page links with the user's own range.
                    ViewBag.fechaI = fechaIni;
                    ViewBag.fechaF = fechaFin;


                    IEnumerable<PrestamosP> paginaPrestamos = prestamos.Skip(omitidos).Take(10);
                    return PartialView(paginaPrestamos);
                }
                // Only a null array redirects here; an empty array renders the partial with no
                // rows.
                return RedirectToAction("MensajeSinPlantilla", "Home",
                                        new {mensaje = "No tiene préstamos!"});
            }
            // Also reached when the identity name trims to empty or fechaIni is missing, with the
            // same message as having no loans.
            return RedirectToAction("MensajeSinPlantilla", "Home", new {mensaje = "No tiene préstamos!"});
        }


        public ActionResult MisMultas()
        {
            var usuario = User.Identity.Name;
            usuario = usuario.Trim();

            RegistroABCSISMulta[] objListmultas = alumno.VMulta(usuario);
            var multas = new List<Multas>();
            // An empty fines array still renders the view with an empty list. Only null redirects.
            if (objListmultas != null)
            {
                foreach (RegistroABCSISMulta objeto in objListmultas)
                {
                    multas.Add(new Multas
                        {
                            fechaBloqueo = objeto.FechaBloqueo,
                            monto = objeto.Monto,
                            observacion = objeto.Observacion
                        });
                }

                return View(multas);
            }
            // This redirect and the reservations one target MensajeConPlantilla, whereas the range
            // query's redirects go to MensajeSinPlantilla.
            return RedirectToAction("MensajeConPlantilla", "Home", new {mensaje = "No tiene multas!"});
        }

        public ActionResult MisReservaciones()
        {
            var usuario = User.Identity.Name;
            usuario = usuario.Trim();

            RegistroABCSISReservado[] objListReservaciones = alumno.ListarReservados(usuario);
            var reservaciones = new List<PrestamosP>();
            if (objListReservaciones != null)
            {
                foreach (RegistroABCSISReservado objeto in objListReservaciones)
                {
                    // Reservations reuse PrestamosP but fill only these four fields, so the loan
                    // dates and renewal values keep their defaults.
                    reservaciones.Add(new PrestamosP
                        {
                            Clasificacion = objeto.Clasificacion,
                            NumAdqui = objeto.NumAdqui,
                            Titulo = objeto.Titulo,
                            IdBiblioteca =objeto.idbiblio
                        });
                }
                return View(reservaciones);
            }
            return RedirectToAction("MensajeConPlantilla", "Home", new {mensaje = "No tiene reservaciones!"});
        }

        public ActionResult versionCatalogo()
        {
            // Returns the version label as plain text content with no view.
            return Content("V.1.1");
        }

        #region Metodos sin uso

        /// <summary>
        /// These actions render their default views with no model.
        /// </summary>
        public ActionResult Servicios()
        {
            return View();
        }

        public ActionResult Contacto()
        {
            return View();
        }

        public ActionResult AcercaDe()
        {
            return View();
        }

        #endregion
    }
}
