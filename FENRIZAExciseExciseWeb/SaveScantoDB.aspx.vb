Option Compare Text
Option Explicit On
Option Strict On

Imports System.Collections
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.MasterPage
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports FENRIZA.Shared
Imports FENRIZALib

''' <summary>
''' SaveScantoDB.aspx.
''' This receives the images from the Dynasoft Imaging behind the scnes process
''' as it tries to return the images from software scanner
''' </summary>
Public Class SaveScantoDB : Inherits ExcisePage

    ''' <summary>
    ''' Scan target type from the "type" query value; DoScanSave trims and lower-cases it to choose
    ''' which kind of record receives the images, and a blank value matches no case.
    ''' </summary>
    Private _ScanType As String = ""
    ''' <summary>
    ''' Record id from the "id" query value; zero or below loads no record, except for payments,
    ''' where exactly zero parks the images in session instead.
    ''' </summary>
    Private _SaveID As Integer = 0
    Private _ClientKey As String = ""
    Private _SaveUserID As Integer = 0

    ''' <summary>
    ''' The order matters: logging is initialised first, then the auto-upload preference is
    ''' recorded, then the secure user key is checked, and only then are files saved. Any failure in
    ''' the key check ends the request before DoScanSave runs.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        MoreLogging.Init(DataLayer)
        MoreLogging.LocalLog("Scan complete, SaveScanToDB.aspx.vb correctly called Page_Load", Nothing, TraceEventType.Information)
        Dim typeValue As String = Request.QueryString("type")
        Dim idValue As String = Request.QueryString("id")

        _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
        _SaveID = Conversion.CIntFromObj(Request.QueryString("id"))

        ' A missing or unparseable value leaves the preference False, because TryParse yields
        ' False on failure.
        Dim tmpStg As String = StringUtils.GetString(Request.QueryString("AutoUploadToServer"), "False")
        If Not IsNothing(tmpStg) Then
            Dim bln As Boolean
            Boolean.TryParse(tmpStg, bln)
            ScanWindowDynasoft._AutoUploadToServerPreference = bln
        End If

        Try
            ' The userkey value is decrypted into named values; a missing or undecodable key
            ' throws and lands in the Catch below, which writes the exception text to the response
            ' and stops.
            Dim sqs As New SecureQueryString(Request.QueryString("userkey"), DateTime.Now)
            Dim ipAddressValue As String = StringUtils.GetString(sqs("SourceIP"), "")
            ' The scan must be saved from the same client address the key was issued for, and
            ' under Option Compare Text this comparison ignores case; on a mismatch an error is
            ' written and nothing is saved.
            If ipAddressValue <> Request.UserHostAddress Then
                Response.Clear()
                Response.Write("Source IP of Scan Different from Save.  Security Error")
                MoreLogging.LocalLog("Source IP of Scan Different from Save.  Security Error", Nothing, TraceEventType.Error)
                Exit Sub
            End If
        Catch ex As Exception
            Dim msg2 As String = "Could not scan because of Issue during decryption of Secure Query String. " & ex.Message
            MoreLogging.LocalLog(msg2, ex, TraceEventType.Warning)
            Response.Clear()
            msg2 = "QueryString Error on Scan Save. " & ex.ToString
            Response.Write(msg2)
            MoreLogging.LocalLog(msg2, ex, TraceEventType.Warning)
            Exit Sub
        End Try

        DoScanSave()

        ' Response.Redirect ends the response, so on a postback with a stored return URL the Flush
        ' below is not reached. The URL is removed from session first so it is used only once.
        If Me.IsPostBack Then
            If Not IsNothing(Session("txtReturnToUrl")) Then
                Dim goToUrl = Session("txtReturnToUrl").ToString
                Session("txtReturnToUrl") = Nothing
                Response.Redirect(goToUrl)
            End If
        End If

        'Flush all the logging messages, if there is no logger, the flush effectively does nothing
        MoreLogging.Flush()

    End Sub

    ''' <summary>
    ''' Copies every uploaded file into its own byte array, one per page in upload order, and
    ''' attaches the set to the record chosen by the scan type and id. Only POST requests are
    ''' handled, and a POST with no files does nothing beyond logging.
    ''' </summary>
    Public Sub DoScanSave()
        MoreLogging.LocalLog("BEGIN - DoScanSave()", Nothing, TraceEventType.Information)
        Dim venuedesc = ""
        Dim responseUpdates As String = ""
        Dim DL = DataLayer

        ' Trimmed description stored with each image set; a blank or missing value becomes "N/A".
        venuedesc = StringUtils.GetString(Request.QueryString("Description"), "").Trim
        If (String.IsNullOrWhiteSpace(venuedesc)) Then venuedesc = "N/A"

        ' Built before branching so the same diagnostic text serves both the non-POST response and
        ' the closing log entry.
        responseUpdates = String.Format(" DoScanSave() - Request.HttpMethod = {0}, Request.Files.Count = {1}, _ScanType.Trim={2} ", Request.HttpMethod, Request.Files.Count, _ScanType.Trim)
        If Request.HttpMethod = "POST" Then
            If Request.Files.Count > 0 Then
                Select Case _ScanType.Trim.ToLower
                    Case "return", "tblreturn"

                        MoreLogging.LocalLog("BEGIN - " & _ScanType, Nothing, TraceEventType.Information)

                        ' Jagged array with one entry per uploaded file; for three files the
                        ' indexes run 0 to 2, each holding that page's bytes.
                        Dim images(Request.Files.Count - 1)() As Byte
                        MoreLogging.LocalLog(String.Format("pages = [{0}] ", Request.Files.Count), Nothing, TraceEventType.Information)
                        For nI As Integer = 0 To Request.Files.Count - 1
                            MoreLogging.LocalLog("Before  Request.Files(nI) ", Nothing, TraceEventType.Information)
                            Dim tfile As HttpPostedFile = Request.Files(nI)
                            MoreLogging.LocalLog("After  Request.Files(nI) ", Nothing, TraceEventType.Information)
                            ' A zero-length file gives an empty array, since the upper bound
                            ' becomes -1.
                            Dim tData(tfile.ContentLength - 1) As Byte

                            images(nI) = tData
                            MoreLogging.LocalLog(String.Format("tfile.ContentLength = [{0}] ", tfile.ContentLength), Nothing, TraceEventType.Information)
                            tfile.InputStream.Read(images(nI), 0, tfile.ContentLength)
                        Next

                        MoreLogging.LocalLog(String.Format("SaveId = [{0}] ", _SaveID), Nothing, TraceEventType.Information)
                        ' The images are read even when the id is zero or below, but they are then
                        ' dropped because no record is loaded.
                        If _SaveID > 0 Then
                            Dim tAccount = DL.CF.NewcReturn
                            tAccount.Load(_SaveID)
                            MoreLogging.LocalLog(String.Format("tAccount.Load(_SaveID) = [{0}] ", _SaveID), Nothing, TraceEventType.Information)

                            ' If no return exists with that id, the loaded ID is not positive and
                            ' nothing is attached.
                            If tAccount.ID > 0 Then
                                MoreLogging.LocalLog("BEFORE tAccount.ImageDocuments.AddNewBitmap ", Nothing, TraceEventType.Information)
                                ' The shared infoMessages collection is passed in; whatever it
                                ' holds when Flush runs is written to the log.
                                tAccount.ImageDocuments.AddNewBitmap(tAccount, images, venuedesc, "ReturnImage", MoreLogging.infoMessages)
                                MoreLogging.LocalLog("AFTER tAccount.ImageDocuments.AddNewBitmap ", Nothing, TraceEventType.Information)
                            End If
                        End If

                    Case "payment", "tblpayment"
                        Dim images(Request.Files.Count - 1)() As Byte

                        For nI As Integer = 0 To Request.Files.Count - 1
                            Dim tfile As HttpPostedFile = Request.Files(nI)
                            Dim tData(tfile.ContentLength - 1) As Byte

                            images(nI) = tData
                            tfile.InputStream.Read(images(nI), 0, tfile.ContentLength)
                        Next

                        ' Exactly zero means the payment does not exist yet; any other id,
                        ' including a negative one, is loaded and checked below.
                        If _SaveID = 0 Then
                            'this will be null for now, the onPostBack will redirect if it is not
                            'after showing a dialog about the cost and credit card apply fee
                            'then it will redirect to a webpage that will cause the scan window dynasoft to be closed
                            Session("LastScannedPayment") = images

                        Else
                            Dim tPayment = DL.CF.NewcPayment
                            tPayment.Load(_SaveID)

                            If tPayment.ID > 0 Then
                                tPayment.ImageDocuments.AddNewBitmap(tPayment, images, venuedesc, "PaymentImage", MoreLogging.infoMessages)
                            End If
                        End If

                    ' Same flow as the return case, but the images go to an account record with
                    ' the AccountImage label.
                    Case "account", "tblaccount"
                        MoreLogging.LocalLog("BEGIN - " & _ScanType, Nothing, TraceEventType.Information)

                        Dim images(Request.Files.Count - 1)() As Byte
                        MoreLogging.LocalLog(String.Format("pages = [{0}] ", Request.Files.Count), Nothing, TraceEventType.Information)
                        For nI As Integer = 0 To Request.Files.Count - 1
                            MoreLogging.LocalLog("Before  Request.Files(nI) ", Nothing, TraceEventType.Information)
                            Dim tfile As HttpPostedFile = Request.Files(nI)
                            MoreLogging.LocalLog("After  Request.Files(nI) ", Nothing, TraceEventType.Information)
                            Dim tData(tfile.ContentLength - 1) As Byte
                            MoreLogging.LocalLog(String.Format("tfile.ContentLength = [{0}] ", tfile.ContentLength), Nothing, TraceEventType.Information)

                            images(nI) = tData
                            tfile.InputStream.Read(images(nI), 0, tfile.ContentLength)
                        Next

                        MoreLogging.LocalLog(String.Format("SaveId = [{0}] ", _SaveID), Nothing, TraceEventType.Information)
                        If _SaveID > 0 Then
                            Dim tAccount = DL.CF.NewcAccount
                            tAccount.Load(_SaveID)
                            MoreLogging.LocalLog(String.Format("tAccount.Load(_SaveID) = [{0}] ", _SaveID), Nothing, TraceEventType.Information)

                            If tAccount.ID > 0 Then
                                MoreLogging.LocalLog("BEFORE tAccount.ImageDocuments.AddNewBitmap ", Nothing, TraceEventType.Information)
                                tAccount.ImageDocuments.AddNewBitmap(tAccount, images, venuedesc, "AccountImage", MoreLogging.infoMessages)
                                MoreLogging.LocalLog("AFTER tAccount.ImageDocuments.AddNewBitmap ", Nothing, TraceEventType.Information)
                            End If
                        End If

                    Case "user", "tbluser"
                        ' The id comes from the third query-string value by position and overrides
                        ' the "id" value read in Page_Load; CInt throws if that value is not
                        ' numeric.
                        _SaveID = CInt(Request.QueryString(2))

                        Dim images(Request.Files.Count - 1)() As Byte

                        For nI As Integer = 0 To Request.Files.Count - 1
                            Dim tfile As HttpPostedFile = Request.Files(nI)
                            Dim tData(tfile.ContentLength - 1) As Byte

                            images(nI) = tData
                            tfile.InputStream.Read(images(nI), 0, tfile.ContentLength)
                        Next

                        If _SaveID > 0 Then
                            Dim tUser = DL.CF.NewcUser
                            tUser.Load(_SaveID)

                            If tUser.ID > 0 Then
                                tUser.ImageDocuments.AddNewBitmap(tUser, images, venuedesc, "UserImage", MoreLogging.infoMessages)
                            End If
                        End If


                    ' These types are accepted but store nothing, and any type not listed here
                    ' also falls through without saving.
                    Case "dec470"

                    Case "tblphoto"
                End Select

            End If
        Else
            ' Reached only for non-POST requests; the response carries the method and file count
            ' for diagnosis.
            Response.Clear()
            Response.Write("No Uploaded Scan Items found! " & responseUpdates)
            MoreLogging.LocalLog("No Uploaded Scan Items found! ", Nothing, TraceEventType.Information)
        End If
        MoreLogging.LocalLog(responseUpdates, Nothing, TraceEventType.Information)
        MoreLogging.LocalLog("END - DoScanSave()", Nothing, TraceEventType.Information)
    End Sub

End Class

''' <summary>
''' Keeps its logging state in shared fields, so the state is common to all requests in the
''' application rather than held per page. Init must run before LocalLog records anything, and Flush
''' turns logging off again.
''' </summary>
Public Class MoreLogging

    ''' <summary>
    ''' Set only by Init when verbose scan logging is enabled; while it is Nothing, LocalLog
    ''' discards messages.
    ''' </summary>
    Private Shared dl As Remoting.ExciseDataLayer = Nothing

    Public Shared LocalLogDelegate As LocalLogDelegateType = Nothing
    Public Delegate Sub LocalLogDelegateType(msg As String, ex As Exception, typeOfMsg As TraceEventType)

    ''' <summary>
    ''' Messages replayed by Flush; cleared by Init when verbose logging is on, and always by Flush.
    ''' </summary>
    Public Shared infoMessages As New System.Collections.Specialized.StringCollection

    Public Shared Sub Init(dataLayer As Remoting.ExciseDataLayer)
        ' Logging is switched on only when the ScanningCreatesVerboseLog setting equals 1.
        ' Otherwise dl is left unchanged, which after a prior Flush means logging stays off for
        ' this request.
        If Not IsNothing(dataLayer) And dataLayer.Settings.ScanningCreatesVerboseLog = 1 Then
            MoreLogging.infoMessages.Clear()
            dl = dataLayer
            LocalLogDelegate = AddressOf MoreLogging.LocalLog
        End If
    End Sub

    Public Shared Sub LocalLog(msg As String, ex As Exception, typeOfMsg As TraceEventType)
        If Not IsNothing(dl) Then dl.LogMessage(msg, ex, typeOfMsg, False)
    End Sub

    ''' <summary>
    ''' Each collected message is replayed through LocalLog before dl is cleared, so the messages
    ''' still reach the data layer. Afterwards nothing is logged until the next Init.
    ''' </summary>
    Public Shared Sub Flush()
        For Each msg In infoMessages
            LocalLog(msg, Nothing, TraceEventType.Information)
        Next
        infoMessages.Clear()
        dl = Nothing
    End Sub
End Class
