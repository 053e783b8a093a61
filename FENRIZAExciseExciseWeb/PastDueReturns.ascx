<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PastDueReturns" %>
<div><igtbl:UltraWebGrid ID="uwgReturns" runat="server" /></div>
