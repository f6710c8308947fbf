/*
 * Runs the catalog's advanced search against the acervo service. Index asks the service which
 * libraries hold matches for up to three terms. BusquedaAvanzadaPorBiblioteca fetches one
 * ten-record page of matches for a chosen library and material type, then sorts that page in
 * memory. It works out paging flags from the record count the caller passes, turns numeric field
 * and operator codes into labels, and blanks unused search slots. It copies every search parameter
 * into ViewBag so the view can build page and sort links.
 */
using CatalogoWeb.ServicioAcervo;
using CatalogoWeb.ViewModels;
using System;
using System.Linq;
using System.Web.Mvc;
using System.Collections.Generic;
using System.ServiceModel;

namespace CatalogoWeb.Controllers
{
    public partial class HomeController : Controller
    {
    // Both proxies take their endpoints from Web.config.
    private AcervoClient acervo = new AcervoClient();
    private ServicioAlumno.AlumnoClient alumno = new ServicioAlumno.AlumnoClient();

    /// <summary>
    /// Home page with the advanced search form. Once a first term is given, it lists the libraries
    /// holding records found, each with the count that BusquedaAvanzadaPorBiblioteca pages by.
    /// </summary>
    public ActionResult Index(string campo1, string campo2, string campo3, string termino1, string termino2, string termino3, string operador1, string operador2)
    {
        // Without a first term, no search runs and ViewBag.Bibliotecas stays unset, so the view
        // shows only the form.
        if (!string.IsNullOrEmpty(termino1))
            ViewBag.Bibliotecas = acervo.BusquedaAvanzadaBibliotecas(termino1, termino2, termino3, campo1, campo2, campo3,
                operador1, string.IsNullOrEmpty(termino3) ? "" : operador2, 0, -1);
        return View();
    }

    /// <summary>
    /// Shows one page of records for a single library. It relies on the caller passing registros,
    /// the total match count, because it derives the page count from that value and not from the
    /// service.
    /// </summary>
    public
        ActionResult BusquedaAvanzadaPorBiblioteca
        (string campo1, string campo2, string campo3, string termino1, string termino2, string termino3, string operador1, string operador2, int? idbiblioteca, int? idtipomaterial, int registros, int? page, string sortOrder)
        {
            // A missing page means the first page.
            int pageNumber = (page ?? 1);

            //Obtenemos la página correspondiente de los registros
            int pagina = pageNumber - 1;
            int idTipoMaterial = idtipomaterial ?? 0;
            int idBiblioteca = idbiblioteca ?? 0;
            //Calculo de registros de páginas 10 registros por página
            //si el número de registros es menor que 10 registros la página será 1
            int paginasTotales = (registros - 1) / 10 + 1;

            // The four flags start false and are set independently. When there is a single page,
            // page 1 is both first and last, with no next or previous page.
            ViewBag.IsFirstPage = false;
            ViewBag.HasNextPage = false;
            ViewBag.HasPreviousPage = false;
            ViewBag.IsLastPage = false;

            RegistroABCSISFicha[] fichas = null;
            if (pageNumber == 1)
            {
                ViewBag.IsFirstPage = true;
            }
            if (pageNumber < paginasTotales)
            {
                ViewBag.HasNextPage = true;
            }
            if (pageNumber > 1)
            {
                ViewBag.HasPreviousPage = true;
            }
            if (pageNumber == paginasTotales)
            {
                ViewBag.IsLastPage = true;
            }

            ViewBag.PaginasTotales = paginasTotales;
            ViewBag.CurrentPage = pageNumber;

            // Codes 1 to 8 name the searched field for display. Any other code leaves the label
            // unset.
            if (campo1 == "1")
                ViewBag.campo1Nombre = "Titulo";
            if (campo1 == "2")
                ViewBag.campo1Nombre = "Autor";
            if (campo1 == "3")
                ViewBag.campo1Nombre = "Tema";
            if (campo1 == "4")
                ViewBag.campo1Nombre = "ISBN";
            if (campo1 == "5")
                ViewBag.campo1Nombre = "Editorial";
            if (campo1 == "6")
                ViewBag.campo1Nombre = "Serie";
            if (campo1 == "7")
                ViewBag.campo1Nombre = "Clasificación";
            if (campo1 == "8")
                ViewBag.campo1Nombre = "Notas";


            if (campo2 == "1")
                ViewBag.campo2Nombre = "Titulo";
            if (campo2 == "2")
                ViewBag.campo2Nombre = "Autor";
            if (campo2 == "3")
                ViewBag.campo2Nombre = "Tema";
            if (campo2 == "4")
                ViewBag.campo2Nombre = "ISBN";
            if (campo2 == "5")
                ViewBag.campo2Nombre = "Editorial";
            if (campo2 == "6")
                ViewBag.campo2Nombre = "Serie";
            if (campo2 == "7")
                ViewBag.campo2Nombre = "Clasificación";
            if (campo2 == "8")
                ViewBag.campo2Nombre = "Notas";

            if (campo3 == "1")
                ViewBag.campo3Nombre = "Titulo";
            if (campo3 == "2")
                ViewBag.campo3Nombre = "Autor";
            if (campo3 == "3")
                ViewBag.campo3Nombre = "Tema";
            if (campo3 == "4")
                ViewBag.campo3Nombre = "ISBN";
            if (campo3 == "5")
                ViewBag.campo3Nombre = "Editorial";
            if (campo3 == "6")
                ViewBag.campo3Nombre = "Serie";
            if (campo3 == "7")
                ViewBag.campo3Nombre = "Clasificación";
            if (campo3 == "8")
                ViewBag.campo3Nombre = "Notas";

            // Operator codes 1 to 3 become the connecting words shown between terms. Other values
            // leave the label unset.
            if (operador1 == "1")
                ViewBag.Operador1Letra = " y ";
            if (operador1 == "2")
                ViewBag.Operador1Letra = " o ";
            if (operador1 == "3")
                ViewBag.Operador1Letra = " sin ";
            if (operador2 == "1")
                ViewBag.Operador2Letra = " y ";
            if (operador2 == "2")
                ViewBag.Operador2Letra = " o ";
            if (operador2 == "3")
                ViewBag.Operador2Letra = " sin ";


            // With only the first term filled, the other slots are blanked so the service gets
            // empty strings rather than leftover fields or operators. If term two is empty but
            // term three is not, neither branch applies and the values pass through unchanged.
            if (!string.IsNullOrEmpty(termino1) && string.IsNullOrEmpty(termino2) && string.IsNullOrEmpty(termino3)) {

                campo2 = "";
                campo3 = "";
                operador1 = "";
                operador2 = "";
                termino2 = "";
                termino3 = "";
            }
            // With two terms, only the third slot and its operator are cleared.
            if (!string.IsNullOrEmpty(termino1) && !string.IsNullOrEmpty(termino2) && string.IsNullOrEmpty(termino3))
            {
                campo3 = "";
                termino3 = "";
                operador2 = "";
            }
            try
            {
                List<CatalogoWeb.ViewModels.EjemplaresEncontrados> Ejemplares = new List<CatalogoWeb.ViewModels.EjemplaresEncontrados>();

              fichas = acervo.BusquedaAvanzadaFicha(termino1,termino2,termino3,    campo1,campo2,campo3,         operador1,operador2,             idTipoMaterial, idBiblioteca, pagina);
                // A null result sends the user to a message page. An empty array still renders the
                // view with an empty list.
                if (fichas != null)
                {
                    foreach (RegistroABCSISFicha e in fichas)
                    {
                        Ejemplares.Add(new ViewModels.EjemplaresEncontrados()
                        {
                            titulo = e.ElTitulo,
                            autor = e.ElAutor,
                            clasificacion = e.LaClasificacion,
                            idficha = e.IdFicha,
                            ficha_no = e.FichaNo,
                            TituloRev = e.TitRev
                        });
                    }
                    ViewBag.CurrentSort = sortOrder;
                        // The title header toggles between sorts. It links to descending when the
                        // list is in the default order and back to the default otherwise.
                        ViewBag.titulo = String.IsNullOrEmpty(sortOrder) ? "titulo_desc" : "";
                        // The author header links to descending only when the list is currently
                        // sorted ascending by author.
                        ViewBag.autor = sortOrder == "autor" ? "autor_desc" : "autor";
                        // Sorting covers only the current page from the service, not the whole
                        // result set. Any unrecognised sortOrder falls back to ascending title.
                        switch (sortOrder)
                        {
                            case "titulo_desc":
                                Ejemplares = Ejemplares.OrderByDescending(c => c.titulo).ToList();
                                break;
                            case "autor":
                                Ejemplares = Ejemplares.OrderBy(c => c.autor).ToList();
                                break;
                            case "autor_desc":
                            Ejemplares = Ejemplares.OrderByDescending(c => c.autor).ToList();
                                break;
                            default:
                            Ejemplares = Ejemplares.OrderBy(c => c.titulo).ToList();
                                break;
                        }

                    //Regresamos resultados
                    ViewBag.Campo1 = campo1;
                    // These values are the possibly blanked ones, so paging links repeat the
                    // normalised search.
                    ViewBag.Campo2 = campo2;
                    ViewBag.Campo3 = campo3;
                    ViewBag.Termino1 = termino1;
                    ViewBag.Termino2 = termino2;
                    ViewBag.Termino3 = termino3;
                    ViewBag.Operador1 = operador1;
                    ViewBag.Operador2 = operador2;
                    // The total count is passed back so later pages can recompute paginasTotales.
                    ViewBag.Registros = registros;
                    ViewBag.IdBiblioteca = idBiblioteca;
                    ViewBag.idtipomaterial = idTipoMaterial;
                    ViewBag.Page = pageNumber;
                    return View(Ejemplares);
                }
                return RedirectToAction("MensajeSinPlantilla", "Home", new { mensaje = "No se encontraron ejemplares!" });

            }
            catch (Exception e)
            {
                // The new exception's message carries the original's full text, including its
                // stack trace.
                throw new Exception(e.ToString());

             }
        }
     
    }
}
