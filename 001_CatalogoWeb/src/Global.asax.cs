using System.Web;
using System.Web.Mvc;
using System.Web.Routing;

namespace CatalogoWeb
{
    /// <summary>
    /// Starts the site: every address goes to {controller}/{action}/{id}, by default Home/Index.
    /// </summary>
    public class MvcApplication : HttpApplication
    {
        protected void Application_Start()
        {
            RouteTable.Routes.MapRoute("Default", "{controller}/{action}/{id}",
                new { controller = "Home", action = "Index", id = UrlParameter.Optional });
        }
    }
}
