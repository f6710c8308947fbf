using System.Net;
using System.Net.Http;

namespace CatalogoWeb.Tests
{
    /// <summary>
    /// Rows the tests work on, entered once per run as a librarian would: a library, a material
    /// type, a school, a patron group, a patron (WEB01, NIP 4321) and 12 records, each with one copy
    /// and its title and author fields; records 1 to 3 share an author the others lack. Rows of an
    /// earlier run are removed first.
    /// </summary>
    public class DatosDePrueba
    {
        public const string Conexion = "Server=127.0.0.1;Port=5433;Database=biblioteca;User Id=postgres;Password=x;";
        public const string Sitio = "http://127.0.0.1:8080";

        private const string Datos = @"
DELETE FROM prestamo.reservaciones WHERE no_adqui LIKE '92000%' OR no_cuenta LIKE 'WEB%';
DELETE FROM analisis.etiquetasmarc WHERE idficha BETWEEN 920001 AND 920012;
DELETE FROM analisis.ejemplares WHERE idficha BETWEEN 920001 AND 920012;
DELETE FROM analisis.fichas WHERE idficha BETWEEN 920001 AND 920012;
DELETE FROM catalogos.usuarios WHERE no_cuenta LIKE 'WEB%';
DELETE FROM catalogos.escuelas WHERE idescuela = 920;
DELETE FROM catalogos.grupos WHERE no_grupo = 920;
DELETE FROM catalogos.tiposmateriales WHERE idtipomaterial = 920;
DELETE FROM catalogos.bibliotecas WHERE idbiblioteca = 920;
INSERT INTO catalogos.bibliotecas VALUES (920, 'Biblioteca Web de Prueba', 'Web');
INSERT INTO catalogos.tiposmateriales VALUES (920, 'Libro web de prueba');
INSERT INTO catalogos.escuelas VALUES (920, 'Escuela Web de Prueba', 920);
INSERT INTO catalogos.grupos (no_grupo, descripcion, reservaciones, dias_reservacion) VALUES (920, 'Alumnos web', 5, 3);
INSERT INTO catalogos.usuarios (no_cuenta, nombre, nip, no_grupo, idescuela) VALUES ('WEB01', 'Eva Web', '4321', 920, 920);
INSERT INTO analisis.fichas (idficha, ficha_no, tipoficha, titulo, autor, clasificacion, isbn, idbiblioteca, idtipomaterial)
  SELECT 920000 + i, 920000 + i, 'M', 'Quetzalillo del valle ' || i, CASE WHEN i <= 3 THEN 'Luna Gonzaga' ELSE 'Rivas Olmedo' END,
         'QH' || i, '97870' || i, 920, 920 FROM generate_series(1, 12) i;
INSERT INTO analisis.ejemplares (idficha, ficha_no, no_adqui, idbiblioteca, accesible, ejemplar, volumen, tomo, idtipomaterial)
  SELECT 920000 + i, 920000 + i, (9200000 + i)::text, 920, 2, 1, 1, 1, 920 FROM generate_series(1, 12) i;
INSERT INTO analisis.etiquetasmarc (idficha, numetiqueta, subcampo, jerarquia, posicion, contenido, tipo)
  SELECT idficha, 245, 'a', 1, 1, titulo, 1 FROM analisis.fichas WHERE idficha BETWEEN 920001 AND 920012
  UNION ALL SELECT idficha, 100, 'a', 1, 1, autor, 2 FROM analisis.fichas WHERE idficha BETWEEN 920001 AND 920012;
";

        public DatosDePrueba()
        {
            Ejecuta(Datos);
        }

        public static object Ejecuta(string sql)
        {
            using (var con = new Npgsql.NpgsqlConnection(Conexion))
            {
                con.Open();
                return new Npgsql.NpgsqlCommand(sql, con).ExecuteScalar();
            }
        }

        /// <summary>
        /// A browser of its own: keeps its cookies and follows redirects.
        /// </summary>
        public static HttpClient Navegador()
        {
            return new HttpClient(new HttpClientHandler { CookieContainer = new CookieContainer() });
        }

        /// <summary>
        /// Opens a page and gives its status and its text with the HTML entities decoded.
        /// </summary>
        public static string Abre(HttpClient navegador, string ruta, out HttpStatusCode estado)
        {
            HttpResponseMessage respuesta = navegador.GetAsync(Sitio + ruta).Result;
            estado = respuesta.StatusCode;
            return WebUtility.HtmlDecode(respuesta.Content.ReadAsStringAsync().Result);
        }

        public static string Abre(HttpClient navegador, string ruta)
        {
            HttpStatusCode estado;
            string pagina = Abre(navegador, ruta, out estado);
            Xunit.Assert.Equal(HttpStatusCode.OK, estado);
            return pagina;
        }

        public static string EntraComo(HttpClient navegador, string cuenta, string nip)
        {
            var datos = new FormUrlEncodedContent(new[]
            {
                new System.Collections.Generic.KeyValuePair<string, string>("numCta", cuenta),
                new System.Collections.Generic.KeyValuePair<string, string>("nip", nip)
            });
            return WebUtility.HtmlDecode(navegador.PostAsync(Sitio + "/Home/LogIn", datos).Result.Content.ReadAsStringAsync().Result);
        }
    }
}
