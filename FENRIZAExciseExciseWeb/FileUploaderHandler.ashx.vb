Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.IO
Imports System.Text

''' <summary>
''' Session state is required: uploads go into a folder named after the session ID, and the saved
''' paths are handed on through Session.
''' </summary>
Public Class FileHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim sb As New StringBuilder
        ' Sized to the number of posted files, so skipped files leave Nothing entries; with zero
        ' files the upper bound is -1, which gives an empty array.
        Dim fileNames(context.Request.Files.Count - 1) As String
        If context.Request.Files.Count > 0 Then
            Dim files As HttpFileCollection = context.Request.Files
            Dim compacti As Integer = 0
            Dim localFilename As String = String.Empty

            For i As Integer = 0 To files.Count - 1
                Try
                    Dim postedFile As HttpPostedFile = files(i)
                    ' GetFileName drops any client-side directory part, so each file lands
                    ' directly in the session's upload folder.
                    localFilename = Path.GetFileName(postedFile.FileName)
                    localFilename = context.Server.MapPath("~/uploads/" & context.Session.SessionID & "/" & localFilename)
                    ' Only names ending in .pdf or .docx, in any letter case, are saved; others
                    ' are skipped without an error.
                    If (localFilename.ToLower.EndsWith(".pdf")) Or localFilename.ToLower.EndsWith(".docx") Then
                        If File.Exists(localFilename) Then
                            File.Delete(localFilename)
                        End If
                        Directory.CreateDirectory(Path.GetDirectoryName(localFilename))
                        postedFile.SaveAs(localFilename)
                        ' compacti packs saved paths at the front. With a.pdf, b.txt and c.docx,
                        ' the array becomes [a, c, Nothing].
                        fileNames(compacti) = localFilename
                        compacti += 1
                    End If

                Catch exc As Exception
                    ' A failure is recorded and the loop moves on to the next file; all errors are
                    ' logged together after the loop.
                    sb.AppendLine(String.Format("File Upload Error {0} ", localFilename))
                    sb.AppendLine(exc.Message)
                End Try
            Next
            ' Reversing moves the empty slots to the front: [a, c, Nothing] becomes [Nothing, c,
            ' a].
            Array.Reverse(fileNames)
        End If
        If sb.Length > 0 Then
            ExciseWebGlobal.LogMessage(sb.ToString, Nothing, TraceEventType.Error, False)
        End If
        ' Written on every request, even when the array is empty, so it replaces any list from an
        ' earlier upload.
        context.Session("filestoupload") = fileNames
    End Sub

End Class
