/*
 * Drives the running catalogue site over HTTP and checks the decoded HTML of each page. The
 * helpers come from DatosDePrueba: Navegador gives a client with its own cookies, Abre fetches a
 * page and, in its two-argument form, asserts status 200, and EntraComo posts the login form.
 * xUnit builds DatosDePrueba before the first test, which reloads the seeded rows. Most checks use
 * a fresh client so that no login carries over from one check to the next.
 */
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static CatalogoWeb.Tests.DatosDePrueba;

namespace CatalogoWeb.Tests
{
    /// <summary>
    /// Each page of the web catalogue opened as a patron's browser opens it, over HTTP through the
    /// hosted site and both services, on the rows of DatosDePrueba; then the rules its pages rest on.
    /// </summary>
    public class CatalogoTests : IClassFixture<DatosDePrueba>
    {
        /// <summary>
        /// The title term quetzalillo in library 920 matches all 12 seeded records. At ten rows a
        /// page, that makes two pages.
        /// </summary>
        private const string Busqueda = "/Home/BusquedaAvanzadaPorBiblioteca?campo1=1&termino1=quetzalillo&idbiblioteca=920&registros=12";

        /// <summary>
        /// Receives the shared fixture only so that xUnit supplies it. Nothing is kept, because
        /// every helper is static.
        /// </summary>
        public CatalogoTests(DatosDePrueba datos)
        {
        }

        /// <summary>
        /// Gives one match per table row. Group 1 is the first cell, the title, and group 2 is the
        /// second cell, the author. The pattern needs the tags written with no whitespace between
        /// them.
        /// </summary>
        private static MatchCollection Filas(string pagina)
        {
            return Regex.Matches(pagina, "<tr><td>(.*?)</td><td>(.*?)</td>");
        }

        [Fact]
        public void Index_ListaLasBibliotecasConLoEncontrado()
        {
            // Only the first term line is filled. The library link carries registros=12, the count
            // of matching copies.
            string inicio = Abre(Navegador(), "/?campo1=1&termino1=quetzalillo&operador1=1&campo2=1&termino2=&operador2=1&campo3=1&termino3=");
            Assert.Contains("&idbiblioteca=920&registros=12\">Biblioteca Web de Prueba</a>", inicio);
            Assert.Contains("No se encontraron ejemplares!", Abre(Navegador(), "/?campo1=1&termino1=xyzzyq"));
        }

        [Fact]
        public void LogIn_EntraConElNipDeLaCuentaYRechazaOtro()
        {
            HttpClient navegador = Navegador();
            // The rejected NIP comes first on the same client, and then the right one starts a
            // session. The client follows the redirect to Index, which shows the seeded patron's
            // name.
            Assert.Contains("La cuenta o el nip no son válidos.", EntraComo(navegador, "WEB01", "9999"));
            string inicio = EntraComo(navegador, "WEB01", "4321");
            Assert.Contains("Búsqueda avanzada", inicio);
            Assert.Contains("Eva Web | <a href=\"/Home/LogOut\">", inicio);
        }

        [Fact]
        public void LogOut_CierraLaSesion()
        {
            HttpClient navegador = Navegador();
            EntraComo(navegador, "WEB01", "4321");
            string inicio = Abre(navegador, "/Home/LogOut");
            Assert.Contains("Búsqueda avanzada", inicio);
            Assert.DoesNotContain("Eva Web", inicio);
            Assert.Contains("Iniciar sesión", inicio);
        }

        [Fact]
        public void BusquedaAvanzadaPorBiblioteca_PaginaDeDiezConSusLigas()
        {
            string primera = Abre(Navegador(), Busqueda);
            // 12 rows at ten a page give 2 pages. Titles start in ascending order, so the title
            // header link offers titulo_desc and the author header offers plain autor.
            Assert.Equal(10, Filas(primera).Count);
            Assert.Contains("Página 1 de 2", primera);
            Assert.Contains("&registros=12&page=2\">Siguiente</a>", primera);
            Assert.Contains("&page=1&sortOrder=titulo_desc\">Título</a>", primera);
            Assert.Contains("&page=1&sortOrder=autor\">Autor</a>", primera);
            string segunda = Abre(Navegador(), Busqueda + "&page=2");
            // Records 11 and 12 here mean that each page is cut before it is sorted. A text sort
            // of all twelve titles would put …8 and …9 last.
            Assert.Equal(new[] { "Quetzalillo del valle 11", "Quetzalillo del valle 12" }, new[] { Filas(segunda)[0].Groups[1].Value, Filas(segunda)[1].Groups[1].Value });
            Assert.Contains("&page=1\">Anterior</a>", segunda);
            Assert.DoesNotContain("Siguiente", segunda);
        }

        [Fact]
        public void BusquedaAvanzadaPorBiblioteca_OrdenaLaPaginaPorTituloOAutor()
        {
            // Titles compare as text within the page, so ascending starts at …1 and descending at
            // …9, since '9' follows '10'. Luna Gonzaga wrote records 1 to 3 and Rivas Olmedo the
            // rest, which sets the first author in each direction.
            Assert.Equal("Quetzalillo del valle 1", Filas(Abre(Navegador(), Busqueda))[0].Groups[1].Value);
            Assert.Equal("Quetzalillo del valle 9", Filas(Abre(Navegador(), Busqueda + "&sortOrder=titulo_desc"))[0].Groups[1].Value);
            Assert.Equal("Luna Gonzaga", Filas(Abre(Navegador(), Busqueda + "&sortOrder=autor"))[0].Groups[2].Value);
            string descendente = Abre(Navegador(), Busqueda + "&sortOrder=autor_desc");
            Assert.Equal("Rivas Olmedo", Filas(descendente)[0].Groups[2].Value);
            Assert.Contains("&sortOrder=autor\">Autor</a>", descendente);
        }

        [Fact]
        public void BusquedaAvanzadaPorBiblioteca_UneLosTerminosConSuOperador()
        {
            // Operator 1 means 'and'. Only records 1 to 3 have both terms, so the page shows 3
            // rows.
            string y = Abre(Navegador(), Busqueda + "&operador1=1&campo2=2&termino2=gonzaga");
            Assert.Equal(3, Filas(y).Count);
            Assert.Matches(@"Titulo: quetzalillo\s+y\s+Autor: gonzaga", y);
            // Operator 3 excludes the second term: 12 records less the 3 by Gonzaga leaves 9.
            Assert.Equal(9, Filas(Abre(Navegador(), Busqueda + "&operador1=3&campo2=2&termino2=gonzaga")).Count);
            // With one term, the second field and operator sent along are dropped from the links.
            Assert.DoesNotContain("campo2=", Abre(Navegador(), Busqueda + "&operador1=1&campo2=2&termino2="));
        }

        [Fact]
        public void BusquedaAvanzadaPorBiblioteca_SinResultadosLlevaAlMensaje()
        {
            // registros=0 leads to the message page, which is served without the catalogue
            // template.
            string mensaje = Abre(Navegador(), "/Home/BusquedaAvanzadaPorBiblioteca?campo1=1&termino1=xyzzyq&idbiblioteca=920&registros=0");
            Assert.Contains("<p>No se encontraron ejemplares!</p>", mensaje);
            Assert.DoesNotContain("Catálogo de la biblioteca", mensaje);
        }

        [Fact]
        public void Reservar_ReservaParaLaCuentaDeLaSesion()
        {
            HttpClient navegador = Navegador();
            EntraComo(navegador, "WEB01", "4321");
            // The reservation is also checked in the database. Its row holds the patron's name and
            // has activa and web set.
            Assert.Equal("<p>Reservación con Exito!!</p>", Abre(navegador, "/Home/Reservar?numadqui=9200005&idbiblio=920").Trim());
            Assert.Equal("Eva Web", Ejecuta("SELECT usuario FROM prestamo.reservaciones WHERE no_adqui = '9200005' AND no_cuenta = 'WEB01' AND activa AND web"));
            // A fresh client has no session, so the page still answers 200 with the parameters
            // message, and no row is written.
            Assert.Contains("Los parametros no son correctos!", Abre(Navegador(), "/Home/Reservar?numadqui=9200006&idbiblio=920"));
            Assert.Equal(0L, Ejecuta("SELECT count(*) FROM prestamo.reservaciones WHERE no_adqui = '9200006'"));
        }

        [Fact]
        public void Mensajes_ConYSinPlantilla()
        {
            string con = Abre(Navegador(), "/Home/MensajeConPlantilla?mensaje=Hola%20lector");
            Assert.Contains("<p>Hola lector</p>", con);
            Assert.Contains("Catálogo de la biblioteca", con);
            string sin = Abre(Navegador(), "/Home/MensajeSinPlantilla?mensaje=Hola%20lector");
            Assert.Contains("<p>Hola lector</p>", sin);
            Assert.DoesNotContain("Catálogo de la biblioteca", sin);
        }

        [Fact]
        public void versionCatalogo_DiceLaVersion()
        {
            Assert.Equal("V.1.1", Abre(Navegador(), "/Home/versionCatalogo"));
        }

        [Fact]
        public void CadenaBusqueda_DescribeLaBusqueda()
        {
            // Codes 1, 2 and 3 name Titulo, Autor and Tema, and * and - read as y and sin. This
            // text writes busco without an accent, while CadenaBusquedaBB writes buscó.
            Assert.Contains("Se busco la palabra: aves en Titulo y perez en Autor sin canoras en Tema",
                Abre(Navegador(), "/Home/CadenaBusqueda?campo1=1&termino1=aves&operador1=*&campo2=2&termino2=perez&operador2=-&campo3=3&termino3=canoras"));
            Assert.Contains("Se buscó la palabra: aves", Abre(Navegador(), "/Home/CadenaBusquedaBB?searchString=aves"));
        }

        [Fact]
        public void PaginasSinServicio_Abren()
        {
            // These pages call no service. DatosPersona answers only POST, so it is sent an empty
            // body and its status goes unchecked.
            HttpClient navegador = Navegador();
            Assert.Contains("<h2>Servicios</h2>", Abre(navegador, "/Home/Servicios"));
            Assert.Contains("<h2>Contacto</h2>", Abre(navegador, "/Home/Contacto"));
            Assert.Contains("<h2>Acerca de</h2>", Abre(navegador, "/Home/AcercaDe"));
            Assert.Contains("<h2>Ejemplares</h2>", Abre(navegador, "/Home/ListaEjemplares"));
            Assert.Contains("<form action=\"/Home/RangoResultado\"", Abre(navegador, "/Home/PHistoricos"));
            HttpResponseMessage datos = navegador.PostAsync(Sitio + "/Home/DatosPersona", new StringContent("")).Result;
            Assert.Contains("<h2>Datos de la búsqueda</h2>", WebUtility.HtmlDecode(datos.Content.ReadAsStringAsync().Result));
        }

        [Fact]
        public void PaginasDelServicioDeAlumnos_MuestranElRechazoDeLaLicencia()
        {
            // Logging in first puts a name and a NIP in the session, so each action gets past its
            // own checks to the student service call. The three-argument Abre is used because the
            // expected status is 500, with the generic service-fault text.
            HttpClient navegador = Navegador();
            EntraComo(navegador, "WEB01", "4321");
            foreach (string ruta in new[] { "MisPrestamos", "MisMultas", "MisReservaciones", "RangoResultado?fechaIni=2026-01-01&fechaFin=2026-12-31",
                "Renovar?numadqui=9200001&idbiblio=920", "AgregarReferencia?numadqui=9200001&idbiblio=920", "CancelarReservacion?numadqui=9200002&idbiblio=920" })
            {
                HttpStatusCode estado;
                string pagina = Abre(navegador, "/Home/" + ruta, out estado);
                Assert.Equal(HttpStatusCode.InternalServerError, estado);
                Assert.Contains("The server was unable to process the request due to an internal error", pagina);
            }
        }
    }
}
