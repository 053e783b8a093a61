<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ManagementPaymentsForSubAccount" %>
<div><asp:Repeater ID="rptManagedPayments" runat="server" /></div>
<div><asp:Literal ID="ltlNoRecordsFound" runat="server" /></div>
