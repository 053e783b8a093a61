<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PenaltyFlagMaintenance" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><asp:TextBox ID="idAccountsShown" runat="server" /></div>
<div><asp:CheckBox ID="chkThisAccount" runat="server" AutoPostBack="true" Text="This Account" /></div>
<div><asp:CheckBox ID="chkThisUser" runat="server" AutoPostBack="true" Text="This User" /></div>
<div><asp:CheckBox ID="chkThisManager" runat="server" AutoPostBack="true" Text="This Manager" /></div>
<div><asp:Button ID="btnBackToAccount" runat="server" Text="Back To Account" /></div>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:Label ID="lblDisplayed" runat="server" /></div>
<asp:GridView ID="GridViewPenaltyHistory" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnPageIndexChanging="OnPaging"><Columns><asp:CommandField ShowEditButton="true" /><asp:BoundField DataField="AccountId" HeaderText="Account" ReadOnly="true" /><asp:BoundField DataField="ReturnId" HeaderText="Return" ReadOnly="true" /><asp:BoundField DataField="YearMonth" HeaderText="Period" ReadOnly="true" /><asp:BoundField DataField="Penalty" HeaderText="Penalty" ReadOnly="true" /><asp:BoundField DataField="TotalDue" HeaderText="Total due" ReadOnly="true" /><asp:TemplateField HeaderText="Waived"><ItemTemplate><asp:CheckBox ID="cnkWaived" runat="server" Checked='<%# Eval("WaivePenalty") %>' /></ItemTemplate></asp:TemplateField><asp:TemplateField HeaderText="Edit log"><ItemTemplate><asp:TextBox ID="TxtEditLog" runat="server" Text='<%# Eval("EditLog") %>' /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
</form>
</body>
</html>
