<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.GridPaymentsForReturnMobile" %>
<div><asp:DataGrid ID="dgdPaymentAlloc" runat="server" /></div>
