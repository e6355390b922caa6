<%@ Application Language="C#" Inherits="braraVio.Web.Global_asax" %>
