<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SimpleNoteEditor" %>
<div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div>
<table id="htblAdminNotes" runat="server"><tr><td></td></tr></table>
<table><tr id="trTopRow" runat="server"><td><div><asp:Label ID="lblAdminNotesTop" runat="server" /></div></td></tr></table>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:Label ID="lblTimeStamp2" runat="server" /></div>
<div><asp:Button ID="btnSaveComment2" runat="server" Text="Save Comment2" /></div>
<table><tr><td id="tdLeftAdmin" runat="server"></td></tr></table>
<div><asp:Label ID="lblAdminNotes" runat="server" /></div>
<div><asp:ImageButton ID="imgViewHistory1" runat="server" AlternateText="View History1" /></div>
<div><asp:Label ID="lblTimeStamp" runat="server" /></div>
<div><asp:Button ID="btnSaveComment" runat="server" Text="Save Comment" /></div>
<div><asp:TextBox ID="txtAdminNotes" runat="server" /></div>
