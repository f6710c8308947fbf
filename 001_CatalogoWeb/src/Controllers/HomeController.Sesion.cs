/*
 * Turns search form choices into readable text, logs patrons in and out, and forwards
 * reservations, renewals, cancellations and loan lists to the acervo and alumno service clients.
 * LogIn must come first. Once acervo.LogIn accepts the account, it sets a forms-auth cookie
 * holding the account and stores the NIP and name in Session. The later actions read
 * User.Identity.Name and Session["nip"] to call the services, and when these are missing they
 * render a message instead of calling. A service exception is rethrown as a plain Exception whose
 * message is the whole original text.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.Mvc;
using CatalogoWeb.ServicioAlumno;
using CatalogoWeb.ViewModels;
using System.Web.Security;
using CatalogoWeb.Models;
using System.Dynamic;
using CatalogoWeb.ServicioAcervo;

namespace CatalogoWeb.Controllers
{
    public partial class HomeController : Controller
    {
        #region Búsquedas
        /// <summary>
        /// Builds the sentence shown above search results. Each campo code from "1" to "8" names a
        /// field. Any other code leaves the field name empty, so the text reads "en" followed by
        /// nothing.
        /// </summary>
        public ActionResult CadenaBusqueda(
            string campo1, string campo2, string campo3,
            string termino1, string termino2, string termino3,
            string operador1, string operador2
            )
        {

            string c1 = "", c2 = "", c3 = "", cadena = "";

            //Campo de la primera línea
            if (campo1 == "1")
            {
                c1 = "Titulo";
            }
            if (campo1 == "2")
            {
                c1 = "Autor";
            }
            if (campo1 == "3")
            {
                c1 = "Tema";
            }
            if (campo1 == "4")
            {
                c1 = "ISBN";
            }
            if (campo1 == "5")
            {
                c1 = "Editorial";
            }
            if (campo1 == "6")
            {
                c1 = "Serie";
            }
            if (campo1 == "7")
            {
                c1 = "Clasificación";
            }
            if (campo1 == "8")
            {
                c1 = "Notas";
            }


            //Campo de la segunda línea
            if (campo2 == "1")
            {
                c2 = "Titulo";
            }
            if (campo2 == "2")
            {
                c2 = "Autor";
            }
            if (campo2 == "3")
            {
                c2 = "Tema";
            }
            if (campo2 == "4")
            {
                c2 = "ISBN";
            }
            if (campo2 == "5")
            {
                c2 = "Editorial";
            }
            if (campo2 == "6")
            {
                c2 = "Serie";
            }
            if (campo2 == "7")
            {
                c2 = "Clasificación";
            }
            if (campo2 == "8")
            {
                c2 = "Notas";
            }


            //Campo de la tercera línea
            if (campo3 == "1")
            {
                c3 = "Titulo";
            }
            if (campo3 == "2")
            {
                c3 = "Autor";
            }
            if (campo3 == "3")
            {
                c3 = "Tema";
            }
            if (campo3 == "4")
            {
                c3 = "ISBN";
            }
            if (campo3 == "5")
            {
                c3 = "Editorial";
            }
            if (campo3 == "6")
            {
                c3 = "Serie";
            }
            if (campo3 == "7")
            {
                c3 = "Clasificación";
            }
            if (campo3 == "8")
            {
                c3 = "Notas";
            }


            // Operators *, + and - become y, o and sin. Any other value is printed unchanged.
            if (operador1 == "*")
            {
                operador1 = "y";
            }
            if (operador1 == "+")
            {
                operador1 = "o";
            }
            if (operador1 == "-")
            {
                operador1 = "sin";
            }

            if (operador2 == "*")
            {
                operador2 = "y";
            }
            if (operador2 == "+")
            {
                operador2 = "o";
            }
            if (operador2 == "-")
            {
                operador2 = "sin";
            }




            // The three checks are exclusive: they cover one, two or three consecutive terms. A
            // third term without a second, or any search with termino1 empty, matches none of them
            // and leaves cadena empty.
            if (!string.IsNullOrEmpty(termino1))
            {
                if (string.IsNullOrEmpty(termino2))
                {
                    if (string.IsNullOrEmpty(termino3))
                    {
                        cadena = "Se busco la palabra: " + termino1 + " en " + c1;
                    }


                }
            }

            if (!string.IsNullOrEmpty(termino1))
            {
                if (!string.IsNullOrEmpty(termino2))
                {
                    if (string.IsNullOrEmpty(termino3))
                    {

                        cadena = "Se busco la palabra: " + termino1 + " en " + c1 + " " + operador1 + " " + termino2 + " en " + c2;

                    }


                }
            }

            if (!string.IsNullOrEmpty(termino1))
            {
                if (!string.IsNullOrEmpty(termino2))
                {
                    if (!string.IsNullOrEmpty(termino3))
                    {
                        // Example: aves/1, *, perez/2, -, canoras/3 gives "Se busco la palabra:
                        // aves en Titulo y perez en Autor sin canoras en Tema".
                        cadena = "Se busco la palabra: " + termino1 + " en " + c1 + " " + operador1 + " " + termino2 + " en " + c2 + " " + operador2 + " " + termino3 + " en " + c3;
                    }


                }
            }

            ViewBag.cadena = cadena;

            return PartialView();
        }


        public ActionResult CadenaBusquedaBB(string searchString)
        {
            // searchString is not checked. When it is null or empty, the sentence ends after the
            // colon.
            string cadena = "Se buscó la palabra: " + searchString;
            ViewBag.cadena = cadena;

            return PartialView();
        }



        [HttpPost]
        public ActionResult DatosPersona(DatosAvanzada datosAvanzada)
        {
            // The posted model is ignored, and an empty one is rendered.
            return View(new DatosAvanzada());

        }
        public ActionResult ListaEjemplares(DatosAvanzada datosAvanzada)
        {
            // The parameter is not used, and the view gets no model.
            return View();
        }

        #endregion

        #region LogIn, LogOut, Reservar, CancelarReservacion, MisPrestamos, MensajesConPlantilla, MensajesSinPlantilla,PHistoricos

        public ActionResult LogIn()
        {
            return View();
        }

        [HttpPost]
        public ActionResult LogIn(Usuario usuario)
        {

            if (ModelState.IsValid)
            {
                // A null result means the account or NIP was rejected. An invalid form never
                // reaches the service.
                var user = acervo.LogIn(usuario.numCta, usuario.nip);
                if (user != null)
                {
                    // The false argument makes the auth cookie last only for the browser session.
                    // The cookie carries only the account, so the NIP is kept in Session for the
                    // later calls that must resend it.
                    FormsAuthentication.SetAuthCookie(user.cuenta, false);
                    Session["nip"] = usuario.nip;
                    Session["nombre"] = user.nombre;
                    return RedirectToAction("Index", "Home");
                }
                else
                    ModelState.AddModelError("", "La cuenta o el nip no son válidos.");
            }
            // Redisplays the form with the posted values and any model error, such as the
            // rejected-login message.
            return View(usuario);
        }

        public ActionResult LogOut()
        {
            // Removes the auth cookie, so after the redirect the page renders without a logged-in
            // name.
            FormsAuthentication.SignOut();
            return RedirectToAction("Index", "Home");
        }

        public ActionResult Reservar(string numadqui, int idbiblio)
        {
            string nip = "";
            string user = "";
            var currentContext = System.Web.HttpContext.Current;
            // This is the same session that LogIn filled. Without a login the NIP is null, which
            // sends the request to the message branch.
            nip = (string)currentContext.Session["nip"];
            user = User.Identity.Name;
            user = user.Trim();
            string reservado = "";

            if (!string.IsNullOrEmpty(nip) && !string.IsNullOrEmpty(user))
            {
                try
                {
                    // The service's reply text becomes both the model and ViewBag.reservado of the
                    // Reservar partial view.
                    reservado = acervo.Reservar(user, nip, numadqui, idbiblio);
                    ViewBag.reservado = reservado;
                }
                catch (Exception ex)
                {
                    // The new exception keeps the original only as text, with type and stack
                    // included in its message. No view is returned on this path.
                    throw new Exception(ex.ToString());
                }
                return PartialView("Reservar", reservado);
            }
            else
            {
                reservado = "Los parametros no son correctos! Pruebe cerrar la sesión y abrirla otra vez.";
                ViewBag.reservado = reservado;
                return PartialView("Reservar", reservado);
            }
        }

        public ActionResult CancelarReservacion(string numadqui, int idbiblio)
        {

            // The local alumno shadows the service field, so the call uses this.alumno.
            string alumno = User.Identity.Name;
            alumno = alumno.Trim();

            string cancelarReservacion = "";

            // Only the account is checked here. The NIP is read from Session as it is, and it is
            // null when no login stored one.
            if (!string.IsNullOrEmpty(alumno))
            {
                try
                {
                    cancelarReservacion = this.alumno.CancelarLaReservacion(alumno, (string)Session["nip"], numadqui, idbiblio);
                    ViewBag.cancelarReservacion = cancelarReservacion;
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.ToString());
                }
                return PartialView("CancelarReservacion", cancelarReservacion);
            }
            else
            {
                cancelarReservacion = "Parámetros no válidos. Pruebe cerrar la sesión y abrirls de nuevo.";
                ViewBag.cancelarReservacion = cancelarReservacion;
                return PartialView("CancelarReservacion", cancelarReservacion);
            }

        }


        public ActionResult MisPrestamos()
        {
            string alumno = User.Identity.Name;
            alumno = alumno.Trim();

            // A null reply leads to the templated message, while an empty array gives an empty
            // list view.
            var pendientes = this.alumno.PPendientes(alumno);

	        List<PrestamosP> prestamos = new List<PrestamosP>();
	        if(pendientes!=null){
				foreach (var item in pendientes){                              
					var caduco = false;
	                var aTiempo = false;
	                var vaAcaducar = false;

	                // DateTime.Compare measures the full timestamp against today's midnight, so
	                // exactly one of three flags is set. An earlier time sets caduco, exactly
	                // midnight today sets vaAcaducar, and a later time sets aTiempo. A due date of
	                // today at 14:00 therefore sets aTiempo.
	                var comparacion = DateTime.Compare(item.FEntrega, DateTime.Today);

	                if (comparacion < 0) caduco = true;//fecha menor que hoy
	                else if (comparacion == 0) vaAcaducar = true; //fecha igual a hoy
	                else if (comparacion > 0) aTiempo = true; //fecha mayor a hoy

					PrestamosP prestamosP = new PrestamosP
	                {
	                    Clasificacion = item.Clasificacion,
	                    FEntrega = item.FEntrega,
	                    FPrestamo = item.FPrestamo,
	                    NumAdqui = item.NumAdqui,
	                    Renovaciones = item.Renovaciones,
	                    TipoPrestamo = item.TipoPrestamo,
	                    Titulo = item.Titulo,
						IdBiblioteca = item.idbiblio,
	                    caduco = caduco,
	                    vaAcaducar = vaAcaducar,
	                    aTiempo = aTiempo
	                };
	                prestamos.Add(prestamosP);
            	}
				return View(prestamos);
			}
			else
				return RedirectToAction("MensajeConPlantilla", "Home", new { mensaje = "No tiene préstamos!" });
        }


        /// <summary>
        /// Like Reservar, this needs both the session NIP and the account. It shows the service's
        /// reply in the Renovar partial view.
        /// </summary>
        public ActionResult Renovar(string numadqui, int idbiblio)
        {
            string nip = "";
            string user = "";
            var currentContext = System.Web.HttpContext.Current;
            nip = (string)currentContext.Session["nip"];
            user = User.Identity.Name;
            user = user.Trim();
            string renovado = "";

            if (!string.IsNullOrEmpty(nip) && !string.IsNullOrEmpty(user))
            {
                try
                {
                    renovado = alumno.Renovar(user, nip, numadqui, false, idbiblio, false); //se cambio reservacion a FALSE el 30/04/15
                    ViewBag.renovado = renovado;
                }catch (Exception ex)
                {
                    throw new Exception(ex.ToString());
                }
                return PartialView("Renovar", renovado);
            }
            else
            {
                renovado = "Los parametros no son correctos! Pruebe cerrar la sesión y abrirla otra vez.";
                ViewBag.renovado = renovado;
                return PartialView("Renovar", renovado);
            }
        }


        /// <summary>
        /// Makes the same alumno.Renovar call with the same arguments as Renovar and renders the
        /// same Renovar view.
        /// </summary>
        public ActionResult AgregarReferencia(string numadqui, int idbiblio)
        {
            string nip = "";
            string user = "";
            var currentContext = System.Web.HttpContext.Current;
            nip = (string)currentContext.Session["nip"];
            user = User.Identity.Name;
            user = user.Trim();
            string renovado = "";

            if (!string.IsNullOrEmpty(nip) && !string.IsNullOrEmpty(user))
            {
                try
                {
                    renovado = alumno.Renovar(user, nip, numadqui, false, idbiblio, false); //se cambio reservacion a FALSE el 30/04/15
                    ViewBag.renovado = renovado;
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.ToString());
                }
                return PartialView("Renovar", renovado);
            }
            else
            {
                renovado = "Los parametros no son correctos! Pruebe cerrar la sesión y abrirla otra vez.";
                ViewBag.renovado = renovado;
                return PartialView("Renovar", renovado);
            }
        }


        /// <summary>
        /// Both message actions pass the text through ViewBag.mensaje. The tests show this one
        /// without the catalogue template and MensajeConPlantilla with it.
        /// </summary>
        public ActionResult MensajeSinPlantilla(string mensaje)
        {

            ViewBag.mensaje = mensaje;
            return View();
        }

        public ActionResult MensajeConPlantilla(string mensaje)
        {

            ViewBag.mensaje = mensaje;
            return View();
        }

        /// <summary>
        /// Only renders the date-range page, whose form targets RangoResultado.
        /// </summary>
        public ActionResult PHistoricos()
        {
            return View();
        }
        #endregion
    }
}
