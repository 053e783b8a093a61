Option Compare Text

Imports System.Web
Imports FENRIZALib.Conversion

Public Class ShowPDF
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Document ID taken from the "ID" query value on each call to ShowPDF or ShowPDFOld; a
    ''' positive value selects one document directly and overrides the payment and account lookups.
    ''' </summary>
    Private _DocumentID As Integer

    ''' <summary>
    ''' Only employees get the document; everyone else is redirected to their home page, and the
    ''' Return makes sure ShowPDF is not reached if the redirect does not end the request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsEmployee() = False Then
            Response.Redirect(ProperHomePage)
            Return
        End If

        ' ShowPDF writes the whole response itself, so nothing from the page markup is meant to
        ' follow it.
        ShowPDF()
    End Sub

    ''' <summary>
    ''' Picks the extension used to choose the content type: the stored image format, unless the
    ''' description ends in a dot plus four characters. Examples: ("scan.jpeg", "tif") gives "jpeg"
    ''' because ".jpeg" has length 5; ("report.pdf", "tif") gives "tif" because ".pdf" has length 4.
    ''' So a 3-letter ending never overrides the format, but a 4-letter one such as ".docx" or
    ''' ".tiff" does.
    ''' </summary>
    Public Function ChangeExtention(DocumentDescription As String, ImageFormat As String) As String

        Dim ImageExt As String
        Dim DocumentDesc As String
        Dim DesctAdd As String

        ImageExt = ImageFormat
        DocumentDesc = DocumentDescription
        ' A null description becomes empty so the LastIndexOf call below is safe and the stored
        ' format is used.
        If String.IsNullOrEmpty(DocumentDesc) Then DocumentDesc = String.Empty
        ' LastIndexOf takes the final dot, so "a.b.xlsx" yields ".xlsx" rather than ".b.xlsx".
        If DocumentDesc.LastIndexOf(".") > -1 Then
            DesctAdd = DocumentDesc.Substring(DocumentDesc.LastIndexOf("."))
            If DesctAdd.Length = 5 Then
                ImageExt = DesctAdd
            End If
        End If
        ' Every dot is stripped, so a format stored as ".tif" and a description ending ".docx"
        ' both come back without a dot, matching the Case labels in ShowPDF.
        ImageExt = ImageExt.Replace(".", String.Empty)
        Return ImageExt

    End Function

    ''' <summary>
    ''' Serves one stored file to the browser. The document list comes from a single document ID, or
    ''' else from a payment, or else from an account, all read from the query string. Only the first
    ''' image of the first document that has any images is written out, with headers chosen by its
    ''' extension from ChangeExtention. A .msg file is emailed instead of downloaded when a clerk
    ''' address is configured.
    ''' </summary>
    Public Sub ShowPDF()
        Dim cDocumentList As Remoting.cDocuments = Nothing
        Dim iPaymentID As Integer
        Dim cPayment As Remoting.cPayment
        Dim iAccountID As Integer
        Dim cAccount As Remoting.cAccount

        Dim oTiffWriter As [Shared].ImageConversion.TiffPdfWriter

        ' Read again here rather than in Page_Load, so any caller of ShowPDF sees the current
        ' query string.
        _DocumentID = CIntFromObj(Request.QueryString("ID"))

        Dim dl = GetDataLayer()
        ' Fallback order when no document ID is given: a positive "paymentid" wins; otherwise the
        ' "accountid" value is used as is. A negative "ID" matches neither this branch nor the one
        ' below, so the list stays Nothing and an empty response is sent.
        If _DocumentID = 0 Then
            iPaymentID = 0
            iPaymentID = CIntFromObj(Request.QueryString("paymentid"))
            If iPaymentID > 0 Then
                cPayment = dl.CF.NewcPayment
                cPayment.Load(iPaymentID)
                cDocumentList = cPayment.ImageDocuments
            Else
                ' No positivity check is made here, unlike paymentid; whatever the conversion
                ' returns is passed to Load.
                iAccountID = CIntFromObj(Request.QueryString("accountid"))
                cAccount = dl.CF.NewcAccount
                cAccount.Load(iAccountID)
                cDocumentList = cAccount.ImageDocuments
            End If
        End If
        ' Builds an empty collection on the data layer's database and globals, then fills it with
        ' just the requested document.
        If _DocumentID > 0 Then
            cDocumentList = New Remoting.cDocuments(dl.DataBase, dl.Globals)
            cDocumentList.LoadSingleItem(_DocumentID)
        End If

        oTiffWriter = Nothing

        Dim iCount As Integer
        Dim FirstImage As Boolean
        ' Both guards lead straight to the final Flush and Close, so a missing or empty list
        ' produces an empty response rather than an error.
        If cDocumentList Is Nothing = False Then
            If cDocumentList.Count > 0 Then
                iCount = 0
                FirstImage = False
                ' A document with no images leaves iCount at 0 and the loop moves on to the next
                ' document. That way the first document that actually has an image is the one
                ' served.
                For Each cDoc As Remoting.cDocument In cDocumentList
                    For Each cImage In cDoc.Images
                        ' Both values are lowercased before the lookup; with Option Compare Text
                        ' the Select Case comparison is also case-insensitive.
                        Dim strFileExtension = ChangeExtention(cDoc.DocumentDescription.ToLower(), cImage.ImageFormat.ToLower())
                        Select Case strFileExtension
                            Case "pdf"
                                ' A null or empty byte array raises an exception naming the image
                                ' ID and path, instead of sending a zero-length PDF.
                                Dim pPDFOutput As Byte() = cImage.GetImageBytes
                                If pPDFOutput Is Nothing Then
                                    Throw New Exception(String.Format("Error file {0}-{1} Not found or is 0 bytes", cImage.ImageID, cImage.ImagePath))
                                End If
                                If pPDFOutput.Length = 0 Then
                                    Throw New Exception(String.Format("Error file {0}-{1} Not found or is 0 bytes", cImage.ImageID, cImage.ImagePath))
                                End If
                                Try
                                    ' All earlier output and headers are cleared so the response
                                    ' holds only this PDF, with an exact Content-Length matching
                                    ' the bytes written.
                                    Response.Clear()
                                    Response.ClearContent()
                                    Response.ClearHeaders()
                                    Response.AddHeader("Content-Type", "application/pdf")
                                    Response.AddHeader("Accept-ranges", "bytes")
                                    Response.AddHeader("Content-Length", pPDFOutput.Length.ToString)
                                    ' The file name here is built from the source table and ID
                                    ' only, for example "Payment_12.pdf"; the description is not
                                    ' used for PDFs.
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & ".pdf")
                                    Response.OutputStream.Write(pPDFOutput, 0, pPDFOutput.Length)
                                    Response.Flush()
                                    ' Response.End finishes the request after the flush, so the
                                    ' PDF is the complete response and the code after this block
                                    ' is not reached in normal runs.
                                    Response.End()
                                Finally
                                End Try
                                Exit For
                            Case "tif", "tiff"
                                ' "tiff" is folded into "tif" so the content type and the file
                                ' name extension are the same for both spellings.
                                strFileExtension = "tif"
                                Response.ContentType = "image/" & strFileExtension
                                Response.AddHeader("Content-Type", Response.ContentType)
                                ' The description is appended directly after the ID with no
                                ' separator, e.g. table "Account", ID 7, description "scan" gives
                                ' "Account_7scan.tif".
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription & "." & strFileExtension)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "jpg", "png", "gif", "jpeg", "bmp"
                                ' The extension becomes the image subtype, so "jpg" gives
                                ' "image/jpg" and "jpeg" gives "image/jpeg".
                                Response.ContentType = "image/" & strFileExtension
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription & "." & strFileExtension)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            ' For the Office, text and markup types below, no extension is
                            ' appended to the file name, so the browser sees whatever ending the
                            ' description already carries.
                            Case "doc"
                                ' WriteTo copies the whole memory buffer regardless of the
                                ' stream's current position.
                                Response.ContentType = "application/vnd.ms-word"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "docx"
                                Response.ContentType = "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "xls"
                                Response.ContentType = "application/vnd.ms-excel"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "xlsx"
                                Response.ContentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "ppt"
                                Response.ContentType = "application/vnd.ms-powerpoint"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "pptx"
                                Response.ContentType = "application/vnd.openxmlformats-officedocument.presentationml.presentation"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "rtf", "rtfx"
                                Response.ContentType = "text/rtf"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "txt"
                                Response.ContentType = "text/plain"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "htm", "html"
                                Response.ContentType = "text/html"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            Case "xml"
                                Response.ContentType = "text/xml"
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            ' Unlike the other types, audio and video are sent with an
                            ' "attachment" disposition, which asks the browser to save the file
                            ' rather than show it. Only mp4 maps to "video/mp4"; mp3 gets
                            ' "audio/mpeg".
                            Case "mp3", "mp4"
                                Response.ContentType = If(strFileExtension = "mp4", "video/mp4", "audio/mpeg")
                                Response.AddHeader("Content-Type", Response.ContentType)
                                Response.AddHeader("Content-Disposition", "attachment; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                            ' Any extension not listed above ends up here. A .msg file is emailed
                            ' only when the configured clerk address contains "@"; every other
                            ' case, including .msg without an address, is downloaded using the
                            ' document's stored MIME type.
                            Case Else
                                Dim bDoEmailAttachment = False
                                If strFileExtension = "msg" Then
                                    ' The clerk address setting acts as the on/off switch for
                                    ' emailing .msg files and is also the recipient used by
                                    ' SendOutlookFileViaEmail.
                                    If GetEmailAddressForOutLookAttachments().Contains("@") Then bDoEmailAttachment = True
                                End If
                                If bDoEmailAttachment = True Then
                                    ' Same base name as the download headers use; String.Concat
                                    ' turns SourceID into text, e.g. "Account", 7, "Inbox note"
                                    ' gives "Account_7Inbox note".
                                    Dim strFileName As String = String.Concat(cDoc.SourceTable, "_", cDoc.SourceID, cDoc.DocumentDescription)
                                    ' Spaces become underscores ("Account_7Inbox_note"), and
                                    ' ".msg" is added only if missing, so "x.MSG" is not doubled
                                    ' because the check is lowercased.
                                    strFileName = strFileName.Replace(" ", "_")
                                    If strFileName.ToLower.EndsWith(".msg") = False Then
                                        strFileName = String.Concat(strFileName, ".msg")
                                    End If
                                    ' GetFileName keeps only the part after the last directory
                                    ' separator, so the file always lands directly in the uploads
                                    ' folder.
                                    strFileName = System.IO.Path.GetFileName(strFileName)
                                    ' MapPath of a path ending in "/" returns a physical folder
                                    ' path ending in a separator, which is why plain concatenation
                                    ' forms a valid path below.
                                    Dim strDirectoryString As String = Server.MapPath("~/uploads/")
                                    Dim strFilePath As String = String.Concat(strDirectoryString, strFileName)
                                    ' The bytes are saved to disk first because
                                    ' SendOutlookFileViaEmail takes a file path and reads the file
                                    ' back. An existing file of the same name is overwritten.
                                    System.IO.File.WriteAllBytes(strFilePath, cImage.GetImageBytes)
                                    ' Failures while sending are caught and logged inside
                                    ' SendOutlookFileViaEmail, so the redirect still happens even
                                    ' if the email was not sent.
                                    SendOutlookFileViaEmail(strFilePath)
                                    ' The user returns to the path of the referring page (its
                                    ' query string is dropped), or to their home page when there
                                    ' is no referrer.
                                    Response.Redirect(If(Request.UrlReferrer IsNot Nothing, Request.UrlReferrer.AbsolutePath, ProperHomePage))
                                End If
                                If bDoEmailAttachment = False Then
                                    ' The document's own stored MIME type is used because the
                                    ' extension gives nothing to go on here.
                                    Response.ContentType = cDoc.MimeType
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Dim MemStream As System.IO.MemoryStream = cImage.GetImageMemoryStream
                                    ' The byte size is added to the disposition value after the
                                    ' file name as ";size=".
                                    Response.AddHeader("Content-Disposition", "attachment; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription & ";size=" & MemStream.Length.ToString)
                                    MemStream.WriteTo(Response.OutputStream)
                                End If
                        End Select
                        ' Counting the served image and leaving the image loop after it means only
                        ' one file is ever written. The check after the loop then stops the
                        ' document loop too.
                        iCount += 1
                        Exit For
                    Next cImage
                    If iCount > 0 Then Exit For
                Next cDoc
            End If
        End If
        ' Reached when the list is empty or after a non-PDF file has been written. Flush sends the
        ' buffered headers and body before Close drops the connection.
        Response.Flush()
        Response.Close()
    End Sub

    ''' <summary>
    ''' Earlier variant of ShowPDF with the same document lookup and per-type handling. It differs
    ''' in that it walks every image of every document instead of stopping after the first. TIFF
    ''' images are also not sent directly: each one is appended to a PdfFactory, and the combined
    ''' PDF is saved to the response after all documents have been visited.
    ''' </summary>
    Public Sub ShowPDFOld()
        Dim cDocumentList As Remoting.cDocuments = Nothing
        Dim iPaymentID As Integer
        Dim cPayment As Remoting.cPayment
        Dim iAccountID As Integer
        Dim cAccount As Remoting.cAccount

        Dim oTiffWriter As [Shared].ImageConversion.TiffPdfWriter

        _DocumentID = CIntFromObj(Request.QueryString("ID"))

        Dim dl = GetDataLayer()
        If _DocumentID = 0 Then
            iPaymentID = 0
            iPaymentID = CIntFromObj(Request.QueryString("paymentid"))
            If iPaymentID > 0 Then
                cPayment = dl.CF.NewcPayment
                cPayment.Load(iPaymentID)
                cDocumentList = cPayment.ImageDocuments
            Else
                iAccountID = CIntFromObj(Request.QueryString("accountid"))
                cAccount = dl.CF.NewcAccount
                cAccount.Load(iAccountID)
                cDocumentList = cAccount.ImageDocuments
            End If
        End If
        If _DocumentID > 0 Then
            cDocumentList = New Remoting.cDocuments(dl.DataBase, dl.Globals)
            cDocumentList.LoadSingleItem(_DocumentID)
        End If

        oTiffWriter = Nothing

        Dim iCount As Integer
        Dim FirstImage As Boolean
        If cDocumentList Is Nothing = False Then
            If cDocumentList.Count > 0 Then
                iCount = 0
                FirstImage = False
                ' The Using block disposes the factory after the combined PDF has been written,
                ' including when an exception leaves the loops.
                Using cPDFFile As New Imaging.PdfFactory
                    For Each cDoc As Remoting.cDocument In cDocumentList
                        For Each cImage In cDoc.Images
                            Dim strFileExtension = ChangeExtention(cDoc.DocumentDescription.ToLower(), cImage.ImageFormat.ToLower())
                            Select Case strFileExtension
                                ' Here the Exit For after the PDF block leaves only the image loop
                                ' of the current document.
                                Case "pdf"
                                    Dim pPDFOutput As Byte() = cImage.GetImageBytes
                                    If pPDFOutput Is Nothing Then
                                        Throw New Exception(String.Format("Error file {0}-{1} Not found or is 0 bytes", cImage.ImageID, cImage.ImagePath))
                                    End If
                                    If pPDFOutput.Length = 0 Then
                                        Throw New Exception(String.Format("Error file {0}-{1} Not found or is 0 bytes", cImage.ImageID, cImage.ImagePath))
                                    End If
                                    Try
                                        Response.Clear()
                                        Response.ClearContent()
                                        Response.ClearHeaders()
                                        Response.AddHeader("Content-Type", "application/pdf")
                                        Response.AddHeader("Accept-ranges", "bytes")
                                        Response.AddHeader("Content-Length", pPDFOutput.Length.ToString)
                                        Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & ".pdf")
                                        Response.OutputStream.Write(pPDFOutput, 0, pPDFOutput.Length)
                                        Response.Flush()
                                        Response.End()
                                    Finally
                                    End Try
                                    Exit For
                                ' TIFF pages from all documents are collected into one PDF instead
                                ' of being streamed one by one.
                                Case "tif", "tiff"
                                    ' Headers are set only when the TIFF is the very first image
                                    ' processed (iCount = 0). A TIFF after any other image is
                                    ' still appended to the PDF, but these headers are not set.
                                    If iCount = 0 Then
                                        Response.Clear()
                                        Response.ClearContent()
                                        ' Private cacheability lets the browser cache the
                                        ' generated PDF but tells shared caches not to store it.
                                        Response.Cache.SetCacheability(HttpCacheability.Private)
                                        Response.ContentType = "application/pdf"

                                        Response.AddHeader("Content-Type", "application/pdf")
                                        Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & ".pdf")
                                    End If
                                    cPDFFile.AppendFromStream(cImage.GetImageMemoryStream, strFileExtension, 1)
                                    ' Records that at least one TIFF page was appended, so the
                                    ' combined PDF is saved after the loops.
                                    FirstImage = True
                                Case "jpg", "png", "gif", "jpeg", "bmp"
                                    Response.ContentType = "image/" & strFileExtension
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription & "." & strFileExtension)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "doc"
                                    Response.ContentType = "application/vnd.ms-word"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "docx"
                                    Response.ContentType = "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "xls"
                                    Response.ContentType = "application/vnd.ms-excel"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "xlsx"
                                    Response.ContentType = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "ppt"
                                    Response.ContentType = "application/vnd.ms-powerpoint"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "pptx"
                                    Response.ContentType = "application/vnd.openxmlformats-officedocument.presentationml.presentation"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "rtf", "rtfx"
                                    Response.ContentType = "text/rtf"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "txt"
                                    Response.ContentType = "text/plain"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "htm", "html"
                                    Response.ContentType = "text/html"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "xml"
                                    Response.ContentType = "text/xml"
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "inline; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case "mp3", "mp4"
                                    Response.ContentType = If(strFileExtension = "mp4", "video/mp4", "audio/mpeg")
                                    Response.AddHeader("Content-Type", Response.ContentType)
                                    Response.AddHeader("Content-Disposition", "attachment; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription)
                                    cImage.GetImageMemoryStream.WriteTo(Response.OutputStream)
                                Case Else
                                    Dim bDoEmailAttachment = False
                                    If strFileExtension = "msg" Then
                                        If GetEmailAddressForOutLookAttachments().Contains("@") Then bDoEmailAttachment = True
                                    End If
                                    If bDoEmailAttachment = True Then
                                        Dim strFileName As String = String.Concat(cDoc.SourceTable, "_", cDoc.SourceID, cDoc.DocumentDescription)
                                        strFileName = strFileName.Replace(" ", "_")
                                        If strFileName.ToLower.EndsWith(".msg") = False Then
                                            strFileName = String.Concat(strFileName, ".msg")
                                        End If
                                        strFileName = System.IO.Path.GetFileName(strFileName)
                                        Dim strDirectoryString As String = Server.MapPath("~/uploads/")
                                        Dim strFilePath As String = String.Concat(strDirectoryString, strFileName)
                                        System.IO.File.WriteAllBytes(strFilePath, cImage.GetImageBytes)
                                        SendOutlookFileViaEmail(strFilePath)
                                        Response.Redirect(If(Request.UrlReferrer IsNot Nothing, Request.UrlReferrer.AbsolutePath, ProperHomePage))
                                    End If
                                    If bDoEmailAttachment = False Then
                                        Response.ContentType = cDoc.MimeType
                                        Response.AddHeader("Content-Type", Response.ContentType)
                                        Dim MemStream As System.IO.MemoryStream = cImage.GetImageMemoryStream
                                        Response.AddHeader("Content-Disposition", "attachment; filename=" & cDoc.SourceTable & "_" & cDoc.SourceID & cDoc.DocumentDescription & ";size=" & MemStream.Length.ToString)
                                        MemStream.WriteTo(Response.OutputStream)
                                    End If
                            End Select
                            ' There is no Exit For here, so every image of every document is
                            ' processed, and iCount counts all of them.
                            iCount += 1
                        Next cImage
                    Next cDoc
                    ' The combined PDF is written only if some TIFF was appended; otherwise the
                    ' factory's result is never touched.
                    If FirstImage = True Then
                        cPDFFile.ImageResult.Save(Response.OutputStream)
                    End If
                End Using
            End If
        End If
        Response.Flush()
        Response.Close()
    End Sub

    ''' <summary>
    ''' Returns the configured clerk address with surrounding spaces removed. An address of only
    ''' spaces therefore fails the "@" test and turns off the email path.
    ''' </summary>
    Function GetEmailAddressForOutLookAttachments() As String

        Dim dl = GetDataLayer()
        Return dl.Settings.ClerksEmailAddressForOutlookAttachments.Trim()

    End Function

    ''' <summary>
    ''' Emails the .msg file at the given path as a single attachment. It is sent to the clerk
    ''' address, or to the redirect-all addresses when that setting is filled. Any exception is
    ''' logged as a warning and not rethrown, so callers carry on even if the send fails.
    ''' </summary>
    Sub SendOutlookFileViaEmail(ByVal fileToAttach As String)

        Dim dl = GetDataLayer()

        Try
            Dim mess = New [Shared].Utilities.SendEmail()
            mess.EmailFrom = New Net.Mail.MailAddress(dl.Settings.EmailFromAddress, dl.Settings.EmailFromName)
            mess.EmailSmtpServer = SmtpServerAddress
            mess.EmailSmtpPort = SmtpServerPort
            ' Credentials are set only when a user name is configured; otherwise the SMTP server
            ' is used without authentication.
            If SmtpServerUser.Trim <> "" Then
                mess.EmailSmtpUsername = SmtpServerUser
                mess.EmailSmtpPassword = SmtpServerPassword
            End If
            Dim strClerkEmailAddress = GetEmailAddressForOutLookAttachments()

            Dim strEmailToAddress As String = strClerkEmailAddress
            Dim strRedirectEmailAddresses As String = strClerkEmailAddress
            ' A non-blank redirect setting replaces the clerk address entirely, so the clerk gets
            ' nothing while it is set.
            Dim strRedirectEmail = dl.Settings.RedirectAllEmailTo.Trim()
            If strRedirectEmail <> String.Empty Then
                strEmailToAddress = strRedirectEmail
                strRedirectEmailAddresses = strRedirectEmail
            End If

            Dim mailAddresses As New Net.Mail.MailAddressCollection()

            Dim emailArray As String() = strRedirectEmailAddresses.Split(";"c)
            For Each emailAddress As String In emailArray
                If emailAddress.Contains("@") Then
                    mailAddresses.Add(New Net.Mail.MailAddress(emailAddress.Trim(), $"{dl.Settings.CountyName} Email"))
                End If
            Next

            mess.EmailTo = mailAddresses
            ' The subject carries the county name and the saved file's name without extension,
            ' with any spaces turned into underscores.
            mess.EmailSubject = dl.Settings.CountyName & " Outlook file " + System.IO.Path.GetFileNameWithoutExtension(fileToAttach).Replace(" ", "_")

            Dim bytes As Byte() = Nothing

            ' The Using disposes the reader and the file stream it wraps when the block ends.
            Using file As New System.IO.BinaryReader(System.IO.File.OpenRead(fileToAttach))
                ' Reading the whole file into memory and attaching a MemoryStream means the
                ' attachment does not depend on the file handle, which is closed when this block
                ' ends.
                bytes = file.ReadBytes(Convert.ToInt32(file.BaseStream.Length))
                Dim documentStream = New System.IO.MemoryStream(bytes)
                ' The attachment keeps the file's name and is marked with the Outlook message MIME
                ' type.
                Dim attachment As New Net.Mail.Attachment(documentStream, System.IO.Path.GetFileName(fileToAttach), "application/vnd.ms-outlook")
                ' The attachment array is sized for exactly one element (upper bound 0).
                mess.EmailAttachment = New Net.Mail.Attachment(0) {}
                mess.EmailAttachment(0) = attachment
            End Using

            mess.EmailBodyIsHtml = False
            ' The plain-text body tells the recipient why the file arrived by email.
            mess.EmailBody = "This Outlook MSG file could not be downloaded directly to the downloads folder."

            ' TLS options come from settings; the meaning of the final False argument is defined
            ' by cEmailTslProperties.
            Dim TSL = New [Shared].cEmailTslProperties(
                    dl.Settings.SendEmailViaTSL,
                    dl.Settings.SendEmailViaTSLDomainName,
                    dl.Settings.SendEmailViaTSLSmtpSSL,
                    False)

            mess.Send(TSL)

        Catch ex As Exception
            ' Logging as a warning with the exception attached keeps the failure visible while the
            ' caller continues to its redirect.
            LogMessage("Email " & ex.Message, ex, System.Diagnostics.TraceEventType.Warning, False)
        End Try

    End Sub

End Class
