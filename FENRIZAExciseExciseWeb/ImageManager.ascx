<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ImageManager" %>
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div>
<div><div id="divNumPages" runat="server"></div></div>
<div><div id="divNumRecords" runat="server"></div></div>
<div><span id="spanScan" runat="server"></span></div>
<div><asp:HyperLink ID="hlScanNew" runat="server" Text="Scan New" /></div>
<div><span id="spanAttach" runat="server"></span></div>
<div><asp:HyperLink ID="hlAttachFile" runat="server" Text="Attach File" /></div>
<div><asp:LinkButton ID="lbRefresh" runat="server" Text="Refresh" /></div>
<div><asp:GridView ID="dgdImages" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:HyperLinkField HeaderText="Document" DataTextField="DocumentDescription" SortExpression="DocumentDescription" DataNavigateUrlFields="DocumentID" DataNavigateUrlFormatString="~/ShowPDF.aspx?ID={0}" Target="_blank" />
<asp:BoundField HeaderText="Type" DataField="DocumentType" SortExpression="DocumentType" />
<asp:BoundField HeaderText="Pages" DataField="PageCount" />
<asp:BoundField HeaderText="Added" DataField="CreateDate" SortExpression="CreateDate" />
<asp:CommandField ShowDeleteButton="true" />
</Columns>
</asp:GridView></div>
<div><telerik:RadCodeBlock ID="Codeblock1" runat="server" /></div>
