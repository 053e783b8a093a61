' Builds printable correspondence for employees and streams it back as a single PDF, or as HTML
' served with a Word content type. Page_Load routes the request, and the PDF path loads each
' correspondence in turn. For each one it collects attachment PDFs, optionally sends the letter by
' email, draws the stored HTML letter into one shared ABCpdf document, and can mark the record as
' printed. Attachments are appended after all letters are drawn. CountExpectedPages runs the same
' page layout off-screen so that the last page of a letter can be left out. Option Compare Text
' makes every = and <> on strings in this class case-insensitive.
Option Compare Text
Imports FENRIZA.Excise
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports ABCpdf
Imports System.IO
Imports System.Web
Imports FENRIZA.Excise.Remoting.cGlobal
Imports FENRIZA.SharedRemoting
Public Class ShowCorrespondence
    Inherits ExcisePage

    ''' <summary>
    ''' Passed to XSettings.InstallRedistributionLicense in ShowCorrespondencePDF and in
    ''' CountExpectedPages.
    ''' </summary>
    Public Shared AbcLicense9 As String = "ABCPDF9_LICENSE_KEY_PLACEHOLDER"
    Public Shared AbcLicense11 As String = "ABCPDF11_LICENSE_KEY_PLACEHOLDER"

    Private _Type As String = "image"
    Private _Format As String = "pdf"

    ''' <summary>
    ''' Non-employees are redirected before anything is read or rendered, so no correspondence
    ''' record is loaded or changed for them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The timeout is very long because rendering many HTML letters and converting Word
        ' attachments can take a long time for a large batch.
        Server.ScriptTimeout = 2000000
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        ' A missing or unparsable session value leaves bSupressLastPage False, because TryParse
        ' sets its output to False when it fails.
        Dim sSuppressLastPage As String = "False"
        If Not (IsNothing(Session("suppressLastPage"))) Then
            sSuppressLastPage = Session("suppressLastPage").ToString()
        End If
        Dim bSupressLastPage As Boolean = False
        Boolean.TryParse(sSuppressLastPage, bSupressLastPage)

        _Format = StringUtils.GetString(Request.QueryString("format"), "").Trim.ToLower

        ' Only "btnmsword" produces Word output. Every other value, including an empty or missing
        ' format, goes to the PDF path, because both remaining branches make the same call.
        If _Format = "btnmsword" Then
            ShowCorrespondenceWord()
        ElseIf (_Format = "html") Or (_Format = "btnpdf") Then
            ShowCorrespondencePDF(bSupressLastPage, _Format)
        Else
            ShowCorrespondencePDF(bSupressLastPage, _Format)
        End If
    End Sub

    ''' <summary>
    ''' Produces one PDF for every correspondence key in the query string or session. Letters stored
    ''' as HTML are drawn page by page into imageDoc. The attachment PDFs gathered by
    ''' AddAllAttachmentsToEmail are then appended. The result is written as a download, and the
    ''' request ends.
    ''' </summary>
    Public Sub ShowCorrespondencePDF(ByVal suppressLastPage As Boolean, ByVal FormatOfOutPut As String)
        Dim sAccount As String = String.Empty
        Dim sSubject As String = String.Empty
        Dim sSubjectOriginal As String = String.Empty
        Dim dl As ExciseDataLayer = DataLayer
        Dim attachmentList As New List(Of Byte())
        Dim attachmentListAtEndOfDocument As New List(Of Byte())
        Dim hasHeader As Boolean = False
        Dim bPrintOriginal As Boolean = True
        Dim printAndMark As Boolean = False
        Dim firstPageShown As Boolean = False
        Dim sendCorrespondence As Boolean = False

        ' Only the presence of the key matters here, so any value, even an empty one, turns on
        ' marking.
        If Not Request.QueryString("markprinted") Is Nothing Then
            printAndMark = True
        End If

        If Not Request.QueryString("printorsend") Is Nothing Then
            sendCorrespondence = True
        End If

        ' The setting is treated as inches and converted to PDF points at 72 per inch. For
        ' example, a setting of 1.5 gives a header band 108 points high.
        Dim headerHeight As Double = Convert.ToDouble(FENRIZALib.Conversion.CDecFromObj(Settings.CorrespondenceHeaderHeight)) * 72

        Dim CorrespondenceId As Integer = 0
        Dim documentCount As Integer = 0

        ' One Doc and one XImage are shared by every letter in the batch, so each call to
        ' MakeAttachmentFromHTML adds its pages after those of the previous letter.
        Dim imageDoc As New WebSupergoo.ABCpdf9.Doc
        Dim xImageHTML As New WebSupergoo.ABCpdf9.XImage
        WebSupergoo.ABCpdf9.XSettings.InstallRedistributionLicense(AbcLicense9)

        imageDoc.HtmlOptions.Paged = True
        imageDoc.HtmlOptions.Timeout = 1000000

        ' A trial or expired license only produces a warning in the log; rendering carries on.
        If (imageDoc.License.ToString.ToLower.Contains("expired")) _
            OrElse (imageDoc.License.ToString.ToLower.Contains("trial")) Then
            ExciseWebGlobal.LogMessage("ABCPDF is Using a Trial Version Please fix license Key Issue!", Nothing, TraceEventType.Warning, False)
        End If

        ' A single "cor" query value takes priority. Without it, the comma-separated "cor" list in
        ' session is used, for example "12,15,20".
        Dim correspondencePrimaryKey As String = StringUtils.GetString(Request.QueryString("cor"), "").Trim(" "c)
        Dim pkList() As String
        If (String.IsNullOrEmpty(correspondencePrimaryKey)) Then
            pkList = StringUtils.GetString(Session("cor"), "").Split(","c)
        Else
            ' ReDim pkList(1) makes two slots, and only the first is set.
            ReDim pkList(1)
            pkList(0) = correspondencePrimaryKey
        End If

        If String.IsNullOrEmpty(correspondencePrimaryKey) Then
            correspondencePrimaryKey = String.Empty
        End If

        Dim emailsSent As Integer = 0
        Dim emailsNotSent As Integer = 0
        ' Entries that convert to zero or less are skipped entirely: they are not counted, loaded
        ' or rendered.
        For Each pagesToPop As String In pkList
            Dim intPop As Integer = FENRIZALib.Conversion.CIntFromObj(pagesToPop)
            If intPop > 0 Then
                Dim expectedPageCount As Integer = -1
                ' CountExpectedPages returns the number of chained pages after the first one.
                ' Subtracting one more means MakeAttachmentFromHTML stops before the last page.
                ' For a three-page letter, 2 becomes 1, and only pages 1 and 2 are drawn.
                If suppressLastPage Then
                    expectedPageCount = CountExpectedPages(intPop)
                    expectedPageCount = expectedPageCount - 1
                End If

                documentCount = documentCount + 1
                If CorrespondenceId = 0 Then
                    CorrespondenceId = intPop
                End If

                Dim thisCor As New FENRIZA.Excise.Remoting.cCorrespondence(dl.DB, dl.Globals)
                thisCor.Load(intPop)

                If sAccount = String.Empty Then
                    sAccount = thisCor.AccountID.ToString()
                End If
                ' The first letter's subject names the file. As soon as one subject differs, the
                ' name becomes a count taken from pkList.Length. For "12,15" with two different
                ' subjects, this gives "Count of 2 Letters".
                If sSubject = String.Empty Then
                    sSubject = thisCor.Subject.ToString()
                    sSubjectOriginal = sSubject
                End If
                If sSubjectOriginal <> thisCor.Subject.ToString() Then
                    sSubject = String.Format("Count of {0} Letters", pkList.Length)
                End If

                ' Attachments are collected for every loaded correspondence before the send and
                ' print decisions. They end up in the PDF whether or not this letter's own HTML is
                ' printed.
                Dim bAddAllAttachmentsToEmail As Boolean = AddAllAttachmentsToEmail(attachmentList, thisCor, FormatOfOutPut, attachmentListAtEndOfDocument)

                firstPageShown = False

                Dim greeting As String = String.Empty
                Dim subj As String = String.Empty
                ' When sending, printing is off by default, and it is switched back on only if the
                ' send methods include "print". bPrintOriginal is set once before the loop, so
                ' without sending it stays True for every letter.
                If sendCorrespondence Then
                    bPrintOriginal = False
                    ' A greeting text is built only for letters that carry an attachment.
                    ' Otherwise an empty greeting is passed to the send call.
                    If thisCor.AttachmentName <> String.Empty Then

                        Dim account As cAccount = DataLayerHelper.GetAccount(thisCor.AccountID)
                        Dim oLetterTemplate As cLetterTemplate = DataLayerHelper.GettblLetterTemplateByTemplateKey(thisCor.TemplateKey)
                        greeting = oLetterTemplate.GetGreetingsFileText(account, thisCor)
                    End If

                    If thisCor.SendMethods.ToLower().Contains("email") Then
                        'do email
                        Try
                            Dim emssg As String = String.Empty
                            ' A False result or an exception counts the letter as not emailed. It
                            ' also stops EmailStatus from being set to SENT further down.
                            If Not thisCor.SendCorrespondanceInDb(thisCor.SendEmails, _
                                                    ExciseWebGlobal.SmtpServerAddress, _
                                                    ExciseWebGlobal.SmtpServerPort, _
                                                    ExciseWebGlobal.SmtpServerUser, _
                                                        ExciseWebGlobal.SmtpServerPassword, emssg, False, String.Empty, subj, greeting) Then bAddAllAttachmentsToEmail = False
                        Catch ex As Exception
                            ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() email - ", ex, TraceEventType.Error, False)
                            bAddAllAttachmentsToEmail = False
                        End Try

                    End If

                    If thisCor.SendMethods.ToLower().Contains("print") Then
                        bPrintOriginal = True
                    End If
                End If

                If bAddAllAttachmentsToEmail Then
                    emailsSent = emailsSent + 1
                Else
                    emailsNotSent = emailsNotSent + 1
                End If

                ' Printing here means drawing the HTML into imageDoc and optionally marking the
                ' record. Letters with an attachment name appear only through their attachment
                ' PDFs.
                If bPrintOriginal Then
                    Dim oIsOriginalLetterBeingPrinted As Boolean = True
                    If thisCor.AttachmentName <> String.Empty Then
                    End If

                    'add to be created from html
                    If thisCor.AttachmentName = String.Empty Then
                        MakeAttachmentFromHTML(dl, hasHeader, firstPageShown, headerHeight, imageDoc, xImageHTML, expectedPageCount, thisCor)
                    End If

                    ' Marking records the date, increments PrintCount and sets PRINTED. A
                    ' FINALIZED status is kept, and under Option Compare Text this check ignores
                    ' case.
                    If Not (Request.QueryString("markprinted") Is Nothing) Then
                        thisCor.LastPrintedDate = dl.CurrentDate
                        If thisCor.PrintStatus <> "FINALIZED" Then
                            thisCor.PrintStatus = "PRINTED"
                        End If

                        thisCor.PrintCount += 1
                        ' SENT is set only when this request sent the letter, its methods include
                        ' email, and the send did not fail.
                        If ((thisCor.SendMethods.ToLower.Contains("email")) And (sendCorrespondence) And bAddAllAttachmentsToEmail) Then
                            If thisCor.EmailStatus <> "FINALIZED" Then
                                thisCor.EmailStatus = "SENT"
                            End If


                        End If
                        thisCor.Save()
                    End If
                End If
            End If
        Next
        ' The final page order is: every drawn HTML letter, then each letter's first attachment,
        ' then forms and second and third attachments, in the order they were gathered.
        For Each addThisPage As Byte() In attachmentListAtEndOfDocument
            attachmentList.Add(addThisPage)
        Next
        attachmentListAtEndOfDocument.Clear()
        For Each pagesFromAttachments As Byte() In attachmentList
            Dim doc As WebSupergoo.ABCpdf9.Doc = Nothing
            doc = New WebSupergoo.ABCpdf9.Doc()
            doc.Read(pagesFromAttachments)

            ' A page wider than it is tall gets /Rotate 90 on the Pages root. In PDF, that value
            ' is inherited by pages that do not set their own rotation.
            If (doc.MediaBox.Height < doc.MediaBox.Width) Then
                'add Rotate
                Dim pageId As Integer = doc.GetInfoInt(doc.Root, "Pages")
                doc.SetInfo(pageId, "/Rotate", "90")
            End If

            imageDoc.Append(doc)
            doc.Dispose()
        Next

        ' Spaces become underscores across the whole name. An account of "1001" with the subject
        ' "Tax Notice" gives the pattern "1001_Tax_Notice_MMddyyyy_HH_mm.pdf".
        Dim outputReadText As String = DateTime.Now.ToString("MMddyyyy HH_mm")
        Dim outputFileName As String = String.Format("{0} {1} {2}.pdf", sAccount, sSubject, outputReadText).Replace(" ", "_")
        Dim file As String = outputFileName
        Dim byteArray() As Byte = imageDoc.GetData()
        ' All buffered output and headers are cleared first, so that only the PDF bytes and their
        ' own headers reach the client.
        Response.Clear()
        Response.ClearContent()
        Response.ClearHeaders()
        Response.AddHeader("Content-Type", "application/pdf")
        Response.AddHeader("Accept-ranges", "bytes")
        Response.AddHeader("Content-Length", byteArray.Length.ToString())
        Response.AddHeader("Content-Disposition", "attachment; filename=" & file)
        Response.OutputStream.Write(byteArray, 0, byteArray.Length)
        Response.Flush()
        ' Both objects are disposed before Response.End, because Response.End stops the request
        ' and nothing after it runs.
        xImageHTML.Dispose()

        imageDoc.Dispose()
        Response.End()
    End Sub
    ''' <summary>
    ''' Reads the primary attachment of a correspondence. If the attachment name contains ".doc" or
    ''' ".rtf", it is converted to PDF with Aspose.Words. The bytes are added to the end-of-document
    ''' list, and an empty attachment adds nothing. The ".doc" test is a substring match, so ".docx"
    ''' names are converted too.
    ''' </summary>
    Private Shared Sub MakeAttachmentFromPDFOrRTF(ByVal attachmentListAtEndOfDocument As List(Of Byte()), ByVal tCor As FENRIZA.Excise.Remoting.cCorrespondence)
        Dim attachMentBytes As Byte() = Nothing

        If If(tCor.AttachmentName, String.Empty).Trim <> String.Empty Then
            attachMentBytes = tCor.GetAttachmentBytes("AttachmentData")
            If attachMentBytes.Length > 0 Then
                If (tCor.AttachmentName.ToLower.Contains(".doc")) _
                                    Or (tCor.AttachmentName.ToLower.Contains(".rtf")) Then
                    Dim doc As New Aspose.Words.Document(New System.IO.MemoryStream(attachMentBytes))
                    Dim dataStream As New System.IO.MemoryStream
                    doc.Save(dataStream, Aspose.Words.SaveFormat.Pdf)
                    attachMentBytes = dataStream.ToArray
                End If
                attachmentListAtEndOfDocument.Add(attachMentBytes)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws one HTML correspondence into theDoc: an optional header image, then the HTML flowed
    ''' across chained pages with a footer line on each. bFirstPageShown is ByRef, so the caller
    ''' learns whether the header has been placed. overflowHtmlPages caps the number of extra pages,
    ''' and -1 means no cap.
    ''' </summary>
    Private Sub MakeAttachmentFromHTML(ByVal dl As ExciseDataLayer, ByRef bHasHeader As Boolean,
                                       ByRef bFirstPageShown As Boolean, ByVal dHeight As Double, ByRef theDoc As WebSupergoo.ABCpdf9.Doc, theImg As WebSupergoo.ABCpdf9.XImage,
                                       ByVal overflowHtmlPages As Integer,
                                       ByRef tCor As FENRIZA.Excise.Remoting.cCorrespondence)

        If tCor.LetterTemplate.HeaderImageUrl.Trim() <> "" Then
            bHasHeader = True
        Else
            bHasHeader = False
        End If
        ' Records that did not load, with an ID of zero or less, add no page at all. A loaded
        ' record with empty HTML still gets one page, with only its header.
        If tCor.ID > 0 Then
            theDoc.Page = theDoc.AddPage()
            ' This captures the drawing rectangle before any header narrows it. The footer code
            ' restores it, so later pages without a header use this rectangle.
            Dim pageRect As String = theDoc.Rect.String

            Dim headerFilePath As String = String.Empty

            ' HeaderImageUrl is used as a search pattern in the top level of cr/, and the first
            ' match wins. With no match the theme folder and then images/ are tried, and if
            ' neither has the file the header is dropped.
            Dim templateImages As String() = If(bHasHeader, IO.Directory.GetFiles(Server.MapPath("cr/"),
                 tCor.LetterTemplate.HeaderImageUrl), New String() {})
            If templateImages.Length > 0 Then
                headerFilePath = templateImages(0)
            ElseIf IO.File.Exists(Server.MapPath("cr/" & Page.Theme & "/" & tCor.LetterTemplate.HeaderImageUrl)) Then
                headerFilePath = Server.MapPath("cr/" & Page.Theme & "/" & tCor.LetterTemplate.HeaderImageUrl)
            ElseIf IO.File.Exists(Server.MapPath("images/" & tCor.LetterTemplate.HeaderImageUrl)) Then
                headerFilePath = Server.MapPath("images/" & tCor.LetterTemplate.HeaderImageUrl)
            Else
                bHasHeader = False
            End If

            Dim pageCount As Integer = 1
            If bHasHeader Then
                ' With ShowHeadersOnAllPages off, only the first page of each letter gets the
                ' header. The header fills a full-width band at the top. The content rectangle is
                ' then inset 36 points on each side and starts below the header. On a 612 by 792
                ' page with a 108-point header, the content area is (36, 36, 540, 648).
                If (bHasHeader And (dl.Settings.ShowHeadersOnAllPages Or Not bFirstPageShown)) Then
                    bFirstPageShown = True
                    theImg.SetFile(headerFilePath)
                    theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - dHeight, theDoc.MediaBox.Width, dHeight)
                    theDoc.AddImageObject(theImg, False)
                    theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - (72), theDoc.MediaBox.Height - (dHeight + 36))
                End If
            End If

            ExciseWebGlobal.LogMessage($"SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {tCor.CorrespondenceID}  --Show 1st load", Nothing, TraceEventType.Information, False)
            Dim theID1 As Integer = 0
            ' AddImageHtml returns a chain ID that is nonzero once content is placed. An ID of
            ' zero skips the paging loop, so the letter keeps only its first page.
            If tCor.CorrespondenceHTML.Trim() <> "" Then
                Try

                    theID1 = theDoc.AddImageHtml(tCor.CorrespondenceHTML.Trim())
                Catch ex As Exception
                    ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05a - ", ex, TraceEventType.Error, False)
                    ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05b " & tCor.CorrespondenceHTML, Nothing, TraceEventType.Error, False)

                    ' On a render failure, every upper- or lower-case html tag is stripped and the
                    ' body is wrapped in a single lowercase html element. Rendering is then tried
                    ' once more, and the rewritten HTML stays on tCor.
                    Dim updateHTML As String = tCor.CorrespondenceHTML.Replace("<HTML>", String.Empty).Replace("<html>", String.Empty)
                    updateHTML = updateHTML.Replace("</HTML>", String.Empty).Replace("</html>", String.Empty)
                    updateHTML = "<html>" & updateHTML & "</html>"
                    tCor.CorrespondenceHTML = updateHTML
                    ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05C " & tCor.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                    Try
                        ExciseWebGlobal.LogMessage($"SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {tCor.CorrespondenceID}  --show 2nd load", Nothing, TraceEventType.Information, False)
                        theID1 = theDoc.AddImageHtml(tCor.CorrespondenceHTML.Trim())
                    Catch ex2 As Exception
                        ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 06 - ", ex2, TraceEventType.Error, False)
                        ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 07 " & tCor.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                    End Try

                End Try
            End If
            Dim pageAdded As Integer = 0
            Dim footerLine As String = String.Empty
            ' Each pass writes the footer on the current page. If the chain still has content, the
            ' pass adds a page, redraws the header if required and flows the rest of the HTML into
            ' it.
            Do While theID1 <> 0

                pageAdded += 1
                ' pageAdded counts passes through the loop. With a cap of 1, the second pass exits
                ' before its footer is drawn, so the letter ends after two pages.
                If overflowHtmlPages > -1 Then
                    If pageAdded > overflowHtmlPages Then
                        Exit Do
                    End If
                End If
                ' A chain that is not chainable has no overflow left. This page is the letter's
                ' last, so it gets its footer and the loop ends.
                If Not (theDoc.Chainable(theID1)) Then
                    footerLine = dl.Settings.CorrespondenceFooterLine.Trim
                    If footerLine <> String.Empty Then
                        theDoc.Color.String = "255 255 255"
                        theDoc.Rect.String = "0 10 300 25"
                        theDoc.HPos = 0.25
                        theDoc.VPos = 0.75
                        theDoc.Color.String = "0 0 0"
                        theDoc.FontSize = 8
                        theDoc.Font = theDoc.AddFont("Verdana")

                        ' %%id%% and %%page%% are the only placeholders. For example, "Ref %%id%%
                        ' p.%%page%%" on page 2 of letter 57 becomes "Ref 57 p.2".
                        footerLine = footerLine.Replace("%%id%%", tCor.ID.ToString)
                        footerLine = footerLine.Replace("%%page%%", pageCount.ToString)
                        theDoc.AddText(footerLine)
                        theDoc.Rect.String = pageRect
                    End If
                    pageCount = 1
                    Exit Do

                Else
                    footerLine = dl.Settings.CorrespondenceFooterLine.Trim
                    If footerLine <> String.Empty Then
                        theDoc.Color.String = "255 255 255"
                        theDoc.Rect.String = "0 10 300 25"
                        theDoc.HPos = 0.25
                        theDoc.VPos = 0.75
                        theDoc.Color.String = "0 0 0"
                        theDoc.FontSize = 8
                        theDoc.Font = theDoc.AddFont("Verdana")

                        footerLine = footerLine.Replace("%%id%%", tCor.ID.ToString)
                        footerLine = footerLine.Replace("%%page%%", pageCount.ToString)
                        theDoc.AddText(footerLine)
                        theDoc.Rect.String = pageRect
                    End If
                    ' The header is redrawn from the XImage already loaded on the first page. No
                    ' file is read again.
                    theDoc.Page = theDoc.AddPage()
                    If bHasHeader Then
                        If (dl.Settings.ShowHeadersOnAllPages Or Not bFirstPageShown) Then
                            bFirstPageShown = True
                            theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - dHeight, theDoc.MediaBox.Width, dHeight)
                            theDoc.AddImageObject(theImg, False)
                            theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - (72), theDoc.MediaBox.Height - (dHeight + 36))
                        End If
                    End If
                    ' AddImageToChain continues the same HTML render on the new page and returns
                    ' the ID used for the next Chainable test.
                    theID1 = theDoc.AddImageToChain(theID1)
                    pageCount += 1
                End If
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Gathers a correspondence's attachments as PDF byte arrays. The first attachment goes into
    ''' attachmentList, which is appended before the other list. Matching forms, the second
    ''' attachment and the third attachment go into attachmentListAtEndOfDocument. Every path that
    ''' completes returns True.
    ''' </summary>
    Private Function AddAllAttachmentsToEmail(ByVal attachmentList As List(Of Byte()), ByVal tCor As FENRIZA.Excise.Remoting.cCorrespondence, ByVal FormatOfOutPut As String, ByVal attachmentListAtEndOfDocument As List(Of Byte())) As Boolean
        Dim attachmentFileNames As Specialized.StringCollection = Nothing
        ' Forms are added only for formats containing "pdf", such as "btnpdf". With "html" or an
        ' empty format they are skipped.
        If FormatOfOutPut.ToLower.Contains("pdf") Then
            Dim attachmentsFromSelectedForms As New Specialized.StringCollection
            ' Semicolons are accepted as separators by rewriting them as commas. The rewritten
            ' text is written back onto the correspondence object.
            tCor.AttachedForms = tCor.AttachedForms.Replace(";", ",")
            Dim formsToAdd() As String = tCor.AttachedForms.ToLower.Split(","c)
            Dim formsToAddCollection As Specialized.StringCollection = tCor.GetAllPossibleAttachmentNamesFromFolder(attachmentFileNames)

            For Each item As String In formsToAdd
                If StringExtensions.NullSafeTrim(item) = String.Empty Then
                    Continue For
                End If

                ' Matching is a case-insensitive substring test on the file name. The form "w2"
                ' therefore adds both "w2.pdf" and "w2a.pdf". A file matched by two form entries
                ' is added twice.
                For Each attachemntFile As String In attachmentFileNames
                    Dim addTHisFile As String = Path.GetFileName(attachemntFile).ToLower()
                    If addTHisFile.Contains(item.Trim.ToLower) Then
                        Dim byteArray() As Byte = IO.File.ReadAllBytes(attachemntFile)
                        attachmentListAtEndOfDocument.Add(byteArray)
                    End If
                Next
            Next
        End If
        ' The Aspose.Words license is loaded from "Aspose.Words.lic" before any .doc or .rtf
        ' conversion below.
        Dim wordLicense As New Aspose.Words.License
        wordLicense.SetLicense("Aspose.Words.lic")
        Dim oReturnValue As Boolean = True
        Dim attachMentBytes As Byte() = Nothing

        ' The primary attachment is converted to PDF when its name contains ".doc" or ".rtf", and
        ' other types are added as they are. It goes to the front list, so it comes right after
        ' the drawn letters.
        If If(tCor.AttachmentName, String.Empty).Trim <> String.Empty Then
            attachMentBytes = tCor.GetAttachmentBytes("AttachmentData")
            If attachMentBytes.Length > 0 Then
                If (tCor.AttachmentName.ToLower.Contains(".doc")) _
                Or (tCor.AttachmentName.ToLower.Contains(".rtf")) Then
                    Dim doc As New Aspose.Words.Document(New System.IO.MemoryStream(attachMentBytes))
                    Dim dataStream As New System.IO.MemoryStream
                    doc.Save(dataStream, Aspose.Words.SaveFormat.Pdf)
                    attachMentBytes = dataStream.ToArray

                End If
                attachmentList.Add(attachMentBytes)

            End If
        End If
        Dim attachMentBytes2 As Byte() = Nothing

        ' The second attachment follows the same conversion rule but goes to the end-of-document
        ' list.
        If If(tCor.AttachmentName2, String.Empty).Trim <> String.Empty Then
            attachMentBytes2 = tCor.GetAttachmentBytes("AttachmentData2")
            If attachMentBytes2.Length > 0 Then
                If (tCor.AttachmentName2.ToLower.Contains(".doc")) _
                     Or (tCor.AttachmentName2.ToLower.Contains(".rtf")) Then
                    Dim doc As New Aspose.Words.Document(New System.IO.MemoryStream(attachMentBytes2))
                    Dim dataStream As New System.IO.MemoryStream
                    doc.Save(dataStream, Aspose.Words.SaveFormat.Pdf)
                    attachMentBytes2 = dataStream.ToArray

                End If

                attachmentListAtEndOfDocument.Add(attachMentBytes2)
            End If
        End If
        Dim attachMentBytes3 As Byte() = Nothing

        ' The third attachment follows the same conversion rule and also goes to the
        ' end-of-document list.
        If If(tCor.AttachmentName3, String.Empty).Trim <> String.Empty Then
            attachMentBytes3 = tCor.GetAttachmentBytes("AttachmentData3")
            If attachMentBytes3.Length > 0 Then
                If attachMentBytes3.Length > 0 Then
                    If (tCor.AttachmentName3.ToLower.Contains(".doc")) _
                     Or (tCor.AttachmentName3.ToLower.Contains(".rtf")) Then
                        Dim doc As New Aspose.Words.Document(New System.IO.MemoryStream(attachMentBytes3))
                        Dim dataStream As New System.IO.MemoryStream
                        doc.Save(dataStream, Aspose.Words.SaveFormat.Pdf)
                        attachMentBytes3 = dataStream.ToArray

                    End If

                    attachmentListAtEndOfDocument.Add(attachMentBytes3)
                End If

            End If
        End If

        Return oReturnValue
    End Function

    ''' <summary>
    ''' Lays out one correspondence in a throwaway document, as MakeAttachmentFromHTML does, but
    ''' only to count pages. It returns the number of chained pages after the first one.
    ''' Integer.MaxValue means the count is unknown.
    ''' </summary>
    Public Function CountExpectedPages(ByVal CorrespondenceID As Integer) As Integer
        Dim totalCountOfPages As Integer = Integer.MaxValue
        Dim dl As ExciseDataLayer = DataLayer
        Dim hasHeader As Boolean = False
        Dim bPrintOriginal As Boolean = True
        Dim printAndMark As Boolean = False
        Dim firstPageShown As Boolean = False

        Dim headerHeight As Double = Convert.ToDouble(FENRIZALib.Conversion.CDecFromObj(Settings.CorrespondenceHeaderHeight)) * 72
        ' Headers shorter than 57.6 points (36 × 1.6), that is, a setting below 0.8 inches, return
        ' MaxValue. The caller's cap then becomes MaxValue - 1, which never stops a letter.
        If headerHeight < 36 * 1.6 Then
            Return totalCountOfPages
        End If
        Dim firstCorrespondenceId As Integer = 0
        Dim documentCount As Integer = 0

        Dim imageDoc As New WebSupergoo.ABCpdf9.Doc
        Dim xImageHTML As New WebSupergoo.ABCpdf9.XImage
        Dim demoStatus As String = AbcLicense9
        WebSupergoo.ABCpdf9.XSettings.InstallRedistributionLicense(AbcLicense9)

        imageDoc.HtmlOptions.Paged = True
        imageDoc.HtmlOptions.Timeout = 1000000
        Dim intPop As Integer = CorrespondenceID
        If intPop > 0 Then
            documentCount = documentCount + 1
            If firstCorrespondenceId = 0 Then
                firstCorrespondenceId = intPop
            End If

            Dim thisCor As New FENRIZA.Excise.Remoting.cCorrespondence(dl.DB, dl.Globals)
            thisCor.Load(intPop)

            firstPageShown = False
            bPrintOriginal = True

            If bPrintOriginal Then
                If thisCor.LetterTemplate.HeaderImageUrl.Trim() <> "" Then
                    hasHeader = True
                End If
                If thisCor.ID > 0 Then
                    imageDoc.Page = imageDoc.AddPage()
                    Dim pageRect As String = imageDoc.Rect.String

                    ' This lookup tries only the theme folder and then images/, without the cr/
                    ' pattern search used when rendering. A missing file is logged as a warning,
                    ' and the header is dropped from the count.
                    Dim themeHeaderFilePath As String = Server.MapPath("cr/" & Page.Theme & "/" & thisCor.LetterTemplate.HeaderImageUrl)
                    Dim headerFilePath As String = themeHeaderFilePath

                    Dim file As Boolean = IO.File.Exists(headerFilePath)
                    If (Not (file)) Then
                        headerFilePath = Server.MapPath("images/" & thisCor.LetterTemplate.HeaderImageUrl)


                        file = IO.File.Exists(headerFilePath)

                        If Not (file) Then
                            Dim ex As System.IO.FileNotFoundException = New System.IO.FileNotFoundException("Could not find header file for Template """ & thisCor.TemplateKey & """ called " & thisCor.LetterTemplate.HeaderImageUrl & " looked in " & themeHeaderFilePath, themeHeaderFilePath)
                            ExciseWebGlobal.LogException(ex, "", TraceEventType.Warning)
                            hasHeader = False
                        End If
                    End If

                    Dim pageCount As Integer = 1
                    If hasHeader Then
                        If (hasHeader And (dl.Settings.ShowHeadersOnAllPages Or Not firstPageShown)) Then
                            firstPageShown = True
                            xImageHTML.SetFile(headerFilePath)
                            imageDoc.Rect.SetRect(0, imageDoc.MediaBox.Height - headerHeight, imageDoc.MediaBox.Width, headerHeight)
                            imageDoc.AddImageObject(xImageHTML, False)
                            imageDoc.Rect.SetRect(36, 36, imageDoc.MediaBox.Width - (72), imageDoc.MediaBox.Height - (headerHeight + 36))
                        End If
                    End If

                    ExciseWebGlobal.LogMessage($"SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {thisCor.CorrespondenceID}  --page count 1 -- 1nd load", Nothing, TraceEventType.Information, False)
                    Dim theID1 As Integer = 0
                    If thisCor.CorrespondenceHTML.Trim() <> "" Then
                        Try
                            theID1 = imageDoc.AddImageHtml(thisCor.CorrespondenceHTML.Trim())

                        Catch ex As Exception
                            ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05 - ", ex, TraceEventType.Error, False)

                            Dim updateHTML As String = thisCor.CorrespondenceHTML.Replace("<HTML>", String.Empty).Replace("<html>", String.Empty)
                            updateHTML = updateHTML.Replace("</HTML>", String.Empty).Replace("</html>", String.Empty)
                            updateHTML = "<html>" & updateHTML & "</html>"
                            thisCor.CorrespondenceHTML = updateHTML

                            Try

                                ExciseWebGlobal.LogMessage($"SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {thisCor.CorrespondenceID}  --page count 2 -- 1nd load", Nothing, TraceEventType.Information, False)
                                theID1 = imageDoc.AddImageHtml(thisCor.CorrespondenceHTML.Trim())
                            Catch ex2 As Exception
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 06 - ", ex2, TraceEventType.Error, False)
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 07 " & thisCor.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                            End Try
                        End Try
                    End If
                    ' The count is reset here, so a loaded record with no HTML, or whose HTML
                    ' failed twice, returns 0 instead of MaxValue.
                    totalCountOfPages = 0

                    Dim footerLine As String = String.Empty
                    ' This mirrors the rendering loop, including the header, the content inset and
                    ' the footers. That way page breaks fall in the same places as in the real
                    ' render.
                    Do While theID1 <> 0

                        If Not (imageDoc.Chainable(theID1)) Then
                            footerLine = dl.Settings.CorrespondenceFooterLine.Trim
                            If footerLine <> String.Empty Then
                                imageDoc.Color.String = "255 255 255"
                                imageDoc.Rect.String = "0 10 300 25"
                                imageDoc.HPos = 0.25
                                imageDoc.VPos = 0.75
                                imageDoc.Color.String = "0 0 0"
                                imageDoc.FontSize = 8
                                imageDoc.Font = imageDoc.AddFont("Verdana")

                                footerLine = footerLine.Replace("%%id%%", thisCor.ID.ToString)
                                footerLine = footerLine.Replace("%%page%%", pageCount.ToString)
                                imageDoc.AddText(footerLine)
                                imageDoc.Rect.String = pageRect
                            End If
                            pageCount = 1
                            Exit Do
                        Else
                            footerLine = dl.Settings.CorrespondenceFooterLine.Trim
                            If footerLine <> String.Empty Then
                                imageDoc.Color.String = "255 255 255"
                                imageDoc.Rect.String = "0 10 300 25"
                                imageDoc.HPos = 0.25
                                imageDoc.VPos = 0.75
                                imageDoc.Color.String = "0 0 0"
                                imageDoc.FontSize = 8
                                imageDoc.Font = imageDoc.AddFont("Verdana")

                                footerLine = footerLine.Replace("%%id%%", thisCor.ID.ToString)
                                footerLine = footerLine.Replace("%%page%%", pageCount.ToString)
                                imageDoc.AddText(footerLine)
                                imageDoc.Rect.String = pageRect
                            End If
                            imageDoc.Page = imageDoc.AddPage()
                            If hasHeader Then
                                If (dl.Settings.ShowHeadersOnAllPages Or Not firstPageShown) Then
                                    firstPageShown = True
                                    imageDoc.Rect.SetRect(0, imageDoc.MediaBox.Height - headerHeight, imageDoc.MediaBox.Width, headerHeight)
                                    imageDoc.AddImageObject(xImageHTML, False)
                                    imageDoc.Rect.SetRect(36, 36, imageDoc.MediaBox.Width - (72), imageDoc.MediaBox.Height - (headerHeight + 36))
                                End If
                            End If

                            theID1 = imageDoc.AddImageToChain(theID1)
                            ' The count goes up once per page added to the chain, so a three-page
                            ' letter ends with 2.
                            totalCountOfPages += 1
                            pageCount += 1
                        End If
                    Loop
                End If
            End If
        End If
        xImageHTML.Dispose()
        imageDoc.Dispose()
        ' Both ABCpdf objects are disposed before returning, so no state carries over into the
        ' real rendering document.
        Return totalCountOfPages

    End Function
    ''' <summary>
    ''' Builds an HTML document for one correspondence ID and serves it with a Word content type. It
    ''' also records the print on that record.
    ''' </summary>
    Public Sub ShowCorrespondenceWordFromHTML(ByVal correspondenceId As Integer)

        Dim dl As ExciseDataLayer = DataLayer

        Dim sb As New Text.StringBuilder
        Dim firstCorrId As Integer = 0
        Dim queryStringValue() As String = New String() {correspondenceId.ToString}

        Dim thisCor As New FENRIZA.Excise.Remoting.cCorrespondence(dl.DB, dl.Globals)

        For Each corItem As String In queryStringValue
            Dim intPop As Integer = FENRIZALib.Conversion.CIntFromObj(corItem)
            If intPop > 0 Then
                thisCor.Load(intPop)
                If thisCor.ID > 0 Then
                    If firstCorrId = 0 Then
                        firstCorrId = thisCor.ID
                    End If

                    ' The first letter opens the document. Later ones would be separated by a
                    ' forced page break, which Word honours, but this method only ever loads one
                    ' ID.
                    If sb.Length > 0 Then
                        sb.Append(vbCrLf)
                        sb.Append("<br clear=all style='page-break-before:always'>")
                        sb.Append(vbCrLf)
                    Else
                        sb.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD HTML 4.01//EN""   ""http://www.w3.org/TR/html4/strict.dtd"">")
                        sb.Append(vbCrLf)

                        sb.Append("<html lang=""en-US"">")
                        sb.Append("<body>")
                        sb.Append(vbCrLf)

                    End If
                    sb.Append(thisCor.CorrespondenceHTML)

                    ' LastPrintedDate and PrintCount are updated and saved on every call.
                    ' PrintStatus becomes PRINTED only when "markprinted" is present, and
                    ' FINALIZED is not protected here.
                    thisCor.LastPrintedDate = dl.CurrentDate
                    If Not (Request.QueryString("markprinted") Is Nothing) Then
                        thisCor.PrintStatus = "PRINTED"
                    End If

                    thisCor.PrintCount += 1
                    thisCor.Save()
                End If
            End If
        Next
        ' The closing tags are always appended. If the ID does not load, the response contains
        ' only these closing tags, and the file name uses 0 as the ID.
        sb.Append(vbCrLf)
        sb.Append("</body>")
        sb.Append(vbCrLf)
        sb.Append("</html>")

        Response.ContentType = "application/vnd.ms-word"
        Response.AddHeader("Content-Type", "application/vnd.ms-word")
        Dim outputReadText As String = DateTime.Now.ToString("MMddyyyy HH_mm")
        ' The file name has the form "correspondence_57_MMddyyyy_HH_mm.doc" for ID 57.
        Dim outputFileName As String = String.Format("_{0}_{1}", firstCorrId, outputReadText)

        Response.AddHeader("Content-Disposition", "inline; filename=correspondence" & outputFileName & ".doc")
        Response.Write(sb.ToString)

    End Sub
    ''' <summary>
    ''' Sends raw RTF bytes as a download and ends the request. Nothing is sent while the session's
    ''' "SurpressAutoDownload" time is still in the future.
    ''' </summary>
    Private Sub DownLoadRtfAttachment(ByVal fileNameIn As String, ByVal fileBytes As Byte())
        If Not IsNothing(Session("SurpressAutoDownload")) Then


            ' The session value must convert to a DateTime. It acts as an expiry time, after which
            ' downloads resume.
            Dim noPrintPrompt As DateTime = Convert.ToDateTime(Session("SurpressAutoDownload"))
            If noPrintPrompt > Date.Now Then
                Exit Sub
            End If
        End If
        Console.WriteLine("starting **************************** ")
        Dim saveToPath As String = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\Downloads\"
        ' Only the file-name part of fileNameIn is used in the Content-Disposition header, so any
        ' directory part is stripped.
        Dim saveFileName As String = Path.GetFileName(fileNameIn)
        Response.Clear()
        Response.ContentType = "application/rtf"
        Response.AddHeader("Content-Disposition", "attachment; filename=""" & saveFileName & """")
        Response.BinaryWrite(fileBytes)
        Response.End()
    End Sub
    ''' <summary>
    ''' Joins the HTML of every correspondence listed in the session "cor" value into one document,
    ''' separated by Word page breaks. Each loaded record is marked as printed in the same way as in
    ''' ShowCorrespondenceWordFromHTML.
    ''' </summary>
    Public Sub ShowCorrespondenceWord(Optional ByVal pbDisplayAsHTML As Boolean = False)

        Dim dl As ExciseDataLayer = DataLayer

        Dim sb As New Text.StringBuilder
        ' Unlike the PDF path, this method reads only the session list and ignores any "cor" query
        ' value.
        Dim queryStringValue() As String = StringUtils.GetString(Session("cor"), "").Split(","c)

        Dim thisCor As New FENRIZA.Excise.Remoting.cCorrespondence(dl.DB, dl.Globals)

        For Each corItem As String In queryStringValue
            Dim intPop As Integer = FENRIZALib.Conversion.CIntFromObj(corItem)
            If intPop > 0 Then
                thisCor.Load(intPop)
                If thisCor.ID > 0 Then
                    If sb.Length > 0 Then
                        sb.Append(vbCrLf)
                        sb.Append("<br clear=all style='page-break-before:always'>")
                        sb.Append(vbCrLf)
                    Else
                        sb.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD HTML 4.01//EN""   ""http://www.w3.org/TR/html4/strict.dtd"">")
                        sb.Append(vbCrLf)

                        sb.Append("<html lang=""en-US"">")
                        sb.Append("<body>")
                        sb.Append(vbCrLf)

                    End If
                    sb.Append(thisCor.CorrespondenceHTML)

                    thisCor.LastPrintedDate = dl.CurrentDate
                    If Not (Request.QueryString("markprinted") Is Nothing) Then
                        thisCor.PrintStatus = "PRINTED"
                    End If

                    thisCor.PrintCount += 1
                    thisCor.Save()
                End If
            End If
        Next
        sb.Append(vbCrLf)
        sb.Append("</body>")
        sb.Append(vbCrLf)
        sb.Append("</html>")


        ' With pbDisplayAsHTML True, no Word headers are added, so the joined HTML is written as a
        ' normal page.
        If Not (pbDisplayAsHTML) Then
            Response.ContentType = "application/vnd.ms-word"
            Response.AddHeader("Content-Type", "application/vnd.ms-word")
            ' Random.Next(1, 9999) excludes 9999, so names run from correspondence0001.doc to
            ' correspondence9998.doc. For example, 42 becomes correspondence0042.doc.
            Dim outputRandom As New Random
            Dim outputId As Integer = outputRandom.Next(1, 9999)
            Response.AddHeader("Content-Disposition", "inline; filename=correspondence" & outputId.ToString("0000") & ".doc")
        End If
        Response.Write(sb.ToString)
    End Sub

End Class
