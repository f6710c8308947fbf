<%@ Application Codebehind="Global.asax.cs" Inherits="CatalogoWeb.MvcApplication" Language="C#" %>
