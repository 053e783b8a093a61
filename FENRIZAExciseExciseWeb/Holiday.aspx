<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Holiday" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Button ID="btnNotes" runat="server" Text="Notes" /></div>
<div><asp:Label ID="Label1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><telerik:RadAjaxPanel ID="loadingRadAjaxPanel" runat="server" /></div>
<div><asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false" DataKeyNames="HolidayID" AutoGenerateEditButton="true"><Columns><asp:BoundField DataField="HolidayID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="SpecialDate" HeaderText="Special date" DataFormatString="{0:d}" ApplyFormatInEditMode="true" /><asp:CheckBoxField DataField="PostPoneDueDate" HeaderText="Postpone due date" /><asp:CheckBoxField DataField="AllowLogin" HeaderText="Allow login" /><asp:CheckBoxField DataField="Active" HeaderText="Active" /><asp:BoundField DataField="LoginScreenMsg" HeaderText="Login screen message" /></Columns></asp:GridView></div>
<div><asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:ExciseConnectionString %>" SelectCommand="SELECT HolidayID, SpecialDate, PostPoneDueDate, AllowLogin, Active, LoginScreenMsg FROM tblHoliday ORDER BY Active DESC, SpecialDate DESC, HolidayID" UpdateCommand="UPDATE tblHoliday SET SpecialDate = @SpecialDate, PostPoneDueDate = @PostPoneDueDate, AllowLogin = @AllowLogin, Active = @Active, LoginScreenMsg = @LoginScreenMsg WHERE HolidayID = @HolidayID" /></div>
</asp:Content>
