<%@ Control Language="C#" AutoEventWireup="false" Inherits="braraVio.Web.ctl_ShowRouteDB" %>
