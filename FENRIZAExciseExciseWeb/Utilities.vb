Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.HtmlControls


''' <summary>
''' Shared page helpers: one adds the jQuery and jQuery UI stylesheet and scripts to a page, and one
''' reduces typed email text to a bare address.
''' </summary>
Public Module Utilities

   Public Sub RegisterJQuery(ByRef tPage As Page)
      Dim ssHTMLLink As HtmlLink
      ssHTMLLink = New HtmlLink()
      ssHTMLLink.Href = "~/Style/jQuery/jquery-ui-1.8.10.custom.css"
      ssHTMLLink.Attributes.Add("type", "text/css")
      ssHTMLLink.Attributes.Add("rel", "stylesheet")
      ' Page.Header is Nothing unless the page's head element has runat="server", so this call
      ' needs one.
      tPage.Header.Controls.Add(ssHTMLLink)
      Dim dType As Type = tPage.GetType()
      Const FileName As String = "jquery-3.5.1.min.js"
      Const FileName2 As String = "jquery-ui-1.8.10.custom.min.js"
      Dim sJquery As String = "~/js/jQuery/" & FileName
      Dim sJqueryUI As String = "~/js/jQuery/" & FileName2

      ' Registrations are keyed by page type and key name, so repeated calls add each script once.
      ' The key names do not match the file versions but must stay unchanged for this check to
      ' work.
      If Not tPage.ClientScript.IsClientScriptIncludeRegistered(dType, "jQuery_1_4_4") Then
         tPage.ClientScript.RegisterClientScriptInclude(dType, "jQuery_1_4_4", tPage.ResolveClientUrl(sJquery))
      End If

      If Not tPage.ClientScript.IsClientScriptIncludeRegistered(dType, "jQuery_1_8_10") Then
         tPage.ClientScript.RegisterClientScriptInclude(dType, "jQuery_1_8_10", tPage.ResolveClientUrl(sJqueryUI))
      End If
   End Sub

   Public Function CleanUpEmailAddress(ByVal InputValue As String) As String
      InputValue = InputValue.Replace("'", String.Empty).Replace("`", String.Empty).Replace("<", "").Replace(">", "").Replace("@lt;", "").Replace("@gt;", "").Replace("&lt;", "").Replace("&gt;", "")
      InputValue = InputValue.Trim()
      If (InputValue.Contains(" ")) Then
         InputValue = InputValue.Substring(InputValue.LastIndexOf(" ")).Trim()
      End If

      Return InputValue
   End Function

End Module
