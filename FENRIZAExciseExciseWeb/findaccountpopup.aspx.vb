' Sets up a popup page with a client-side Done function. Done reads the first-name and last-name
' boxes and passes them to the opener window's update function as a two-element array. It then
' closes the popup.
Imports FENRIZA.CSLib.CSCommon
Imports FENRIZALib
Imports FENRIZA.Shared.Web
Public Class findaccountpopup
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strScript As String
        ' The string carries its own script tags, because the three-argument registration below
        ' adds none.
        strScript = "<script>" & System.Environment.NewLine _
            & "         function Done()" & System.Environment.NewLine _
            & vbTab & vbTab & vbTab & "{  " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & " " & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & " " & System.Environment.NewLine _
            & vbTab & vbTab & vbTab & "var fName=document.getElementById('txtFirstName').value;" & vbTab & "  " & System.Environment.NewLine _
            & "var lName=document.getElementById('txtLastName').value;" & vbTab & System.Environment.NewLine _
            & "var ret= new Array(fName,lName);" & System.Environment.NewLine _
            & "window.opener.update(ret);        " & System.Environment.NewLine _
            & vbTab & vbTab & vbTab & "window.close();  " & System.Environment.NewLine _
            & vbTab & vbTab & vbTab & "}  " & System.Environment.NewLine _
            & vbTab & "       </script>"
        ' The page type together with the key "done" identifies this block, so registering it
        ' again in the same request does not add a duplicate.
        Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "done", strScript)
    End Sub

End Class
