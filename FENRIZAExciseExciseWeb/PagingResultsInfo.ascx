<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PagingResultsInfo" %>
<div id="divMainContainer" runat="server"></div>
<div><div id="divCurrentPageInfo" runat="server"></div></div>
<div><div id="divRecordsOnPage" runat="server"></div></div>
