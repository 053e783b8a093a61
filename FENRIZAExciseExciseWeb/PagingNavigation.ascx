<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PagingNavigation" %>
<div id="divMainContainer" runat="server"></div>
