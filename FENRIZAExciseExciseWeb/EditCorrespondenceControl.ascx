<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.EditCorrespondenceControl" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<div><span id="lblError" runat="server"></span></div>
<asp:Panel ID="pnlSupportMode1" runat="server"><div><asp:HyperLink ID="hlPrint" runat="server" Text="Print" /></div><div><asp:HyperLink ID="hlViewWord" runat="server" Text="View Word" /></div><div><asp:HyperLink ID="hlViewHTML" runat="server" Text="View HTML" /></div></asp:Panel>
<div><asp:HyperLink ID="hlLinkBack" runat="server" Text="Link Back" /></div>
<asp:Panel ID="pnlCopyOf" runat="server"><div><asp:HyperLink ID="hlOriginal" runat="server" Text="Original" /></div><div><asp:Image ID="imgEmail" runat="server" /></div><div><asp:CheckBox ID="chkEmail" runat="server" Text="Email" /></div><div><asp:CheckBox ID="chkAutoSend" runat="server" Text="Auto Send" /></div><div><telerik:RadDatePicker ID="RadDatePicker1" runat="server" /></div></asp:Panel>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:TextBox ID="txtEmailTo" runat="server" /></div>
<div><asp:TextBox ID="txtEmailSubject" runat="server" /></div>
<div><asp:Image ID="imgPrinter" runat="server" /></div>
<div><asp:CheckBox ID="chkPrint" runat="server" Text="Print" /></div>
<div><asp:TextBox ID="txtAddress1" runat="server" /></div>
<div><asp:TextBox ID="txtAddress2" runat="server" /></div>
<div><asp:TextBox ID="txtAddress3" runat="server" /></div>
<div><asp:TextBox ID="txtAddress4" runat="server" /></div>
<div><asp:TextBox ID="txtAddress5" runat="server" /></div>
<div><asp:Label ID="lblAccount" runat="server" /></div>
<div><asp:Label ID="lblUser" runat="server" /></div>
<div><asp:Label ID="lblTemplate" runat="server" /></div>
<div><asp:Label ID="lblEmailStatus" runat="server" /></div>
<div><asp:Label ID="lblPrintStatus" runat="server" /></div>
<div><asp:Label ID="lblLastSentDate" runat="server" /></div>
<div><asp:Label ID="lblLastPrintDate" runat="server" /></div>
<div><asp:Label ID="lblFinalizedDate" runat="server" /></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><asp:CheckBox ID="idChkEmailPreview" runat="server" Text="Chk Email Preview" /></div>
<div><asp:TextBox ID="idtxtEmailPreview" runat="server" /></div>
<div><asp:Label ID="lblReportLocation" runat="server" /></div>
<div><asp:Label ID="lblStaticAttachments" runat="server" /></div>
<div><asp:TextBox ID="txtStaticAttachments" runat="server" /></div>
<div><asp:CheckBox ID="chkSendAsPDF" runat="server" Text="Send As PDF" /></div>
<div><asp:Label ID="lblNewRtfFileJustCreatedSoAutoDownloadForTheUser" runat="server" /></div>
<table><tr id="trAttachFile1" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblAttachFile" runat="server" /></div>
<div><asp:Label ID="lblAttached" runat="server" /></div>
<div><asp:TextBox ID="txtAttachedFileName" runat="server" /></div>
<div><asp:Button ID="btnDownload" runat="server" Text="Download" /></div>
<div><asp:Button ID="btnRemove" runat="server" Text="Remove" /></div>
<table><tr id="trAttachFile2" runat="server"><td><asp:Label ID="lblAttachFile2" runat="server" /><div><asp:Label ID="lblAttached2" runat="server" /></div><div><asp:TextBox ID="txtAttachedFileName2" runat="server" /></div><div><asp:Button ID="btnDownload2" runat="server" Text="Download2" /></div><div><asp:Button ID="btnRemove2" runat="server" Text="Remove2" /></div></td></tr></table>
<table><tr id="trAttachFile3" runat="server"><td><asp:Label ID="lblAttachFile3" runat="server" /><div><asp:Label ID="lblAttached3" runat="server" /></div><div><asp:TextBox ID="txtAttachedFileName3" runat="server" /></div><div><asp:Button ID="btnDownload3" runat="server" Text="Download3" /></div><div><asp:Button ID="btnRemove3" runat="server" Text="Remove3" /></div></td></tr></table>
<table><tr id="trAttachFileUploadAttachments" runat="server"><td></td></tr></table>
<table><tr id="trFUAttachFile1" runat="server"><td><asp:FileUpload ID="idFUAttachFile1" runat="server" /><div><asp:Button ID="UploadButtonidFUAttachFile1" runat="server" Text="Upload Buttonid FUAttach File1" /></div><div><asp:Label ID="lblStatusidFUAttachFile1" runat="server" /></div><div><asp:Button ID="idFUAttachFile1DownLoad" runat="server" Text="FUAttach File1 Down Load" /></div><div><asp:Button ID="idFUAttachFile1Delete" runat="server" Text="FUAttach File1 Delete" /></div></td></tr></table>
<table><tr id="trFUAttachFile2" runat="server"><td><asp:FileUpload ID="idFUAttachFile2" runat="server" /><div><asp:Button ID="UploadButtonidFUAttachFile2" runat="server" Text="Upload Buttonid FUAttach File2" /></div><div><asp:Label ID="lblStatusidFUAttachFile2" runat="server" /></div><div><asp:Button ID="idFUAttachFile2DownLoad" runat="server" Text="FUAttach File2 Down Load" /></div><div><asp:Button ID="idFUAttachFile2Delete" runat="server" Text="FUAttach File2 Delete" /></div></td></tr></table>
<table><tr id="trFUAttachFile3" runat="server"><td><asp:FileUpload ID="idFUAttachFile3" runat="server" /><div><asp:Button ID="UploadButtonidFUAttachFile3" runat="server" Text="Upload Buttonid FUAttach File3" /></div><div><asp:Label ID="lblStatusidFUAttachFile3" runat="server" /></div><div><asp:Button ID="idFUAttachFile3DownLoad" runat="server" Text="FUAttach File3 Down Load" /></div><div><asp:Button ID="idFUAttachFile3Delete" runat="server" Text="FUAttach File3 Delete" /></div><div><asp:Image ID="Image2" runat="server" /></div><div><asp:LinkButton ID="btnSave" runat="server" Text="Save" /></div><div><asp:Image ID="imgbtnSave" runat="server" /></div><div><asp:LinkButton ID="btnPDF" runat="server" Text="PDF" /></div><div><asp:Image ID="imgPrintAll" runat="server" /></div><div><asp:LinkButton ID="btnMSWord" runat="server" Text="MSWord" /></div><div><asp:Image ID="imgPrintToWord" runat="server" /></div></td></tr></table>
<div id="divPrintLabels" runat="server"><div><asp:HyperLink ID="hlLabelPrint" runat="server" Text="Label Print" /></div><div><asp:Image ID="imgPrintLabels" runat="server" /></div><div><asp:LinkButton ID="btnSendNow" runat="server" Text="Send Now" /></div><div><asp:Image ID="imgbtnSendNow" runat="server" /></div></div>
<div><asp:LinkButton ID="btnSendWordNow" runat="server" Text="Send Word Now" /></div>
<div><asp:Image ID="Image1" runat="server" /></div>
<div><asp:LinkButton ID="btnResend" runat="server" Text="Resend" /></div>
<div><asp:Image ID="imgBtnResend" runat="server" /></div>
<div><asp:LinkButton ID="btnReprint" runat="server" Text="Reprint" /></div>
<div><asp:Image ID="imgbtnReprint" runat="server" /></div>
<div><asp:LinkButton ID="btnCopy" runat="server" Text="Copy" /></div>
<div><asp:Image ID="imgbtnCopy" runat="server" /></div>
<div id="divDelete" runat="server"></div>
<div><asp:LinkButton ID="btnDelete" runat="server" Text="Delete" /></div>
<div><asp:Image ID="imgbtnDelete" runat="server" /></div>
<div id="divFinalize" runat="server"><div><asp:LinkButton ID="btnFinalize" runat="server" Text="Finalize" /></div><div><asp:Image ID="imgbtnFinalize" runat="server" /></div><div><asp:Label ID="idHtmlWindowStatus" runat="server" /></div><div><asp:HiddenField ID="idCorrespondencIdHidden" runat="server" /></div></div>
<div><asp:Button ID="idSaveHtmlLetter" runat="server" OnClick="SaveHTMLLetter_Click" Text="Save Html Letter" /></div>
<div><asp:Button ID="idSaveHtmlLetterUndo" runat="server" OnClick="SaveHtmlLetterUndo_Click" Text="Save Html Letter Undo" /></div>
<div><telerik:RadEditor ID="RadEditor1" runat="server" /></div>
<div><iframe id="iframeGreetingsLetter" runat="server"></iframe></div>
<div><asp:TextBox ID="idhtmlTextAreaForGreetingsLetter" runat="server" /></div>
<div><iframe id="iframeForCorrespondence" runat="server"></iframe></div>
<div><asp:TextBox ID="idhtmlTextAreaForCorrespondence" runat="server" /></div>
