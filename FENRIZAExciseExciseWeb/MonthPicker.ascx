<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.MonthPicker" %>
<div><asp:CheckBox ID="chkJan" runat="server" Text="Jan" /></div>
<div><asp:CheckBox ID="chkFeb" runat="server" Text="Feb" /></div>
<div><asp:CheckBox ID="chkMar" runat="server" Text="Mar" /></div>
<div><asp:CheckBox ID="chkApr" runat="server" Text="Apr" /></div>
<div><asp:CheckBox ID="chkMay" runat="server" Text="May" /></div>
<div><asp:CheckBox ID="chkJun" runat="server" Text="Jun" /></div>
<div><asp:CheckBox ID="chkJul" runat="server" Text="Jul" /></div>
<div><asp:CheckBox ID="chkAug" runat="server" Text="Aug" /></div>
<div><asp:CheckBox ID="chkSep" runat="server" Text="Sep" /></div>
<div><asp:CheckBox ID="chkOct" runat="server" Text="Oct" /></div>
<div><asp:CheckBox ID="chkNov" runat="server" Text="Nov" /></div>
<div><asp:CheckBox ID="chkDec" runat="server" Text="Dec" /></div>
