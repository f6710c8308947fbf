/*
 * Data-access contract supplying library and material lists, plus one record's copies filtered by
 * library, material type and page.
 */
using CatalogoWeb.Models;
using CatalogoWeb.ViewModels;
using System.Collections.Generic;

namespace CatalogoWeb.DAL
{
    public interface IDatosAvanzada
    {
        IEnumerable<Biblioteca> obtieneBibliotecas();
        IEnumerable<Material> obtieneMateriales();
        IEnumerable<EjemplaresFicha> CargaEjemplares(long idficha, int idbiblio, int idtipomat, int PageConEje);
    }
}
