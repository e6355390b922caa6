<%@ Application Inherits="braraVio.Web.WebApiApplication" Language="C#" %>
