<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Correspondence" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<h2>Correspondence <asp:Label ID="lblAccount" runat="server" /></h2>
<div><asp:HyperLink ID="hlNewLetter" runat="server" Text="New Letter" /> <asp:HyperLink ID="hlLabels" runat="server" Text="Print Labels" Target="_blank" /></div>
<asp:GridView ID="gvLetters" runat="server" AutoGenerateColumns="false" EmptyDataText="No correspondence.">
<Columns>
<asp:HyperLinkField HeaderText="Letter" DataTextField="CorrespondenceID" DataNavigateUrlFields="CorrespondenceID,AccountID" DataNavigateUrlFormatString="~/EditCorrespondence.aspx?id={0}&AccountId={1}" />
<asp:BoundField HeaderText="Account" DataField="AccountID" />
<asp:BoundField HeaderText="Template" DataField="TemplateKey" />
<asp:BoundField HeaderText="Subject" DataField="Subject" />
<asp:BoundField HeaderText="Email" DataField="EmailStatus" />
<asp:BoundField HeaderText="Print" DataField="PrintStatus" />
<asp:BoundField HeaderText="Created" DataField="CreateDate" />
</Columns>
</asp:GridView>
</asp:Content>
