Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace FENRIZA.Shared.Utilities

    Public Module UtilityFunctions

        ''' <summary>Pressing Enter in the text box clicks the button. Nothing happens when either control is missing.</summary>
        Public Sub TieButton(Page As Page, TextBox As WebControl, Button As WebControl)
            If TextBox Is Nothing OrElse Button Is Nothing Then Return
            Dim script As String = "if ((event.which && event.which == 13) || (event.keyCode && event.keyCode == 13)) {" &
                                   "document.getElementById('" & Button.ClientID & "').click(); return false;} else {return true;}"
            TextBox.Attributes.Add("onkeypress", script)
        End Sub

        ''' <summary>Writes Text as one line to the file, appending or replacing its content.</summary>
        Public Sub AppendTextFile(Path As String, Append As Boolean, Text As String)
            Using sw As New StreamWriter(Path, Append)
                sw.WriteLine(Text)
            End Using
        End Sub

    End Module

End Namespace
