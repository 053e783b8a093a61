' Represents one row of tblCorrespondence, a letter with its HTML, address lines, send methods,
' statuses and up to three stored attachments, and sends it by email. Field properties record
' changes through ValueChanged and are persisted by the base class Save. Notes and LetterTemplate
' load lazily and Refresh clears them. Sending goes from SendCorrespondanceFromString or
' SendCorrespondanceInDb into SendCorrespondanceInDbAttachmentMethod, which picks the recipient
' and gathers attachments: the letter file, the three database columns converted to PDF through
' Aspose.Words when needed, and named files from the settings group's _Attachments folder via
' AddAttachments. It then sends, updates counters and statuses, and saves, while process-wide
' shared fields hold a running send count and the last subject/recipient key used to hold back
' repeats. Attachment bytes and HTML are read and written by direct SQL against the record's ID,
' so the row must exist first.
Imports FENRIZA.SharedRemoting.Attributes
Imports WebSupergoo
Imports System.IO
Imports System.Web.Hosting
Imports Aspose.Words
Imports System.Net.Mail
Imports System.Data.Common

''' <summary>
''' Table metadata read by the base class: rows live in tblCorrespondence, ExcludeAudit and
''' ExcludeModify are both False, and cCorrespondences is named as the collection type that
''' ParentCorrespondences casts its parent to.
''' </summary>
<Serializable, FENRIZATableInfo("tblCorrespondence", "Holds all records of creating and sending correspondence letters, etc", ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCorrespondence", CollectionClassName:="cCorrespondences", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cCorrespondence

    Inherits FENRIZA.SharedRemoting.FENRIZABaseClassItem

    ''' <summary>
    ''' Lazily loaded ADMIN notes for this record; stays Nothing until Notes is first read and again
    ''' after Refresh, and Save only touches notes when this has been loaded.
    ''' </summary>
    Private _Notes As cNotes
    ''' <summary>
    ''' Template cached on first use of LetterTemplate and looked up by TemplateKey; Refresh resets
    ''' it so a changed TemplateKey is looked up again.
    ''' </summary>
    Private _LetterTemplate As cLetterTemplate = Nothing

    ''' <summary>
    ''' Shared settings and services object supplying report paths, email settings and logging, and
    ''' handed on to notes, templates and copies; the constructor sets it, and every member that
    ''' reads settings depends on it.
    ''' </summary>
    Public GlobalClass As cGlobal

    ''' <summary>
    ''' These three Shared fields are process-wide rather than per record: every instance increments
    ''' _sentCount and reads and writes the last subject/recipient key and its hold-until time used
    ''' by the duplicate check when sending. The key always contains '_', so the empty starting
    ''' value can never match the first send.
    ''' </summary>
    Public Shared _sentCount As Integer = 0
    Public Shared _LastSentTo As String = String.Empty
    Public Shared _LastSentDateTime As Date = Now

    ''' <summary>
    ''' Saves the record first and then its notes, so the ID stamped on each note is the one the
    ''' record holds after its own save; blank notes are flagged for deletion before the notes save
    ''' so they are not written. The result is the base save's return value, and the notes save
    ''' result does not affect it.
    ''' </summary>
    Public Overrides Function Save() As Integer
        Dim lResult As Integer = MyBase.Save()
        If Not _Notes Is Nothing Then
            _Notes.MarkBlankNotesAsDeleted()
            For Each lItem As cNote In _Notes
                lItem.NoteLinkID = ID
            Next
            _Notes.Save()
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' Reloads fields through the base class and drops both cached children, so the next read of
    ''' Notes or LetterTemplate queries again with the current ID and TemplateKey.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        _Notes = Nothing
        _LetterTemplate = Nothing
    End Sub

    ''' <summary>
    ''' Created on first read with the record's table name, ID field name and current ID, filtered
    ''' to note type ADMIN; if read while the ID is still 0, that empty result stays cached until
    ''' Refresh.
    ''' </summary>
    Public ReadOnly Property Notes() As cNotes
        Get
            If _Notes Is Nothing Then
                _Notes = New cNotes(_DB, GlobalClass)
                _Notes.LoadByTableID(GetTableName, IDFieldName, ID, "ADMIN")
            End If
            Return _Notes
        End Get
    End Property

    ''' <summary>
    ''' Exposes only the first ADMIN note: getting returns its text or an empty string when none
    ''' exist, and setting creates a note if needed and rewrites all its link fields each time, so a
    ''' note made before the record had an ID is relinked here and again in Save.
    ''' </summary>
    Public Property AdminNote() As String
        Get
            If Notes.Count() = 0 Then
                Return ""
            Else
                Return Notes.Items(0).NoteText
            End If
        End Get
        Set(ByVal value As String)
            If Notes.Count() = 0 Then
                ' make one
                Notes.CreateNew()
            End If
            Dim lItem As cNote = Notes.Items(0)          ' only one should exist, i.e only one can be saved
            lItem.NoteLinkID = ID
            lItem.NoteType = "ADMIN"
            lItem.NoteLinkTable = GetTableName()
            lItem.NoteLinkField = IDFieldName
            lItem.NoteAdminOnly = True
            lItem.NoteText = value
        End Set
    End Property

    ''' <summary>
    ''' Looks the template up once by TemplateKey; when no row matches, a warning is logged but the
    ''' object with ID 0 is still cached and returned, so callers must check its ID rather than test
    ''' for Nothing.
    ''' </summary>
    Public ReadOnly Property LetterTemplate() As cLetterTemplate
        Get
            If _LetterTemplate Is Nothing Then
                _LetterTemplate = New cLetterTemplate(_DB, GlobalClass)
                _LetterTemplate.LoadByTemplateKey(TemplateKey)
                If Not (_LetterTemplate.ID > 0) Then
                    GlobalClass.LogMessage("Potential Problem, Correspondence record# " & CType(ID, String) & " references a template type """ & TemplateKey & """ which is not in tblLetterTemplate.", Nothing, TraceEventType.Warning)
                End If
            End If
            Return _LetterTemplate
        End Get
    End Property

    ''' <summary>
    ''' Copies body HTML and subject from the template and resets both statuses to PENDING.
    ''' AutoSendDelay drives the schedule: -1 leaves auto-send off, 0 turns it on without touching
    ''' AutoSendDate, and 3 turns it on with AutoSendDate at midnight of today plus three days. The
    ''' return value is always True; a bad template is reported only by the exception.
    ''' </summary>
    Public Function InitFromTemplate(ByVal ptTemplate As cLetterTemplate, mockTestReportRedirectEmail As Boolean) As Boolean
        ' Sets propertis based on template
        Dim lRetBool As Boolean = True

        If ptTemplate Is Nothing OrElse Not (ptTemplate.ID > 0) Then
            Throw New System.ArgumentNullException("ptTemplate", "Invalid Letter Template Object passed to InitFromTemplate")
        End If

        Me.CorrespondenceHTML = ptTemplate.TemplateHTML
        Me.EmailStatus = "PENDING"
        Me.PrintStatus = "PENDING"
        Me.AutoSendActive = (ptTemplate.AutoSendDelay >= 0)
        Me.Subject = ptTemplate.Subject

        ' The appended text makes the subject match the 'testreport' check in
        ' SendCorrespondanceInDbAttachmentMethod, which then sends to the configured test address:
        ' subject 'Audit' becomes 'Audit - Test Report', which lower-cased with spaces removed is
        ' 'audit-testreport'.
        If mockTestReportRedirectEmail = True Then
            Me.Subject = Me.Subject & " - Test Report"
        End If

        If ptTemplate.AutoSendDelay > 0 Then
            Me.AutoSendDate = FENRIZALib.FENRIZATime.Now.Date.AddDays(ptTemplate.AutoSendDelay)
        End If
        Return lRetBool
    End Function

    ''' <summary>
    ''' Default indexed property mapping 1 to 5 onto the AddressLabelLine1 to AddressLabelLine5
    ''' fields by name, so item(3) reads and writes AddressLabelLine3 through FieldByName; 0 or 6
    ''' throw IndexOutOfRangeException. HasMailingAddress loops over it.
    ''' </summary>
    Default Public Property AddressLineByNumber(ByVal pnNumber As Integer) As String
        Get
            If pnNumber < 1 OrElse pnNumber > 5 Then Throw New System.IndexOutOfRangeException("Tried to get address line " & CType(pnNumber, String) & " for Correspondence# " & CType(ID, String) & " limit is 1-5", Nothing)
            Return FieldByName("AddressLabelLine" & pnNumber.ToString).ToString()
        End Get
        Set(ByVal value As String)   ' Set Data Value
            If pnNumber < 1 OrElse pnNumber > 5 Then Throw New System.IndexOutOfRangeException("Tried to set address line " & CType(pnNumber, String) & " for Correspondence# " & CType(ID, String) & " limit is 1-5", Nothing)
            FieldByName("AddressLabelLine" & pnNumber.ToString) = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads SendMethods case-insensitively, so 'email' or 'Email' counts. Adding
    ''' appends EMAIL after a comma when other methods exist, so 'PRINT' becomes 'PRINT,EMAIL' and
    ''' '' becomes 'EMAIL'. Removing strips ',EMAIL' and then 'EMAIL', so 'PRINT,EMAIL' returns to
    ''' 'PRINT'. Setting the value it already has changes nothing.
    ''' </summary>
    Public Property SendByEmail() As Boolean
        Get
            Return Me.SendMethods.ToLower.Contains("email")
        End Get
        Set(ByVal value As Boolean)
            If Me.SendByEmail = False And value = True Then
                ' Need to add call for Setmethods( but with comma if needed.)
                If Me.SendMethods.Trim <> "" Then
                    Me.SendMethods += ","
                Else
                    Me.SendMethods = ""
                End If
                Me.SendMethods += "EMAIL"
            ElseIf Me.SendByEmail = True And value = False Then
                ' Remove method from Send Methods String
                Me.SendMethods = Me.SendMethods.Replace(",EMAIL", "").Trim()
                Me.SendMethods = Me.SendMethods.Replace("EMAIL", "").Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same add and remove rules as SendByEmail, using PRINT: 'EMAIL' becomes 'EMAIL,PRINT' when
    ''' turned on and goes back to 'EMAIL' when turned off, and the getter matches 'print' in any
    ''' case.
    ''' </summary>
    Public Property SendByPrinter() As Boolean
        Get
            Return Me.SendMethods.ToLower.Contains("print")
        End Get
        Set(ByVal value As Boolean)
            If Me.SendByPrinter = False And value = True Then
                ' Need to add call for Setmethods( but with comma if needed.)
                If Me.SendMethods.Trim <> "" Then
                    Me.SendMethods += ","
                Else
                    Me.SendMethods = ""
                End If
                Me.SendMethods += "PRINT"
            ElseIf Me.SendByPrinter = True And value = False Then
                ' Remove method from Send Methods String
                Me.SendMethods = Me.SendMethods.Replace(",PRINT", "").Trim()
                Me.SendMethods = Me.SendMethods.Replace("PRINT", "").Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds the folder path from the report root, the settings group and folderName, creating the
    ''' folder when absent so callers can list or write files without checking. For example,
    ''' BaseReportPath 'C:/app/cr/', SettingsGroup 'G1' and '_Attachments' give
    ''' 'C:\app\cr\G1_HTML4\_Attachments'. An empty BaseReportPath is replaced on the shared
    ''' GlobalClass by BaseAppPath plus 'cr/', and that value then holds for later callers too.
    ''' </summary>
    Public Function GetAttachmentPath(ByVal folderName As String) As String
        If GlobalClass.BaseReportPath = "" Then
            GlobalClass.BaseReportPath = GlobalClass.BaseAppPath & "cr/"
        End If
        Dim appPath As String = GlobalClass.BaseReportPath.Replace("/", "\")
        Dim directoryPath As String = String.Format("{0}{1}_HTML4\{2}", appPath, GlobalClass.SettingsGroup, folderName)
        If Not System.IO.Directory.Exists(directoryPath) Then
            System.IO.Directory.CreateDirectory(directoryPath)
        End If
        Return directoryPath
    End Function

    ''' <summary>
    ''' Returns the trimmed names of files directly inside the _Attachments folder, without
    ''' searching subfolders. It skips any name containing '_nosend_' in exactly that case, and
    ''' fills the ByRef collection with the matching full paths, lower-cased and in the same order.
    ''' AddAttachments passes Nothing and uses only the returned names.
    ''' </summary>
    Public Function GetAllPossibleAttachmentNamesFromFolder(ByRef lstFilePathFullName As System.Collections.Specialized.StringCollection) As System.Collections.Specialized.StringCollection
        Dim lReturn As New System.Collections.Specialized.StringCollection
        lstFilePathFullName = New System.Collections.Specialized.StringCollection
        If GlobalClass.BaseReportPath = "" Then
            GlobalClass.BaseReportPath = GlobalClass.BaseAppPath & "cr/"
        End If
        Dim fileDir As String = GetAttachmentPath("_Attachments").Replace("/", "\\")
        Dim dirInfo As New IO.DirectoryInfo(fileDir)
        For Each fileInfo As FileInfo In dirInfo.GetFiles()
            Dim escapeFileName = fileInfo.Name.Trim()
            ' A blank name or one such as 'Form_nosend_A.pdf' is left out, while 'FormA.pdf' is
            ' kept.
            If (Not String.IsNullOrWhiteSpace(escapeFileName)) And (Not escapeFileName.Contains("_nosend_")) Then
                lReturn.Add(escapeFileName)
                lstFilePathFullName.Add(fileInfo.FullName.ToLower())
            End If
        Next
        Return lReturn
    End Function


    ''' <summary>
    ''' Fills myEmail.EmailAttachment with the folder files named in staticFiles, followed by
    ''' tAttchFromDbList. Any exception inside the Try leaves the email with no attachments at
    ''' all rather than a partial list, and is thrown on, so the letter is not sent.
    ''' </summary>
    Public Sub AddAttachments(myEmail As FENRIZA.[Shared].Utilities.SendEmail, ByVal templateKey As String, tAttchFromDbList As List(Of System.Net.Mail.Attachment), staticFiles As String)
        Dim lstAllPosibleAttachments As New System.Collections.Specialized.StringCollection
        ' Semicolons and commas both separate the configured names, and matching ignores case and
        ' surrounding spaces: 'FormA.pdf; FORMB.PDF' becomes the entries 'forma.pdf' and '
        ' formb.pdf', which after Trim match folder files 'FormA.pdf' and 'formb.pdf'. Listed
        ' names not found in the folder are ignored. staticFiles is used before the Try, so it
        ' must not be Nothing.
        staticFiles = staticFiles.Replace(";", ",")
        Dim staticFilesList = staticFiles.ToLower.Split(","c)

        Try
            ' The resulting order follows the folder listing, not the order of names in
            ' staticFiles.
            For Each iInfoItemLoop As String In GetAllPossibleAttachmentNamesFromFolder(Nothing)       'iInfoItemLoop = iInfoItemLoop with path
                Dim foundFlag As Boolean = False
                For Each staticItem In staticFilesList
                    If iInfoItemLoop.ToLower() = staticItem.Trim Then
                        foundFlag = True
                        Exit For
                    End If
                Next
                If foundFlag = True Then
                    lstAllPosibleAttachments.Add(iInfoItemLoop)
                End If
            Next
            ' The array is rebuilt from scratch, so attachments set earlier on myEmail are
            ' dropped. For example, 2 folder matches and 3 database attachments give 2+3-1=4, so
            ' ReDim makes indexes 0 to 4; with none at all the count is -1 and EmailAttachment
            ' stays Nothing.
            myEmail.EmailAttachment = Nothing
            Dim countAttachmentsZeroBased As Integer = lstAllPosibleAttachments.Count + tAttchFromDbList.Count - 1
            If countAttachmentsZeroBased > -1 Then
                ReDim myEmail.EmailAttachment(countAttachmentsZeroBased)
            End If
            Dim NextNewIndex As Integer = 0
            If lstAllPosibleAttachments.Count > 0 Then
                Dim pathName = GetAttachmentPath("_Attachments")
                For Each fileItem As String In lstAllPosibleAttachments
                    Dim FullAttachmentFilePath As String = System.IO.Path.Combine(pathName, fileItem)
                    ' The file is read whole into memory, so its handle is released at End Using
                    ' while the Attachment keeps its own MemoryStream; the MIME type comes from
                    ' the file extension through GetContentType.
                    Using lfStream As System.IO.BinaryReader = New System.IO.BinaryReader(File.OpenRead(FullAttachmentFilePath))
                        Dim data = lfStream.ReadBytes(Convert.ToInt32(lfStream.BaseStream.Length))
                        Dim MStream As System.IO.Stream = New MemoryStream(data)
                        Dim fileFromDb As New System.Net.Mail.Attachment(MStream, fileItem, GetContentType(fileItem))
                        myEmail.EmailAttachment(NextNewIndex) = fileFromDb
                    End Using
                    NextNewIndex += 1
                Next
            End If
            For Each fileItemFromDB As System.Net.Mail.Attachment In tAttchFromDbList
                myEmail.EmailAttachment(NextNewIndex) = fileItemFromDB
                NextNewIndex += 1
            Next
        Catch ex As Exception
            myEmail.EmailAttachment = Nothing
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps a file extension, compared case-insensitively, to a MIME type, falling back to
    ''' Application/msword for .doc, unknown extensions and names with no usable dot. A dot at index
    ''' 0 is ignored, so '.pdf' alone maps to Application/msword while 'a.PDF' maps to
    ''' Application/pdf; for 'a.b.txt' only the last part, 'txt', counts.
    ''' </summary>
    Protected Function GetContentType(infile As String) As String

        Dim lcContentType As String = "Application/msword"

        ' Sets the Mime types, must be on a machine IIS is ran from.
        ' Following types have been added to the server by default :
        ' .txt,    .htm,       .html,    .xls,          .xlsx,                                                  .doc,            .docx,                                                           .jpg,    .gif,   .pdf
        'text/plain,  text/HTML,	text/HTML, Application/x-msexcel, Application/vnd.openxmlformats-officedocument.spreadsheetml.sheet, Application/msword, Application/vnd.openxmlformats-officedocument.wordprocessingml.document, image/jpeg, image/GIF, Application/pdf
        If infile = Nothing Then infile = String.Empty
        Dim lnPos As Integer = infile.LastIndexOf(".")
        If lnPos > 0 Then
            Select Case infile.Substring(lnPos + 1).ToLower
                Case "htm", "html" : lcContentType = "text/HTML"
                Case "txt" : lcContentType = "text/plain"
                Case "xls", "xlsx" : lcContentType = "Application/x-msexcel"
                Case "jpg", "jpeg" : lcContentType = "image/jpeg"
                Case "gif" : lcContentType = "image/GIF"
                Case "pdf" : lcContentType = "Application/pdf"
                Case "docx" : lcContentType = "Application/vnd.openxmlformats-officedocument.wordprocessingml.document"
            End Select
        End If
        Return lcContentType

    End Function

    ''' <summary>
    ''' The temp file name comes only from a new GUID plus '.pdf', so conversions sharing the system
    ''' temp folder do not overwrite each other, and the extension tells Aspose.Words Save to write
    ''' PDF.
    ''' </summary>
    Protected Function NewDiskFilePdfName(baseName As String) As String
        Dim path As String = Guid.NewGuid().ToString()
        Return path & ".pdf"
    End Function

    ''' <summary>
    ''' Loads the document bytes from the given column of letter into Aspose.Words and saves them as
    ''' a PDF in the system temp folder, returning that path; the file stays on disk for the caller.
    ''' On any failure hasErrors is True. Because the path is assigned before saving, a failure
    ''' during Save still returns a path, so check hasErrors rather than the string.
    ''' </summary>
    Public Function GetAttachmentFromDbToDiskFile(ByVal columnName As String, letter As cCorrespondence, ByRef hasErrors As Boolean) As String
        Dim lcResult As String = String.Empty
        hasErrors = False
        Try
            Dim lcTempPath As String = System.IO.Path.GetTempPath

            ' Applies the Aspose.Words license from a file of that name before the document is
            ' opened.
            Dim lASLicenseASPNET As License = New License()
            lASLicenseASPNET.SetLicense("Aspose.Words.lic")
            Dim MSWord As Document = New Document(letter.GetAttachmentMemoryStream(columnName))
            lcResult = lcTempPath & NewDiskFilePdfName(letter.TemplateKey)
            MSWord.Save(lcResult)
            MSWord = Nothing
        Catch ex As Exception
            hasErrors = True
        End Try
        Return lcResult
    End Function

    ''' <summary>
    ''' Converts the column to PDF the same way and returns a new attachment named after
    ''' tAttchFromDb, with its last extension changed to .pdf: 'Letter.docx' becomes 'Letter.pdf',
    ''' while 'Letter' without a dot keeps its name. The temp PDF is left on disk. On failure,
    ''' hasErrors is True and the original attachment is returned.
    ''' </summary>
    Public Function GetAttachmetnNameF(ByVal columnName As String, letter As cCorrespondence, tAttchFromDb As System.Net.Mail.Attachment, ByRef hasErrors As Boolean) As System.Net.Mail.Attachment
        Dim lAttachment As System.Net.Mail.Attachment = tAttchFromDb
        hasErrors = False
        Try
            Dim lcTempPath As String = System.IO.Path.GetTempPath
            Dim MSWord As Document = New Document(letter.GetAttachmentMemoryStream(columnName))
            Dim lcTempFileName As String = lcTempPath & NewDiskFilePdfName(letter.TemplateKey)
            MSWord.Save(lcTempFileName)
            MSWord = Nothing
            Dim lAttachmentName As String = tAttchFromDb.Name
            Dim lcPos As Integer = lAttachmentName.LastIndexOf(".")         ' Change file Xtension to PDF
            If lcPos > -1 Then
                lAttachmentName = lAttachmentName.Substring(0, lcPos) & ".pdf"
            End If
            Using Readr As System.IO.BinaryReader = New System.IO.BinaryReader(File.OpenRead(lcTempFileName))
                Dim data = Readr.ReadBytes(Convert.ToInt32(Readr.BaseStream.Length))
                Dim MStream As System.IO.Stream = New MemoryStream(data)
                lAttachment = New System.Net.Mail.Attachment(MStream, lAttachmentName, "Application/pdf")
            End Using
        Catch ex As Exception
            hasErrors = True
            lAttachment = tAttchFromDb
        End Try
        Return lAttachment
    End Function

    ''' <summary>
    ''' Used for each non-PDF database attachment during sending: it loads the column's bytes, saves
    ''' them as a temp PDF, copies that file into memory and deletes the temp file, so the returned
    ''' attachment does not depend on the file. The name gets .pdf in place of its last extension.
    ''' Any failure sets hasErrors and returns tAttchFromDb unchanged, so the letter still goes out
    ''' with the original file.
    ''' </summary>
    Public Function ConvertAttachmentToPDF(ByVal columnName As String, letter As cCorrespondence, tAttchFromDb As System.Net.Mail.Attachment, ByRef hasErrors As Boolean) As System.Net.Mail.Attachment
        Dim lAttachment As System.Net.Mail.Attachment = tAttchFromDb
        hasErrors = False
        Try
            Dim lcTempPath As String = System.IO.Path.GetTempPath

            Dim lASLicenseASPNET As License = New License()
            lASLicenseASPNET.SetLicense("Aspose.Words.lic")
            Dim MSWord As Document = New Document(letter.GetAttachmentMemoryStream(columnName))
            Dim lcTempFileName As String = lcTempPath & NewDiskFilePdfName(letter.TemplateKey)
            MSWord.Save(lcTempFileName)
            MSWord = Nothing
            Dim lAttachmentName As String = tAttchFromDb.Name
            Dim lcPos As Integer = lAttachmentName.LastIndexOf(".")         ' Change file Xtension to PDF
            If lcPos > -1 Then
                lAttachmentName = lAttachmentName.Substring(0, lcPos) & ".pdf"
            End If
            ' Bytes are copied into a MemoryStream inside the Using so the file can be closed and
            ' deleted below while the attachment still reads its data.
            Using Readr As System.IO.BinaryReader = New System.IO.BinaryReader(File.OpenRead(lcTempFileName))
                Dim data = Readr.ReadBytes(Convert.ToInt32(Readr.BaseStream.Length))
                Dim MStream As System.IO.Stream = New MemoryStream(data)
                lAttachment = New System.Net.Mail.Attachment(MStream, lAttachmentName, "Application/pdf")
            End Using
            DeleteFile(lcTempFileName)
        Catch ex As Exception
            hasErrors = True
            lAttachment = tAttchFromDb
        End Try
        Return lAttachment
    End Function

    ''' <summary>
    ''' Deletes only if the file is present, so callers can clear an output path before writing
    ''' without checking first.
    ''' </summary>
    Public Sub DeleteFile(ByVal fileName As String)
        If IO.File.Exists(fileName) Then
            IO.File.Delete(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Installs the ABCpdf redistribution license from the value held in tempKey, then converts
    ''' with the read module of the MS Word variant. If either step throws, the conversion is
    ''' retried with the other read module, and exceptions from that second attempt are not caught
    ''' here.
    ''' </summary>
    Public Sub ConvertCrytralGeneratedWorkLikeDocumentToPdf(ByVal rtfFilePath As String, ByVal pdfFilePath As String)
        Try
            ' This code will generate the PDF
            Dim tempKey = "ABCPDF_LICENSE_KEY"
            ABCpdf11.XSettings.InstallRedistributionLicense(tempKey)
            ConvertCrytralGeneratedWorkLikeDocumentToPdfUsingMSWord(rtfFilePath, pdfFilePath)
        Catch ex As Exception
            ConvertCrytralGeneratedWorkLikeDocumentToPdfUsingAppacheOffice(rtfFilePath, pdfFilePath)
        End Try

    End Sub

    ''' <summary>
    ''' Removes any old PDF at the target first, so that if the read fails the target is absent
    ''' rather than an earlier file; then it reads the source with the module chosen below, saves to
    ''' pdfFilePath and clears the document.
    ''' </summary>
    Public Sub ConvertCrytralGeneratedWorkLikeDocumentToPdfUsingAppacheOffice(ByVal rtfFilePath As String, ByVal pdfFilePath As String)
        DeleteFile(pdfFilePath)

        Dim pdfDoc As ABCpdf11.Doc = New ABCpdf11.Doc()
        Dim lReadOptions As ABCpdf11.XReadOptions = New ABCpdf11.XReadOptions()
        lReadOptions.ReadModule = CType(4, ABCpdf11.ReadModuleType)       ' Because we need Appache Office and not MS Word.
        pdfDoc.Read(rtfFilePath, lReadOptions)
        pdfDoc.Save(pdfFilePath)
        pdfDoc.Clear()
    End Sub

    ''' <summary>
    ''' Same steps as the method above with a different ReadModule value;
    ''' ConvertCrytralGeneratedWorkLikeDocumentToPdf tries this one first.
    ''' </summary>
    Public Sub ConvertCrytralGeneratedWorkLikeDocumentToPdfUsingMSWord(ByVal rtfFilePath As String, ByVal pdfFilePath As String)
        DeleteFile(pdfFilePath)

        Dim pdfDoc As ABCpdf11.Doc = New ABCpdf11.Doc()
        Dim lReadOptions As ABCpdf11.XReadOptions = New ABCpdf11.XReadOptions()
        lReadOptions.ReadModule = CType(20, ABCpdf11.ReadModuleType)
        pdfDoc.Read(rtfFilePath, lReadOptions)
        pdfDoc.Save(pdfFilePath)
        pdfDoc.Clear()
    End Sub

    Public Function SendCorrespondanceInDb(ByVal emailToAddress As String, ByVal psSMTPServer As String, ByVal piSMTPPort As Integer, ByVal psSmtpUser As String, ByVal psSmtpPassword As String, ByRef messageTextForDisplay As String, forceEmailToTestAddress As Boolean, textToSend As String, fileNameOfTheLetterAttachment As String, emailLetterBodyText As String) As Boolean
        Dim lcResult As Boolean = False

        If emailToAddress.IndexOf("@") > 0 Then

            Dim UseAttachmentMethod As Boolean = False        ' future - make this more dynamic.
            ' With UseAttachmentMethod fixed at False, every address that passes the check goes
            ' through this call.
            If Not UseAttachmentMethod Then
                lcResult = SendCorrespondanceInDbAttachmentMethod(emailToAddress, psSMTPServer, piSMTPPort, psSmtpUser, psSmtpPassword, messageTextForDisplay, forceEmailToTestAddress, textToSend, fileNameOfTheLetterAttachment, emailLetterBodyText)

            End If
        Else
            ' Left caps the text at 255 characters, the LastMessage limit, so a long address
            ' cannot make the setter throw MaxLengthExceededException.
            LastMessage = Left("Message Could not be sent to " & emailToAddress & ": Invalid Email Address.", 255)
            EmailStatus = "FAILED"
            FailureCount += 1
            LastSentDate = _DB.GetCurrentDateTime    ' store for now message
        End If

        Return lcResult
    End Function

    ''' <summary>
    ''' Builds and sends the email, then records the outcome on the record and saves it. The steps
    ''' run in order: choose recipient and display text, set sender and SMTP, collect attachments,
    ''' apply the duplicate hold-back, send, and update status fields. Exceptions from building
    ''' attachments happen before the Try, so they propagate without Save. Send failures are caught,
    ''' logged, recorded and saved, and the method returns False.
    ''' </summary>
    Public Function SendCorrespondanceInDbAttachmentMethod(ByVal psEmail As String, ByVal psSMTPServer As String, ByVal piSMTPPort As Integer, ByVal psSmtpUser As String, ByVal psSmtpPassword As String, ByRef messageTextForDisplay As String, forceEmailToTestAddress As Boolean, textToSend As String, fileNameOfTheLetterAttachment As String, emailLetterBodyText As String) As Boolean
        messageTextForDisplay = String.Empty
        Dim lcResult As Boolean = True

        Dim myEmail As New FENRIZA.[Shared].Utilities.SendEmail
        myEmail.EmailSubject = Subject

        ' Angle brackets become parentheses, so an address written as 'Name <a@x>' reads as 'Name
        ' (a@x)' inside the message text.
        Dim lcOriginallyDestinedEmail As String = psEmail.Replace("<", "(").Replace(">", ")")
        Dim lcConverToEmailAddress As String = Me.GlobalClass.Settings.RedirectAllEmailTo.Trim
        messageTextForDisplay = "RedirectAllEmailTo Setting is on this letter was Originally destined for: " & lcOriginallyDestinedEmail & " but was directed to " & lcConverToEmailAddress

        ' Direct delivery happens when the caller forces it (preview) or when RedirectAllEmailTo
        ' is blank; otherwise every email goes to the redirect address and the redirect notice set
        ' above stays for display. For a preview, the display text also appends the record's
        ' SendEmails value.
        If forceEmailToTestAddress Or lcConverToEmailAddress = "" Then
            myEmail.EmailToValue = psEmail
            messageTextForDisplay = String.Empty
            Dim originalRedirectEMailString As String = SendEmails
            If forceEmailToTestAddress = True Then
                messageTextForDisplay = " Preview email.  Email SENT status was not updated. " & originalRedirectEMailString
            End If
        Else
            myEmail.EmailToValue = lcConverToEmailAddress
        End If
        ' Sender address and name come from settings, and the body is always marked as HTML,
        ' including plain text bodies.
        myEmail.EmailFrom = New MailAddress(Me.GlobalClass.Settings.EmailFromAddress, Me.GlobalClass.Settings.EmailFromName)
        myEmail.EmailBodyIsHtml = True

        Dim emailAsPdf As Boolean = False
        Dim emailAsPdfSetupError As Boolean = False
        Dim lcRtfFilePath As String = textToSend
        Dim lcPdfFilePath As String = String.Empty

        myEmail.EmailSmtpServer = psSMTPServer
        myEmail.EmailSmtpPort = piSMTPPort
        ' Credentials are set only when a user name is given; with a blank user, neither username
        ' nor password is set on the email.
        If psSmtpUser.Trim <> "" Then
            myEmail.EmailSmtpUsername = psSmtpUser
            myEmail.EmailSmtpPassword = psSmtpPassword
        End If

        Dim lcSentByInitials As New List(Of Attachment)

        ' The letter file is attached only when the path is non-empty and the file exists; a
        ' missing file is skipped without error.
        If fileNameOfTheLetterAttachment <> String.Empty Then
            If IO.File.Exists(fileNameOfTheLetterAttachment) Then
                Dim NewAttachment As New System.Net.Mail.Attachment(fileNameOfTheLetterAttachment)
                lcSentByInitials.Add(NewAttachment)
            End If
        End If

        ' The body falls back in order from the passed text to CorrespondenceHTML and then
        ' ReadOnlyHTML. Any result shorter than 100 characters, such as a 60-character fallback,
        ' is replaced by an error notice rather than sent as it stands.
        myEmail.EmailBody = emailLetterBodyText
        If myEmail.EmailBody = String.Empty Then
            myEmail.EmailBody = CorrespondenceHTML
        End If
        If myEmail.EmailBody = String.Empty Then
            myEmail.EmailBody = ReadOnlyHTML
        End If
        If (myEmail.EmailBody.Length < 100) Then
            myEmail.EmailBody = "Error:  No email body text was found."
        End If


        ' future add code here to test if eMailOptions.EmailBodyAsAttachmentType<> NONE
        Dim hasConvertErrors As Boolean = False


        ' Corrects a condition where Emails are sent but have a 0 length attachment.
        If AttachmentName <> "" Then
            ' Slot 1 is read from AttachmentData, converted to PDF unless its name already ends in
            ' .pdf, and added only when its stream holds data. Its name is then stamped with the
            ' time as MMddyyyy HH_mm and spaces become underscores, with AccountID put in front
            ' when it is not already present: for account 123, 'Notice Letter.pdf' becomes
            ' '123_Notice_Letter_' plus the stamp plus '.pdf'.
            Dim bytAttachmentFileIfPresent As New Attachment(Me.GetAttachmentMemoryStream("AttachmentData"), AttachmentName)
            If AttachmentName.ToLower().EndsWith(".pdf") = False Then
                bytAttachmentFileIfPresent = ConvertAttachmentToPDF("AttachmentData", Me, bytAttachmentFileIfPresent, hasConvertErrors)
            End If
            If bytAttachmentFileIfPresent.ContentStream.Length > 0 Then
                Dim newDateFormatted = DateTime.Now.ToString("MMddyyyy HH_mm")
                Dim AttachmentFileName As String = String.Format("{0}_{1}{2}",
                    System.IO.Path.GetFileNameWithoutExtension(bytAttachmentFileIfPresent.Name),
                    newDateFormatted,
                    System.IO.Path.GetExtension(bytAttachmentFileIfPresent.Name)).Replace(" ", "_")
                ' A plain substring test on the AccountID digits, so a name that already contains
                ' them anywhere gets no prefix.
                If AttachmentFileName.Contains(Me.AccountID.ToString) = False Then
                    AttachmentFileName = String.Format("{0}_{1}_{2}{3}",
                        Me.AccountID,
                        System.IO.Path.GetFileNameWithoutExtension(bytAttachmentFileIfPresent.Name),
                        newDateFormatted,
                        System.IO.Path.GetExtension(bytAttachmentFileIfPresent.Name)).Replace(" ", "_")
                End If
                bytAttachmentFileIfPresent.Name = AttachmentFileName
                lcSentByInitials.Add(bytAttachmentFileIfPresent)
            End If
        End If


        ' Slots 2 and 3 use the same PDF conversion as slot 1 but are added without the length
        ' check or the renaming, keeping the original or .pdf-changed file name.
        If AttachmentName2 <> "" Then
            Dim bytAttachmentFileIfPresent As New Attachment(Me.GetAttachmentMemoryStream("AttachmentData2"), AttachmentName2)
            If AttachmentName2.ToLower().EndsWith(".pdf") = False Then
                bytAttachmentFileIfPresent = ConvertAttachmentToPDF("AttachmentData2", Me, bytAttachmentFileIfPresent, hasConvertErrors)
            End If
            lcSentByInitials.Add(bytAttachmentFileIfPresent)
        End If
        If AttachmentName3 <> "" Then
            Dim bytAttachmentFileIfPresent As New Attachment(Me.GetAttachmentMemoryStream("AttachmentData3"), AttachmentName3)
            If AttachmentName3.ToLower().EndsWith(".pdf") = False Then
                bytAttachmentFileIfPresent = ConvertAttachmentToPDF("AttachmentData3", Me, bytAttachmentFileIfPresent, hasConvertErrors)
            End If
            lcSentByInitials.Add(bytAttachmentFileIfPresent)
        End If

        ' Hands the collected attachments to AddAttachments, which puts the folder files named in
        ' AttachedForms first and these after them; if it throws, nothing below runs, Save
        ' included.
        AddAttachments(myEmail, Me.TemplateKey, lcSentByInitials, Me.AttachedForms)

        Dim PreLogMessage As String = psEmail

        Try
            ' The shared counter numbers messages across every instance in the process;
            ' PreLogMessage uses it and forms the start of LastMessage if sending fails.
            _sentCount = _sentCount + 1
            PreLogMessage = String.Concat(_sentCount.ToString, ". ", myEmail.EmailSubject, " created for ", psEmail)

            Dim sendFlag As Boolean = True

            ' The duplicate hold-back is skipped entirely when the main executable path of the
            ' process contains 'excisebatch'. Otherwise the window comes from settings, but any
            ' value outside 1 to 60 is replaced by 12, so it always lies between 1 and 60 seconds.
            If Not System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName.ToLower.Contains("excisebatch") Then
                Dim sec As Integer = GlobalClass.Settings.SurpressDuplicateEmailsForXSeconds
                If sec < 1 Or sec > 60 Then
                    sec = 12
                End If
                If sec > 0 Then
                    Dim newMessageId As String = String.Concat(myEmail.EmailSubject, "_", psEmail)
                    newMessageId = newMessageId.ToLower.Trim()
                    ' The key is subject plus '_' plus the actual recipient after any redirect,
                    ' lower-cased. With a 12-second window, a send at time T sets the hold to
                    ' T+12; the same key at T+5 is held back and resets the hold to T+5, because
                    ' sec is 0; the same key at T+6 is past the hold and is sent. A different
                    ' subject or recipient always sends.
                    Dim LastAndNewMessageIdId As String = String.Concat(myEmail.EmailSubject, "_", myEmail.EmailToValue).ToLower().Trim
                    If LastAndNewMessageIdId = _LastSentTo Then
                        If Now < _LastSentDateTime Then
                            sendFlag = False
                            sec = 0
                        End If
                    End If
                    ' stop if only the user wants to redirect all email to one address
                    If lcConverToEmailAddress.Trim = String.Empty Then
                        _LastSentTo = String.Concat(myEmail.EmailSubject, "_", myEmail.EmailToValue).ToLower().Trim
                    End If
                    ' The hold time moves on every pass, held back or not. _LastSentTo is updated
                    ' only when no redirect is configured, so with a redirect on, the comparison
                    ' above uses the key from the last send that had no redirect.
                    _LastSentDateTime = Now.AddSeconds(sec)
                End If
            End If
            ' A scheduled task, AuditEmail2, can cause audit log errors duplicated once per minute, 
            ' this logic sends each unique error report once per 12 seconds, for report mode emails
            ' can be disabled by seting RedirectAllEmailTo to empty, or running from audit tool via "test report" button.
            If sendFlag = True Then
                ' A subject that contains 'testreport' once lower-cased with spaces removed, such
                ' as one built by InitFromTemplate's test flag, goes to the configured test
                ' address instead of the chosen recipient. This happens after the duplicate key
                ' was taken, so the key still names the earlier recipient.
                If myEmail.EmailSubject.Trim.ToLower.Replace(" ", String.Empty).Contains("testreport") Then
                    myEmail.EmailToValue = GlobalClass.Settings.CorrespondenceEmailTestAddress
                End If
                ' TLS options come from three settings values, and the fourth argument is fixed at
                ' False.
                Dim myTsl As FENRIZA.[Shared].cEmailTslProperties = New FENRIZA.[Shared].cEmailTslProperties(GlobalClass.Settings.SendEmailViaTSL, GlobalClass.Settings.SendEmailViaTSLDomainName, GlobalClass.Settings.SendEmailViaTSLSmtpSSL, False)
                myEmail.Send(myTsl)
                ' Logs _LastSentTo, which holds the subject/recipient key rather than only the
                ' address and is current only when no redirect is configured.
                WriteToErroLog("EmailInfo", "Email sent to. " & _LastSentTo)
                ' Left caps the text at the 255-character LastMessage limit. SendCount is
                ' incremented only when the message was not held back and Send returned without
                ' throwing.
                LastMessage = Left("Last sent to:  " & myEmail.EmailToValue, 255)
                SendCount += 1
            End If
            ' Success text for the caller is set only for real, unredirected sends; redirected
            ' sends keep the redirect notice and previews keep the preview notice.
            If Not forceEmailToTestAddress And lcConverToEmailAddress = "" Then
                Dim proposedList As String = myEmail.EmailToValue
                Dim lcRemoveTrailingTimeIfAny As Integer = proposedList.LastIndexOf(" ")
                If lcRemoveTrailingTimeIfAny <> -1 Then proposedList = proposedList.Substring(0, proposedList.LastIndexOf(" "))
                messageTextForDisplay = " Email sent to " & myEmail.EmailToValue
            End If
            ' Status is updated on every non-preview pass, including one held back as a duplicate,
            ' since sendFlag is not checked here. FINALIZED is never overwritten. FirstSentDate is
            ' filled only while it still has the default Date value, so it keeps the first send
            ' time.
            If forceEmailToTestAddress = False Then
                LastSentDate = _DB.GetCurrentDateTime
                If EmailStatus <> "FINALIZED" Then
                    EmailStatus = "SENT"
                End If
                If FirstSentDate = Nothing Then FirstSentDate = Me.LastSentDate
            End If
        Catch ex As Exception
            ' Send failures land here. They are logged to the trace log and to tblErrorLog with
            ' the password masked, and recorded on the record unless this is a preview; the method
            ' still reaches Save below and returns False.
            lcResult = False
            GlobalClass.LogMessage("Email", Nothing, TraceEventType.Error)
            GlobalClass.LogMessage(ex.Message, Nothing, TraceEventType.Error)
            ' LastMessage is the numbered pre-log line, a newline and the error, cut to 100
            ' characters in total; with a long subject, the pre-log line alone can fill those 100
            ' characters, leaving little or none of the error.
            Dim lcLastMessage As String = PreLogMessage & System.Environment.NewLine
            lcLastMessage += Left("Send() failed: " & ex.Message, 100)
            If lcLastMessage.Length > 100 Then
                lcLastMessage = lcLastMessage.Substring(0, 100)
            End If
            LastMessage = lcLastMessage
            If Not forceEmailToTestAddress Then
                If EmailStatus <> "FINALIZED" Then EmailStatus = "FAILED"
                FailureCount += 1
                LastSentDate = _DB.GetCurrentDateTime
            End If
            messageTextForDisplay = messageTextForDisplay & "Error: " & lcLastMessage
            lcResult = False
            WriteToErroLog("1. EmailInfo", System.Environment.NewLine)
            WriteToErroLog("2. EmailInfo", String.Format("psEmail = [{0}]", psEmail))
            WriteToErroLog("3. psSMTPServer", String.Format("psSMTPServer = [{0}]", psSMTPServer))
            WriteToErroLog("4. piSMTPPort", String.Format("piSMTPPort = [{0}]", piSMTPPort))
            WriteToErroLog("5. psSmtpUser", String.Format("psSmtpUser = [{0}]", psSmtpUser))
            WriteToErroLog("6. psSmtpPassword", String.Format("psSmtpPassword = [{0}]", "*****"))
            WriteToErroLog("7. forceEmailToTestAddress", String.Format("forceEmailToTestAddress = [{0}]", forceEmailToTestAddress))
            WriteToErroLog("8. SendCorrespondanceInDb()", ex.Message)
        End Try
        ' Saves on every path that reaches here, previews included, so status, counts and dates
        ' set above are written at once, including the SendCount incremented by a preview.
        Save()
        Return lcResult
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and returns it as a single Base64 string without line
    ''' breaks; a missing file throws.
    ''' </summary>
    Public Function ImageToBase64(ByVal imagePath As String) As String
        Dim ImageBytes As Byte() = System.IO.File.ReadAllBytes(imagePath)
        Return System.Convert.ToBase64String(ImageBytes)
    End Function

    ''' <summary>
    ''' Searches the web application's cr folder and all its subfolders, using HeaderImageUrl as the
    ''' file search pattern, so wildcards in it apply. It takes the first match and returns an img
    ''' tag embedding the file as an image/png data URI whatever the file's real type; with no match
    ''' it returns an empty string, and a missing cr folder makes Directory.GetFiles throw.
    ''' </summary>
    Private Function GetLetterHeadPngToHTML(ByVal HeaderImageUrl As String) As String
        Dim imgHTMLTempletad As String = String.Empty
        Dim FilePath As String = HostingEnvironment.MapPath("~/") & "\cr\"
        Dim HeaderFilePath As String = String.Empty
        Dim ImageFiles() As String = Directory.GetFiles(FilePath, HeaderImageUrl, SearchOption.AllDirectories)
        If ImageFiles.Length > 0 Then
            HeaderFilePath = ImageFiles(0)
            If File.Exists(HeaderFilePath) = True Then
                Dim Base64File As String = ImageToBase64(HeaderFilePath)
                imgHTMLTempletad = String.Format("<img src=""data:image/png;base64,{0}"" alt=""image"">", Base64File)
            End If
        End If
        Return imgHTMLTempletad
    End Function


    ''' <summary>
    ''' Passes the same arguments straight on to SendCorrespondanceInDb, so its address check and
    ''' failure handling apply.
    ''' </summary>
    Public Function SendCorrespondanceFromString(ByVal psEmail As String, ByVal psSMTPServer As String, ByVal piSMTPPort As Integer, ByVal psSmtpUser As String, ByVal psSmtpPassword As String, ByRef messageTextForDisplay As String, forceEmailToTestAddress As Boolean, textToSend As String, fileNameOfTheLetterAttachment As String, emailLetterBodyText As String) As Boolean
        Return SendCorrespondanceInDb(psEmail, psSMTPServer, piSMTPPort, psSmtpUser, psSmtpPassword, messageTextForDisplay, forceEmailToTestAddress, textToSend, fileNameOfTheLetterAttachment, emailLetterBodyText)
    End Function

    ''' <summary>
    ''' Writes one row to tblErrorLog with the server's getdate() time, passing both texts as
    ''' parameters, and swallows any exception so that a logging failure never interrupts sending or
    ''' the error handling that calls it.
    ''' </summary>
    Public Sub WriteToErroLog(ByVal errType As String, ByVal errMsg As String)
        Try
            Dim sqlInsert As String = "INSERT INTO tblErrorLog (ErrorType, ErrorText, CreateDate) VALUES(@ErrorType, @ErrorText, getdate())"
            'Create command 
            Using command As DbCommand = New SqlClient.SqlCommand(sqlInsert)
                Dim parm1 = New SqlClient.SqlParameter("ErrorType", Data.SqlDbType.VarChar)
                parm1.Value = errType
                command.Parameters.Add(parm1)
                Dim parm2 = New SqlClient.SqlParameter("ErrorText", Data.SqlDbType.VarChar)
                parm2.Value = errMsg
                command.Parameters.Add(parm2)
                Me._DB.ExecuteNonQuery(command)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the column's bytes in a MemoryStream and returns Nothing when GetAttachmentBytes
    ''' returned Nothing, that is for an empty column or a failed query.
    ''' </summary>
    Public Function GetAttachmentMemoryStream(ByVal columName As String) As System.IO.MemoryStream
        Dim lMemoryStreamResult As System.IO.MemoryStream = Nothing
        Dim lcByteData As Byte() = GetAttachmentBytes(columName)
        If Not IsNothing(lcByteData) Then
            lMemoryStreamResult = FENRIZALib.ByteUtils.ToMemoryStream(lcByteData)
        End If
        Return lMemoryStreamResult
    End Function

    ''' <summary>
    ''' Reads one column of this record by ID with NOLOCK. columName is placed into the SQL text as
    ''' the column name, so it must be a binary column of this table such as AttachmentData. An
    ''' empty column or any error returns Nothing instead of throwing.
    ''' </summary>
    Public Function GetAttachmentBytes(ByVal columName As String) As Byte()
        Dim lcResult As Byte() = Nothing

        Try
            Dim lcSql As String = String.Format("SELECT {0} FROM ", columName) & GetTableName & " WITH(NOLOCK) WHERE " & IDFieldName & " = " & CStr(ID)
            lcResult = DirectCast(_DB.ExecuteScalar(lcSql), Byte())
        Catch ex As Exception
            lcResult = Nothing
        End Try
        Return lcResult

    End Function

    ''' <summary>
    ''' Maps 'column1' to 'column3', in any case, to the matching name field and data column, with
    ''' column1 using AttachmentName and AttachmentData; any other value throws before anything
    ''' changes. The record is saved first when dirty, so the name is stored and the row exists
    ''' under its ID, and then the bytes go in by a parameterised UPDATE. pByteData must not be
    ''' Nothing; that failure comes back as ApplicationException, like any database error.
    ''' </summary>
    Public Function SaveAttachment(ByVal columnName As String, ByVal psAttachmentName As String, ByVal pByteData As Byte()) As Boolean

        columnName = columnName.ToLower()

        ' Note for Future maintenance:  code is very similar to AssistantsRule.SaveFile(), except class is also setting ID, instead of instantiating with id.
        Dim lcColName As String
        If columnName = "column1" Then
            Me.AttachmentName = psAttachmentName
            lcColName = "AttachmentData"
        ElseIf columnName = "column2" Then
            Me.AttachmentName2 = psAttachmentName
            lcColName = "AttachmentData2"
        ElseIf columnName = "column3" Then
            Me.AttachmentName3 = psAttachmentName
            lcColName = "AttachmentData3"
        Else
            Throw New Exception(String.Format("SaveAttachment() invalid attachment column {0}.", columnName))
        End If

        If Me.IsDirty Then Me.Save()      ' save before trying to save as separate file

        ' We are not using a separate file to save attachment data.  

        Try
            Dim lcSql As String = "UPDATE " & Me.GetTableName & String.Format(" SET {0} = @{1} WHERE ", lcColName, lcColName) & Me.IDFieldName & " = " & CType(Me.ID, String)

            ' This variable comes from where user set the file to save.
            '  It could also be where user wants to save the file after loading it. (e.s. print it after saving to pdf or rtf document)

            Dim lcSqlCommand As DbCommand = _DB.GetCommand(lcSql)

            ' WE MUST ALSO CHECK TO MAKE SURE THE DATABASE HAS THE OLD DATA LOAD AND CERTAINLY NEW DATA LOAD FOR ATTACHMENT FILE NAME TO BE SAVED.

            Dim lexcParam As DbParameter = _DB.Param(lcColName, pByteData, DbType.Binary)
            lexcParam.Size = pByteData.Length
            lexcParam.Value = pByteData

            lcSqlCommand.Parameters.Add(lexcParam)

            ' The affected-row count from ExecuteNonQuery is converted to the Boolean result.
            Return FENRIZALib.Conversion.CBoolFromObj(_DB.ExecuteNonQuery(lcSqlCommand))
        Catch ex As Exception
            Throw New System.ApplicationException(String.Concat("Could not store Attachment to database for Correspondence ID #", CStr(ID), ": ", ex.Message), ex)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing and returns True unless the trimmed text is longer than one character, so '' or
    ''' ' x ' are ignored. Otherwise the property keeps the trimmed text and the record is saved if
    ''' dirty. The column is then overwritten by a direct UPDATE with htmlText exactly as passed,
    ''' untrimmed, and a database error is rethrown as ApplicationException.
    ''' </summary>
    Public Function SaveCorrespondenceHTML(ByVal htmlText As String) As Boolean
        If htmlText.Trim().Length > 1 Then
            CorrespondenceHTML = htmlText
            If Me.IsDirty Then Save()
            Try
                If htmlText.Length > 1 Then
                    Dim lcSqlCommand As DbCommand
                    lcSqlCommand = _DB.GetCommand("UPDATE " & Me.GetTableName & " SET CorrespondenceHTML = @CorrespondenceHTML WHERE " & Me.IDFieldName & " = " & CType(Me.ID, String))
                    Dim lexcParam As DbParameter = _DB.Param("CorrespondenceHTML", htmlText, DbType.String)
                    lcSqlCommand.Parameters.Add(lexcParam)
                    Return FENRIZALib.Conversion.CBoolFromObj(_DB.ExecuteNonQuery(lcSqlCommand))
                End If
            Catch ex As Exception
                Throw New System.ApplicationException(String.Concat("Could not store CorrespondenceHTML to database for Correspondence ID #", CStr(Me.ID), ": ", ex.Message), ex)
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rules as SaveCorrespondenceHTML, applied to the ReadOnlyHTML field and column.
    ''' </summary>
    Public Function SaveReadOnlyHTML(ByVal htmlText As String) As Boolean
        If htmlText.Trim().Length > 1 Then
            ReadOnlyHTML = htmlText
            If Me.IsDirty Then Save()
            Try
                If htmlText.Length > 1 Then
                    Dim lcSqlCommand As DbCommand
                    lcSqlCommand = _DB.GetCommand("UPDATE " & Me.GetTableName & " SET ReadOnlyHTML = @ReadOnlyHTML WHERE " & Me.IDFieldName & " = " & CType(Me.ID, String))
                    Dim lexcParam As DbParameter = _DB.Param("ReadOnlyHTML", htmlText, DbType.String)
                    lcSqlCommand.Parameters.Add(lexcParam)
                    Return FENRIZALib.Conversion.CBoolFromObj(_DB.ExecuteNonQuery(lcSqlCommand))
                End If
            Catch ex As Exception
                Throw New System.ApplicationException(String.Concat("Could not store ReadOnlyHTML to database for Correspondence ID #", CStr(Me.ID), ": ", ex.Message), ex)
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' Accepts the same 'column1' to 'column3' names as SaveAttachment, clears the matching name
    ''' field, saves if dirty and sets the data column to NULL. Afterwards, GetAttachmentBytes
    ''' returns Nothing for that column, and sending skips the slot because its name is empty.
    ''' </summary>
    Public Function RemoveAttachment(ByVal columnName As String) As Boolean
        Dim lcColumnName As String
        columnName = columnName.ToLower()
        ' Note for Future maintenance:  code is very similar to AssistantsRule.SaveFile(), except class is also setting ID, instead of instantiating with id.
        If columnName = "column1" Then
            AttachmentName = String.Empty
            lcColumnName = "AttachmentData"
        ElseIf columnName = "column2" Then
            AttachmentName2 = String.Empty
            lcColumnName = "AttachmentData2"
        ElseIf columnName = "column3" Then
            AttachmentName3 = String.Empty
            lcColumnName = "AttachmentData3"
        Else
            Throw New Exception(String.Format("SaveAttachment() invalid attachment column {0}.", columnName))
        End If
        If Me.IsDirty Then Save()      ' save before trying to save as separate file

        Try
            Dim lcSqlString = String.Format("update tblCorrespondence set {0} = null where CorrespondenceID={1}", lcColumnName, ID)
            Dim lcSqlCommand As DbCommand = _DB.GetCommand(lcSqlString)
            Return FENRIZALib.Conversion.CBoolFromObj(_DB.ExecuteNonQuery(lcSqlCommand))
        Catch ex As Exception
            Throw New System.ApplicationException(String.Concat("Could not delete Attachment to database for Correspondence ID #", CStr(ID), ": ", ex.Message), ex)
        End Try

    End Function

    ''' <summary>
    ''' Copies every column property except the ID field and the four create/modify fields onto a
    ''' new record, so the copy gets its own key and audit values; any field that fails to copy
    ''' stops the copy with ApplicationException. Without bIncludeAddressInfo, destinations are
    ''' blanked, so both Validate calls set NOADDRESS. Counts and send/print dates are reset, while
    ''' FailureCount, FirstSentDate and LastMessage carry over; the copy is saved and linked back
    ''' through CopyOfCorrespondenceID.
    ''' </summary>
    Public Function CopyCorrespondenceToNew(ByVal bIncludeAddressInfo As Boolean) As cCorrespondence
        ' copies this record to another record, except for ID info
        Dim lNewCorrespondence As New cCorrespondence(Me._DB, GlobalClass)
        Dim dList As ArrayList = Me.DBColumnProperties

        For Each iProperty As System.ComponentModel.PropertyDescriptor In dList
            Dim lcColumnName As String = iProperty.Name
            Try
                Select Case iProperty.Name
                    Case Me.IDFieldName
                    Case "CreateDate", "CreateByUserID", "ModifyByUserID", "ModifyDate"
                    Case Else
                        lNewCorrespondence.FieldByName(iProperty.Name) = iProperty.GetValue(Me)
                End Select
            Catch ex As Exception

                Throw New ApplicationException("Could not copy Field " & iProperty.Name & " from CorrespondenceID# " & ID & " to new correspondence record - " & ex.Message, ex)

            End Try
        Next
        If Not bIncludeAddressInfo Then
            ' now that we have copied the data, we need to zero out the distination specific values 
            lNewCorrespondence.SendEmails = ""
            lNewCorrespondence.AddressLabelLine1 = ""
            lNewCorrespondence.AddressLabelLine2 = ""
            lNewCorrespondence.AddressLabelLine3 = ""
            lNewCorrespondence.AddressLabelLine4 = ""
            lNewCorrespondence.AddressLabelLine5 = ""
        End If
        lNewCorrespondence.SendCount = 0
        lNewCorrespondence.PrintCount = 0
        lNewCorrespondence.ValidateMailingAddress("PENDING")
        lNewCorrespondence.ValidateEmailAddress("PENDING")
        lNewCorrespondence.LastPrintedDate = Nothing
        lNewCorrespondence.LastSentDate = Nothing
        lNewCorrespondence.CopyOfCorrespondenceID = ID
        lNewCorrespondence.Save()
        Return lNewCorrespondence
    End Function

    ''' <summary>
    ''' A line counts only when its trimmed text is longer than one character, so a line holding
    ''' just 'X' does not count but 'PO' does; the loop stops at the first line that qualifies.
    ''' </summary>
    Public Function HasMailingAddress() As Boolean
        ' check if any address lines have value
        Dim lnLine As Integer
        Dim lResult As Boolean = False
        For lnLine = 1 To 5
            If Me.AddressLineByNumber(lnLine).Trim.Length > 1 Then
                lResult = True
                Exit For
            End If
        Next

        Return lResult

    End Function

    ''' <summary>
    ''' SendEmails is checked as one string, so a list of several addresses passes when its first
    ''' '@' is past index 0.
    ''' </summary>
    Public Function HasEmail() As Boolean
        ' "@" must be at index 1 or later: "a@x" counts, "@x" does not.
        Return (Me.SendEmails.IndexOf("@") > 0)
    End Function

    ''' <summary>
    ''' Sets PrintStatus to psDestinationStatus when HasMailingAddress finds a line, otherwise to
    ''' NOADDRESS, and returns whether one was found; ValidateMailingAddress('PENDING') on a record
    ''' whose lines are all blank leaves PrintStatus at NOADDRESS and returns False.
    ''' </summary>
    Public Function ValidateMailingAddress(ByVal psDestinationStatus As String) As Boolean
        ' check if any address lines have value, set default address status, set status value if no address on file
        Dim lBMailingAddress As Boolean = False

        lBMailingAddress = HasMailingAddress()          ' check if any address lines have value

        If lBMailingAddress Then         ' if has address 
            Me.PrintStatus = psDestinationStatus            ' set to new status provided
        Else
            Me.PrintStatus = "NOADDRESS"
        End If
        Return lBMailingAddress

    End Function

    ''' <summary>
    ''' Same pattern for EmailStatus using HasEmail: an empty SendEmails gives NOADDRESS whatever
    ''' status was asked for.
    ''' </summary>
    Public Function ValidateEmailAddress(ByVal psDestinationStatus As String) As Boolean
        ' check if has at least  one email address,  set default address status, set status value if no email on file
        Dim lBHasEmail As Boolean = False

        lBHasEmail = HasEmail()          ' check if any address lines have value

        If lBHasEmail Then         ' if has address 
            Me.EmailStatus = psDestinationStatus             ' set to new status provided
        Else
            Me.EmailStatus = "NOADDRESS"
        End If
        Return lBHasEmail
    End Function


    ''' <summary>
    ''' Passes the database connection to the base class and stores the shared cGlobal before Init
    ''' runs; that cGlobal is later handed to notes, templates and records made by
    ''' CopyCorrespondenceToNew.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
        Init()
    End Sub

    ''' <summary>
    ''' Returns the owning collection cast to cCorrespondences; Bindable and ListBindable set to
    ''' False keep it out of data binding.
    ''' </summary>
    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentCorrespondences() As cCorrespondences
        Get
            Return DirectCast(ParentCollection, cCorrespondences)
        End Get
    End Property

    ''' <summary>
    ''' Base-class key mapped onto the same backing field as CorrespondenceID, but its setter writes
    ''' directly without ValueChanged, so a change made through ID is not recorded as a field change
    ''' while one made through CorrespondenceID is.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _CorrespondenceID
        End Get
        Set(ByVal Value As Integer)
            _CorrespondenceID = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for this Table ", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CorrespondenceID")> _
    Public Property CorrespondenceID() As Integer
        Get
            Return _CorrespondenceID
        End Get
        Set(ByVal Value As Integer)
            If _CorrespondenceID <> Value Then
                ValueChanged("CorrespondenceID", _CorrespondenceID, Value)
                _CorrespondenceID = Value
            End If
        End Set
    End Property
    Private _CorrespondenceID As Integer = 0

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="HTML for this Correspondence", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="CorrespondenceHTML")> _
    Public Property CorrespondenceHTML() As String
        Get
            Return _CorrespondenceHTML
        End Get
        Set(ByVal Value As String)
            ' No length check here because the column has no maximum, but the stored value is
            ' still trimmed.
            If _CorrespondenceHTML <> Value Then
                ValueChanged("CorrespondenceHTML", _CorrespondenceHTML, Value)
                _CorrespondenceHTML = Value.Trim
            End If
        End Set
    End Property
    Private _CorrespondenceHTML As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Subject line for email Sends of this Message", MaxLength:=300, DefaultValue:="", NativeType:="varchar", ColumnName:="Subject")> _
    Public Property Subject() As String
        Get
            Return _Subject
        End Get
        Set(ByVal Value As String)
            ' String column setters follow one pattern: skip when the value is unchanged, throw
            ' MaxLengthExceededException on the untrimmed length, record the change with the
            ' untrimmed value, then store it trimmed. So '  Hi  ' is stored as 'Hi', setting '  Hi
            ' ' again counts as a new change, and 301 characters throw even if trimming would
            ' bring them within 300.
            If _Subject <> Value Then
                If Value.Length > 300 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 300, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Subject", _Subject, Value)
                _Subject = Value.Trim
            End If
        End Set
    End Property
    Private _Subject As String = String.Empty

    ''' <summary>
    ''' Put in front of the first stored attachment's name when the record is sent, unless the name
    ''' already contains it.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="VALBEVO Account ID this correspondence item applies to", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")> _
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal Value As Integer)
            If _AccountID <> Value Then
                ValueChanged("AccountID", _AccountID, Value)
                _AccountID = Value
            End If
        End Set
    End Property
    Private _AccountID As Integer = 0

    ''' <summary>
    ''' Checked by HasEmail and shown in preview messages; the address actually used for sending is
    ''' passed to the send methods separately.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Contains the emai address(es) to where this correspondence will be sent, if applicable", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="SendEmails")> _
    Public Property SendEmails() As String
        Get
            Return _SendEmails
        End Get
        Set(ByVal Value As String)
            If _SendEmails <> Value Then
                If Value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("SendEmails", _SendEmails, Value)
                _SendEmails = Value.Trim
            End If
        End Set
    End Property
    Private _SendEmails As String = String.Empty

    ''' <summary>
    ''' Key that LetterTemplate uses to find the template, limited to 32 characters.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Source Template for this Letter Item", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="TemplateKey")> _
    Public Property TemplateKey() As String
        Get
            Return _TemplateKey
        End Get
        Set(ByVal Value As String)
            If _TemplateKey <> Value Then
                If Value.Length > 32 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 32, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("TemplateKey", _TemplateKey, Value)
                _TemplateKey = Value.Trim
            End If
        End Set
    End Property
    Private _TemplateKey As String = String.Empty

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time to AutoSend", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="AutoSendDate")> _
    Public Property AutoSendDate() As Date
        Get
            Return _AutoSendDate
        End Get
        Set(ByVal Value As Date)
            If _AutoSendDate <> Value Then
                ValueChanged("AutoSendDate", _AutoSendDate, Value)
                _AutoSendDate = Value
            End If
        End Set
    End Property
    Private _AutoSendDate As Date = Nothing

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="AutoSend Active switch, if on will send on AutoSendDate", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="AutoSendActive")> _
    Public Property AutoSendActive() As Boolean
        Get
            Return _AutoSendActive
        End Get
        Set(ByVal Value As Boolean)
            If _AutoSendActive <> Value Then
                ValueChanged("AutoSendActive", _AutoSendActive, Value)
                _AutoSendActive = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set by InitFromTemplate whenever the template's AutoSendDelay is 0 or more.
    ''' </summary>
    Private _AutoSendActive As Boolean = False

    ''' <summary>
    ''' Set to PENDING by InitFromTemplate, or by ValidateMailingAddress to the requested status or
    ''' NOADDRESS; nothing in this class sets PRINTED.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of Printing Status: PENDING,  PRINTED, FAILED, HOLD, NOADDRESS", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="PrintStatus")> _
    Public Property PrintStatus() As String
        Get
            Return _PrintStatus
        End Get
        Set(ByVal Value As String)
            If _PrintStatus <> Value Then
                If Value.Length > 32 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 32, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("PrintStatus", _PrintStatus, Value)
                _PrintStatus = Value.Trim
            End If
        End Set
    End Property
    Private _PrintStatus As String = String.Empty

    ''' <summary>
    ''' This class writes PENDING, SENT, FAILED, NOADDRESS and whatever a caller passes to
    ''' ValidateEmailAddress. FINALIZED is read here but never set, and while present it blocks the
    ''' SENT and FAILED updates.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of Email Status: PENDING, SENT, FAILED, HOLD, NOSEND, NOADDRESS", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="EmailStatus")> _
    Public Property EmailStatus() As String
        Get
            Return _EmailStatus
        End Get
        Set(ByVal Value As String)
            If _EmailStatus <> Value Then
                If Value.Length > 32 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 32, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("EmailStatus", _EmailStatus, Value)
                _EmailStatus = Value.Trim
            End If
        End Set
    End Property
    Private _EmailStatus As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Filename of Any Attachment", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="AttachmentName")> _
    Public Property AttachmentName() As String
        Get
            Return _AttachmentName
        End Get
        Set(ByVal Value As String)
            If _AttachmentName <> Value Then
                If Value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AttachmentName", _AttachmentName, Value)
                _AttachmentName = Value.Trim
            End If
        End Set
    End Property
    Private _AttachmentName As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Send Methods to use as  EMAIL and PRINT are valid.", MaxLength:=255, DefaultValue:="('EMAIL,PRINT')", NativeType:="varchar", ColumnName:="SendMethods")> _
    Public Property SendMethods() As String
        Get
            Return _SendMethods
        End Get
        Set(ByVal Value As String)
            ' SendByEmail and SendByPrinter edit the method list through this setter, so their
            ' changes are length checked and recorded like any other.
            If _SendMethods <> Value Then
                If Value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("SendMethods", _SendMethods, Value)
                If Value.Trim.Length < _SendMethods.Length Then
                    Dim lNthing As Integer = 9
                    _SendMethods = Value.Trim
                Else
                    _SendMethods = Value.Trim
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts empty, so SendByEmail and SendByPrinter both read False on a new record until one of
    ''' them is set.
    ''' </summary>
    Private _SendMethods As String = String.Empty

    ''' <summary>
    ''' Incremented after each send that was not held back, previews included, and reset to 0 on
    ''' copies.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Number of times this item was sent", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="SendCount")> _
    Public Property SendCount() As Integer
        Get
            Return _SendCount
        End Get
        Set(ByVal Value As Integer)
            If _SendCount <> Value Then
                ValueChanged("SendCount", _SendCount, Value)
                _SendCount = Value
            End If
        End Set
    End Property
    Private _SendCount As Integer = 0

    ''' <summary>
    ''' Incremented by the invalid-address branch and by failed non-preview sends, and not reset by
    ''' CopyCorrespondenceToNew.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of times this item was failed to be sent", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="FailureCount")> _
    Public Property FailureCount() As Integer
        Get
            Return _FailureCount
        End Get
        Set(ByVal Value As Integer)
            If _FailureCount <> Value Then
                ValueChanged("FailureCount", _FailureCount, Value)
                _FailureCount = Value
            End If
        End Set
    End Property
    Private _FailureCount As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of times this item was printed", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PrintCount")> _
    Public Property PrintCount() As Integer
        Get
            Return _PrintCount
        End Get
        Set(ByVal Value As Integer)
            If _PrintCount <> Value Then
                ValueChanged("PrintCount", _PrintCount, Value)
                _PrintCount = Value
            End If
        End Set
    End Property
    Private _PrintCount As Integer = 0

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Last Informational or Error Message Associated with this Item", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="LastMessage")> _
    Public Property LastMessage() As String
        Get
            Return _LastMessage
        End Get
        Set(ByVal Value As String)
            If _LastMessage <> Value Then
                If Value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("LastMessage", _LastMessage, Value)
                _LastMessage = Value.Trim
            End If
        End Set
    End Property
    Private _LastMessage As String = String.Empty

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of first time this letter item was Sent successfully", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FirstSentDate")> _
    Public Property FirstSentDate() As Date
        Get
            Return _FirstSentDate
        End Get
        Set(ByVal Value As Date)
            If _FirstSentDate <> Value Then
                ValueChanged("FirstSentDate", _FirstSentDate, Value)
                _FirstSentDate = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date fields start as Nothing, the Date type's default; the send code relies on this to tell
    ''' that no first send has been recorded yet.
    ''' </summary>
    Private _FirstSentDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the last time this item was sent", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastSentDate")> _
    Public Property LastSentDate() As Date
        Get
            Return _LastSentDate
        End Get
        Set(ByVal Value As Date)
            If _LastSentDate <> Value Then
                ValueChanged("LastSentDate", _LastSentDate, Value)
                _LastSentDate = Value
            End If
        End Set
    End Property
    Private _LastSentDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the last time this item was printed", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastPrintedDate")> _
    Public Property LastPrintedDate() As Date
        Get
            Return _LastPrintedDate
        End Get
        Set(ByVal Value As Date)
            If _LastPrintedDate <> Value Then
                ValueChanged("LastPrintedDate", _LastPrintedDate, Value)
                _LastPrintedDate = Value
            End If
        End Set
    End Property
    Private _LastPrintedDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="date that this correspondence item was marked as finalized", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FinalizedDate")> _
    Public Property FinalizedDate() As Date
        Get
            Return _FinalizedDate
        End Get
        Set(ByVal Value As Date)
            If _FinalizedDate <> Value Then
                ValueChanged("FinalizedDate", _FinalizedDate, Value)
                _FinalizedDate = Value
            End If
        End Set
    End Property
    Private _FinalizedDate As Date = Nothing

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Optional Table Linked by this Item", MaxLength:=64, DefaultValue:="", NativeType:="varchar", ColumnName:="LinkedTable")> _
    Public Property LinkedTable() As String
        Get
            Return _LinkedTable
        End Get
        Set(ByVal Value As String)
            If _LinkedTable <> Value Then
                If Value.Length > 64 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 64, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("LinkedTable", _LinkedTable, Value)
                _LinkedTable = Value.Trim
            End If
        End Set
    End Property
    Private _LinkedTable As String = String.Empty

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Optional ID Field of Table Linked by this item", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="LinkedID")> _
    Public Property LinkedID() As Integer
        Get
            Return _LinkedID
        End Get
        Set(ByVal Value As Integer)
            If _LinkedID <> Value Then
                ValueChanged("LinkedID", _LinkedID, Value)
                _LinkedID = Value
            End If
        End Set
    End Property
    Private _LinkedID As Integer = 0

    ''' <summary>
    ''' AddressLabelLine1 to AddressLabelLine5 are also reached by number through the default
    ''' property, whose name lookup must match these property names exactly.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="First line of Address Label (If available)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AddressLabelLine1")> _
    Public Property AddressLabelLine1() As String
        Get
            Return _AddressLabelLine1
        End Get
        Set(ByVal Value As String)
            If _AddressLabelLine1 <> Value Then
                If Value.Length > 100 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AddressLabelLine1", _AddressLabelLine1, Value)
                _AddressLabelLine1 = Value.Trim
            End If
        End Set
    End Property
    Private _AddressLabelLine1 As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Second  line of Address Label (If available)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AddressLabelLine2")> _
    Public Property AddressLabelLine2() As String
        Get
            Return _AddressLabelLine2
        End Get
        Set(ByVal Value As String)
            If _AddressLabelLine2 <> Value Then
                If Value.Length > 100 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AddressLabelLine2", _AddressLabelLine2, Value)
                _AddressLabelLine2 = Value.Trim
            End If
        End Set
    End Property
    Private _AddressLabelLine2 As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Third line of Address Label (If available/needed)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AddressLabelLine3")>
    Public Property AddressLabelLine3() As String
        Get
            Return _AddressLabelLine3
        End Get
        Set(ByVal Value As String)
            If _AddressLabelLine3 <> Value Then
                If Value.Length > 100 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AddressLabelLine3", _AddressLabelLine3, Value)
                _AddressLabelLine3 = Value.Trim
            End If
        End Set
    End Property
    Private _AddressLabelLine3 As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fourth  line of Address Label (If available/needed)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AddressLabelLine4")>
    Public Property AddressLabelLine4() As String
        Get
            Return _AddressLabelLine4
        End Get
        Set(ByVal Value As String)
            If _AddressLabelLine4 <> Value Then
                If Value.Length > 100 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AddressLabelLine4", _AddressLabelLine4, Value)
                _AddressLabelLine4 = Value.Trim
            End If
        End Set
    End Property
    Private _AddressLabelLine4 As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fifth  line of Address Label (If available/needed)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AddressLabelLine5")>
    Public Property AddressLabelLine5() As String
        Get
            Return _AddressLabelLine5
        End Get
        Set(ByVal Value As String)
            If _AddressLabelLine5 <> Value Then
                If Value.Length > 100 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AddressLabelLine5", _AddressLabelLine5, Value)
                _AddressLabelLine5 = Value.Trim
            End If
        End Set
    End Property
    Private _AddressLabelLine5 As String = String.Empty

    ''' <summary>
    ''' Holds the ID of the record a copy was made from; CopyCorrespondenceToNew copies every field
    ''' and then overwrites this one, so a copy of a copy points to its direct source.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Indicates  that this correspondence item has been copied from an original correspondence item.", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CopyOfCorrespondenceID")> _
    Public Property CopyOfCorrespondenceID() As Integer
        Get
            Return _CopyOfCorrespondenceID
        End Get
        Set(ByVal Value As Integer)
            If _CopyOfCorrespondenceID <> Value Then
                ValueChanged("CopyOfCorrespondenceID", _CopyOfCorrespondenceID, Value)
                _CopyOfCorrespondenceID = Value
            End If
        End Set
    End Property
    Private _CopyOfCorrespondenceID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property
    Private _CreateByUserID As Integer = 0

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property
    Private _CreateDate As Date = Nothing

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If _ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property
    Private _ModifyByUserID As Integer = 0

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property
    Private _ModifyDate As Date = Nothing

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="AttachedForms")> _
    Public Property AttachedForms() As String
        Get
            Return _AttachedForms
        End Get
        Set(ByVal Value As String)
            ' Comma- or semicolon-separated file names from the _Attachments folder that
            ' AddAttachments adds to each email; no length check applies, and the value is trimmed
            ' on store.
            If _AttachedForms <> Value Then
                ValueChanged("AttachedForms", _AttachedForms, Value)
                _AttachedForms = Value.Trim
            End If
        End Set
    End Property
    Private _AttachedForms As String = String.Empty

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="EmailRtfAsPdf")> _
    Public Property EmailRtfAsPdf() As Boolean
        Get
            Return _EmailRtfAsPdf
        End Get
        Set(ByVal Value As Boolean)
            If _EmailRtfAsPdf <> Value Then
                ValueChanged("EmailRtfAsPdf", _EmailRtfAsPdf, Value)
                _EmailRtfAsPdf = Value
            End If
        End Set
    End Property
    Private _EmailRtfAsPdf As Boolean = False

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="nvarchar", ColumnName:="AttachmentName2")> _
    Public Property AttachmentName2() As String
        Get
            Return _AttachmentName2
        End Get
        Set(ByVal Value As String)
            ' The limit here is 250, unlike AttachmentName's 255, matching the declared MaxLength
            ' of this nvarchar column; AttachmentName3 follows the same rule.
            If _AttachmentName2 <> Value Then
                If Value.Length > 250 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AttachmentName2", _AttachmentName2, Value)
                _AttachmentName2 = Value.Trim
            End If
        End Set
    End Property
    Private _AttachmentName2 As String = String.Empty

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="nvarchar", ColumnName:="AttachmentName3")> _
    Public Property AttachmentName3() As String
        Get
            Return _AttachmentName3
        End Get
        Set(ByVal Value As String)
            If _AttachmentName3 <> Value Then
                If Value.Length > 250 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("AttachmentName3", _AttachmentName3, Value)
                _AttachmentName3 = Value.Trim
            End If
        End Set
    End Property
    Private _AttachmentName3 As String = String.Empty

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="AttachmentDataAKA_RTF_Changed")> _
    Public Property AttachmentDataAKA_RTF_Changed() As Boolean
        Get
            Return _AttachmentDataAKA_RTF_Changed
        End Get
        Set(ByVal Value As Boolean)
            If _AttachmentDataAKA_RTF_Changed <> Value Then
                ValueChanged("AttachmentDataAKA_RTF_Changed", _AttachmentDataAKA_RTF_Changed, Value)
                _AttachmentDataAKA_RTF_Changed = Value
            End If
        End Set
    End Property
    Private _AttachmentDataAKA_RTF_Changed As Boolean = False

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="HTML for preview", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="ReadOnlyHTML")> _
    Public Property ReadOnlyHTML() As String
        Get
            Return _ReadOnlyHTML
        End Get
        Set(ByVal Value As String)
            ' Last body fallback when sending, used only when both the passed text and
            ' CorrespondenceHTML are empty.
            If _ReadOnlyHTML <> Value Then
                ValueChanged("ReadOnlyHTML", _ReadOnlyHTML, Value)
                _ReadOnlyHTML = Value.Trim
            End If
        End Set
    End Property
    Private _ReadOnlyHTML As String = String.Empty

End Class
