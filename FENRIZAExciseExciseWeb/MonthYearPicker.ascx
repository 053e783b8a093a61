<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.MonthYearPicker" %>
<div><telerik:RadDatePicker ID="rdpMonthYear" runat="server" /></div>
