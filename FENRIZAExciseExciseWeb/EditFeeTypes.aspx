<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditFeeTypes" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="FeeTypeID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="FeeTypeID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="FeeTypeCode" HeaderText="FeeTypeCode" /><asp:BoundField DataField="FeeTypeDescription" HeaderText="FeeTypeDescription" /><asp:BoundField DataField="DefaultFeeAmount" HeaderText="DefaultFeeAmount" /><asp:BoundField DataField="ProgramControl" HeaderText="ProgramControl" /></Columns></asp:GridView>
<div><asp:Label ID="lblCurrentMode" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
