' Builds the sub-return entry area of a return page. InitControl loads one SubReturnEntryLine per
' sub-return of ParentReturn into phReturnInfo and gathers each line's client script into one
' script that totals gross and exempt receipts. When an uploaded list of entries waits in session,
' InitControl matches each one to a sub-return by owner and parent account, passes the values into
' that line's script and leaves an error summary in session. SaveSubReturnData and both
' verification functions walk the same placeholder, so ParentReturn must be set and InitControl
' run before them. SubReturnControlEntries holds one uploaded or downloaded row and writes lists
' of rows as delimited text; Option Compare Text makes every = and <> string comparison here
' case-insensitive.
Option Compare Text

Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting.FENRIZAApplication

Public Class SubReturnControl
    Inherits ExciseWebControl

#Region "Private Properties"

    Private _ParentAccount As cAccount = Nothing
    Private _ParentReturn As cReturn = Nothing
    ''' <summary>
    ''' Script built only inside InitControl's build branch and returned by GetAdditionScript; it
    ''' stays empty if that branch never runs.
    ''' </summary>
    Private _ReturnEntryScript As New StringBuilder
    ''' <summary>
    ''' Sort column and direction are set only by AccountSort, which reads them straight back to
    ''' build its redirect URL.
    ''' </summary>
    Private _SortByColumn As String = "OwnerAccountName"
    Private _SortByDirection As String = String.Empty
    ''' <summary>
    ''' Holds the first entry line InitControl creates; stays Nothing if the return has no
    ''' sub-returns or InitControl exits early.
    ''' </summary>
    Private _FirstSubReturnEntryLine As SubReturnEntryLine = Nothing

#End Region

#Region "Public Properties"

    Public Property ParentReturn() As cReturn
        Get
            Return _ParentReturn
        End Get
        Set(ByVal value As cReturn)
            _ParentReturn = value
        End Set
    End Property

    Public ReadOnly Property FirstSubReturnEntryLine As SubReturnEntryLine
        Get
            Return _FirstSubReturnEntryLine
        End Get
    End Property

#End Region

#Region "Public Functions"

    Public Function GetAdditionScript() As String
        Return _ReturnEntryScript.ToString()
    End Function

    ''' <summary>
    ''' Must run after ParentReturn is set, because the save and verify functions only see the lines
    ''' this method adds to phReturnInfo.
    ''' </summary>
    Public Sub InitControl()

        Dim importEntries As Boolean = False
        Dim importErrors As New StringBuilder
        Dim dictionaryKey As String = String.Empty
        Dim dictionary As Dictionary(Of String, SubReturnControlEntries) = New Dictionary(Of String, SubReturnControlEntries)

        ' Without a return, only the error div is shown and nothing else is built.
        If _ParentReturn Is Nothing Then
            divError.InnerText = "No Valid Return Passed to SubReturnControl."
            divError.Visible = True
            Return
        End If

        hlSubAccountInfo.Visible = _ParentReturn.ReturnEditable
        ' Appends to the NavigateUrl already set, adding the account ID and an "r" parameter that
        ' holds the URL-encoded current request URL.
        hlSubAccountInfo.NavigateUrl &= _ParentReturn.AccountID.ToString & "&r=" & HttpUtility.UrlEncode(Request.Url.ToString)

        ' Builds only while the placeholder is empty, so a second call in the same request adds no
        ' duplicate lines; it also skips the script and the import matching.
        If phReturnInfo.Controls.Count = 0 Then

            Dim dl As ExciseDataLayer = DataLayer

            _ParentAccount = _ParentReturn.GetAccount()

            ' An account with ID 0 counts the same as a missing one.
            If _ParentAccount Is Nothing OrElse _ParentAccount.ID = 0 Then
                divError.InnerText = "Return ID " & _ParentReturn.ID & "'s associated account could not be found."
                divError.Visible = True
                Return
            End If

            Dim UserHasNickname As Boolean = _ParentAccount.UserID = ExciseWebGlobal.CurrentUser.UserID

            UserHasNickname = True

            ' For editable or amend-mode returns, copies each managed account's DisplayOrder onto
            ' its sub-return and saves it, then calls CreateSubreturns and saves the whole
            ' collection before any lines are built.
            If _ParentReturn.ReturnEditable OrElse _ParentReturn.AmendMode Then

                For Each sr As cSubReturn In _ParentReturn.Subreturns

                    Dim ma As cManagedAccount = sr.ManagedAccountClass

                    If Not ma Is Nothing AndAlso ma.ID > 0 Then

                        sr.DisplayOrder = ma.DisplayOrder
                        sr.Save()

                    End If

                Next

                _ParentReturn.CreateSubreturns()

                _ParentReturn.Subreturns.Save()

            End If

            ' A failed sort is logged only as a warning, and the lines are then built in the
            ' collection's existing order.
            Try
                _ParentReturn.Subreturns.Sort("OwnerAccountID")
            Catch ex As Exception
                DataLayer.LogMessage("Failure Sorting Subaccounts on Return Entry Make " & ex.Message, ex, TraceEventType.Warning, False)
            End Try

            ' Declares the running totals used by the setNumber calls after the loop; every line's
            ' script is appended between the declarations and those calls.
            _ReturnEntryScript.Append("var TotalGrossReceipts = 0;")
            _ReturnEntryScript.Append(vbCrLf)
            _ReturnEntryScript.Append("var TotalExemptReceipts = 0;")

            ' Upload matching: entries are keyed "owner_parent", and only entries whose parent ID
            ' equals this return's AccountID are kept. For duplicate keys the first entry wins.
            ' The session entry is then cleared, so an upload is applied once.
            If Not IsNothing(Session("SubReturnControlEntriesList")) Then
                importEntries = True
                Dim sList As List(Of SubReturnControlEntries) = CType(Session("SubReturnControlEntriesList"), List(Of SubReturnControlEntries))
                For Each item In sList
                    dictionaryKey = (item.PioneerAccountOwnerId & "_" & item.PioneerParentAccountId)
                    If Not dictionary.ContainsKey(dictionaryKey) And _ParentReturn.AccountID.ToString = item.PioneerParentAccountId Then
                        dictionary.Add(dictionaryKey, item)
                    End If
                Next
                Session("SubReturnControlEntriesList") = Nothing
            End If


            For Each sr As cSubReturn In _ParentReturn.Subreturns

                Dim sreLine As SubReturnEntryLine = CType(LoadControl("SubReturnEntryLine.ascx"), SubReturnEntryLine)

                ' Using the sub-return ID keeps each line's control ID unique and the same across
                ' postbacks.
                sreLine.ID = "SubReturnEntryLine_" & sr.ID

                sreLine.UseNickname = UserHasNickname
                ' A line is editable if the return is editable, or if nothing has been paid and
                ' the current user made the last change, or if the return is in amend mode.
                Dim modifiable As Boolean = ParentReturn.ReturnEditable
                If Not modifiable Then
                    If ParentReturn.TotalPaid = 0 And ParentReturn.ModifyByUserID = ExciseWebGlobal.CurrentUser.UserID Then modifiable = True
                End If
                sreLine.Initcontrol(sr, modifiable OrElse _ParentReturn.AmendMode)

                phReturnInfo.Controls.Add(sreLine)


                If _FirstSubReturnEntryLine Is Nothing Then
                    _FirstSubReturnEntryLine = sreLine
                End If

                Dim grossReceipts As String = String.Empty
                Dim excemptReceipts As String = String.Empty

                If importEntries Then
                    ' Uses the same "owner_parent" form as the keys built from the upload. For
                    ' example, owner 42 under managed account 7 gives "42_7".
                    dictionaryKey = String.Format("{0}_{1}", sr.OwnerAccountID, sr.ManagedAccount.AccountID)
                    Dim valueEntries As New SubReturnControlEntries
                    If dictionary.TryGetValue(dictionaryKey, valueEntries) Then
                        grossReceipts = valueEntries.AccountGrossReceipts
                        excemptReceipts = valueEntries.AccountExcemptReceipts
                        ' Matched entries are removed, so the entries left at the end are exactly
                        ' those that matched no sub-return.
                        dictionary.Remove(dictionaryKey)
                        Dim number As Decimal
                        Dim exempt As Decimal
                        ' Text that fails to parse, or a negative value, is reported and replaced
                        ' by an empty string. For example, "-5" parses but is rejected, and "abc"
                        ' leaves number at 0.
                        If Not Decimal.TryParse(grossReceipts, number) Or number < 0.0 Then
                            importErrors.AppendLine($"Error: Account {sr.OwnerAccountID}, Gross Receipts {grossReceipts} invalid decimal.")
                            grossReceipts = String.Empty
                        End If
                        If Not Decimal.TryParse(excemptReceipts, exempt) Or exempt < 0.0 Then
                            importErrors.AppendLine($"Error: Account {sr.OwnerAccountID}, Exempt Receipts {excemptReceipts} invalid decimal.")
                            excemptReceipts = String.Empty
                        End If
                        ' Exempt 100 against gross 50 adds an error, but both values are still
                        ' passed to the line.
                        If exempt > number Then
                            importErrors.AppendLine($"Error: Exempt Receipt should not be greater than Gross Receipt.  Account {sr.OwnerAccountID}.")
                        End If
                    Else
                        ' A sub-return with no uploaded row is reported, and its line gets empty
                        ' values.
                        importErrors.AppendLine($"Error: Upload missing Excise account {sr.OwnerAccountID}.")


                    End If

                End If

                ' Empty strings go through when nothing was imported or matched.
                _ReturnEntryScript.Append(sreLine.GetAdditionScript(importEntries, grossReceipts, excemptReceipts))

            Next


            ' After all lines have added to the totals, the sums are written into the two
            ' page-level receipt inputs through setNumber.
            _ReturnEntryScript.Append("txtGrossRentalReceipts.setNumber(TotalGrossReceipts);")
            _ReturnEntryScript.Append(vbCrLf)

            _ReturnEntryScript.Append("txtExemptRentalReceipts.setNumber(TotalExemptReceipts);")
            _ReturnEntryScript.Append(vbCrLf)

        End If

        ' Entries still in the dictionary matched no sub-return of this return, so each one is
        ' reported with its agent account.
        If importEntries Then
            For Each item In dictionary

                importErrors.AppendLine($"Error: Unknown Excise account {item.Value.PioneerAccountOwnerId} mapped to Agent account {item.Value.AgentAccountOwnerId}.")
            Next
            dictionary.Clear()

            Dim msg As String = String.Empty
            Dim header As String
            ' With no errors, the message is only the verify prompt. Otherwise the header goes
            ' first, and a message over 1000 characters is passed through Truncate with 1000 and
            ' then marked with "...Max Errors Reached.".
            If importErrors.Length = 0 Then
                header = "There are no import errors or warnings.  Please verify Gross and Exempt Receipts."
                msg = header
            Else
                header = $"The upload file contain one or more errors that must be resolved or a penalty may be applied.{Environment.NewLine}"
                importErrors.Insert(0, header)
                msg = importErrors.ToString()
                If msg.Length > 1000 Then
                    msg = Truncate(msg, 1000)
                    msg = $"{msg} ...Max Errors Reached."
                End If
            End If
            ' The message is left in session for the page to show later; nothing here displays it.
            Session("FileUploadSubAccountsWarnings") = msg

            Dim jsFileUploadFinished As String = $"alert('{header}');"
        End If

    End Sub

    ''' <summary>
    ''' Adds up the SaveData results of every entry line in the placeholder; the result is 0 when
    ''' there are none.
    ''' </summary>
    Public Function SaveSubReturnData() As Integer

        SaveSubReturnData = 0

        For Each c As Control In phReturnInfo.Controls

            If TypeOf c Is SubReturnEntryLine Then

                Dim srel As SubReturnEntryLine = CType(c, SubReturnEntryLine)

                SaveSubReturnData += srel.SaveData

            End If

        Next

    End Function

    ''' <summary>
    ''' Returns the fixed gross-versus-exempt message as soon as any line reports ValidData False,
    ''' and an empty string otherwise.
    ''' </summary>
    Public Function VerifyReturnData() As String

        VerifyReturnData = ""

        For Each c As Control In phReturnInfo.Controls

            If TypeOf c Is SubReturnEntryLine Then

                Dim srel As SubReturnEntryLine = CType(c, SubReturnEntryLine)

                If srel.ValidData = False Then
                    VerifyReturnData = "Error: Gross Receipt cannot be less than an Exempt Receipt of the same RETURN."
                    Exit For
                End If

            End If

        Next

    End Function

    ''' <summary>
    ''' Runs the same check as VerifyReturnData but returns True or False instead of a message.
    ''' </summary>
    Public Function GrossReceipLessThanExemptReceiptWarning() As Boolean

        GrossReceipLessThanExemptReceiptWarning = False

        For Each c As Control In phReturnInfo.Controls

            If TypeOf c Is SubReturnEntryLine Then

                Dim srel As SubReturnEntryLine = CType(c, SubReturnEntryLine)

                If srel.ValidData = False Then
                    GrossReceipLessThanExemptReceiptWarning = True
                    Exit For
                End If

            End If

        Next

    End Function

#End Region

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

#End Region

    ''' <summary>
    ''' Any command name other than NUMBER or NAME keeps the default column, OwnerAccountName. The
    ''' choice is carried only in the redirect URL: "ssc=1" is added when the column differs,
    ''' ignoring case, from the configured default, and "ssd=1" is added for descending.
    ''' </summary>
    Public Sub AccountSort(ByVal sender As Object, ByVal e As CommandEventArgs)

        Dim iPageIndex As Integer = 0

        If e.CommandName = "NUMBER" Then
            _SortByColumn = "OwnerAccountID"
        ElseIf e.CommandName = "NAME" Then
            _SortByColumn = "OwnerAccountName"
        End If

        If e.CommandArgument.ToString = "DESC" Then
            _SortByDirection = " DESC"
        Else
            _SortByDirection = ""
        End If

        Dim sURL As String = _ParentReturn.PeriodHyperlinkURL

        If String.Compare(_SortByColumn, DataLayer.Globals.Settings.SubReturnSortColumn, True) <> 0 Then sURL &= "&ssc=1"
        If _SortByDirection = " DESC" Then sURL &= "&ssd=1"

        ' Response.Redirect ends the current response, so nothing after this call runs in this
        ' request.
        Response.Redirect(sURL)

    End Sub

End Class

''' <summary>
''' One row of a receipts upload or download, with every field kept as text; the numeric fields
''' default to "0" or "0.00".
''' </summary>
Public Class SubReturnControlEntries

    Public Property Entry As String = "0"
    Public Property PioneerParentAccountId As String = "0"
    Public Property PioneerAccountOwnerId As String = "0"
    Public Property AgentParentAccountId As String = "0"
    Public Property AgentAccountOwnerId As String = "0"
    Public Property AccountGrossReceipts As String = "0.00"
    Public Property AccountExcemptReceipts As String = "0.00"
    Public Property ValdaViaExciseParentAccountName As String = String.Empty
    Public Property ValdaViaExciseAccountOwnerName As String = String.Empty
    Public Property AgentUse01 As String = String.Empty
    Public Property AgentUse02 As String = String.Empty

    ''' <summary>
    ''' Each Get function presets its result to 0 and returns the parsed value only when parsing
    ''' succeeds. For example, "abc" or an empty string gives 0.
    ''' </summary>
    Public Function GetParentAccountId() As Integer
        GetParentAccountId = 0
        Dim value As Integer = 0
        If Int32.TryParse(PioneerParentAccountId, value) Then
            Return value
        End If
    End Function

    Public Function GetAccountOwnerId() As Integer
        GetAccountOwnerId = 0
        Dim value As Integer = 0
        If Int32.TryParse(PioneerAccountOwnerId, value) Then
            Return value
        End If
    End Function

    Public Function GetAccountGrossReceipts() As Decimal
        GetAccountGrossReceipts = 0
        Dim value As Decimal = 0
        If Decimal.TryParse(AccountGrossReceipts, value) Then
            Return value
        End If
    End Function

    Public Function GetAccountExcemptReceipts() As Decimal
        GetAccountExcemptReceipts = 0
        Dim value As Decimal = 0
        If Decimal.TryParse(AccountExcemptReceipts, value) Then
            Return value
        End If
    End Function

    ''' <summary>
    ''' Replaces the delimiter inside a value so the value cannot split a row, then right-aligns it
    ''' to the width of its header name and passes it through Truncate at that width. For example,
    ''' template "Entry" with "3" gives "    3". A pipe becomes "_pipe_", and any other delimiter
    ''' becomes "_comma_".
    ''' </summary>
    Public Shared Function PadLeftFormat(ByVal delimiter As String, ByVal template As String, ByVal inStr As String) As String
        Dim maskString As String = "_comma_"
        If delimiter = "|" Then maskString = "_pipe_"
        Return Truncate(inStr.Replace(delimiter, maskString).PadLeft(template.Length), template.Length)
    End Function

    ''' <summary>
    ''' Same masking and width as PadLeftFormat, but left-aligns the value for the text columns.
    ''' </summary>
    Public Shared Function PadRightFormat(ByVal delimiter As String, ByVal template As String, ByVal inStr As String) As String
        Dim maskString As String = "_comma_"
        If delimiter = "|" Then maskString = "_pipe_"
        Return Truncate(inStr.Replace(delimiter, maskString).PadRight(template.Length), template.Length)
    End Function

    ''' <summary>
    ''' Every property must be non-Nothing here, because calling Trim on Nothing throws.
    ''' </summary>
    Public Sub TrimAll()
        Entry = Entry.Trim
        PioneerParentAccountId = PioneerParentAccountId.Trim
        PioneerAccountOwnerId = PioneerAccountOwnerId.Trim
        AgentParentAccountId = AgentParentAccountId.Trim
        AgentAccountOwnerId = AgentAccountOwnerId.Trim
        AccountGrossReceipts = AccountGrossReceipts.Trim
        AccountExcemptReceipts = AccountExcemptReceipts.Trim
        ValdaViaExciseParentAccountName = ValdaViaExciseParentAccountName.Trim
        ValdaViaExciseAccountOwnerName = ValdaViaExciseAccountOwnerName.Trim
        AgentUse01 = AgentUse01.Trim
        AgentUse02 = AgentUse02.Trim
    End Sub

    ''' <summary>
    ''' Uses a comma when the extension contains "csv" in any case, and a pipe otherwise. The Entry
    ''' column is a 1-based row counter, not item.Entry. Each field is padded or cut to its header's
    ''' length, so "7" under PioneerParentAccountId becomes 21 spaces and then "7". The header lists
    ''' the owner name before the parent name, in the same order as the rows.
    ''' </summary>
    Public Shared Function ToStringBody(ByVal downloadExt As String, ByVal lst As List(Of SubReturnControlEntries)) As String
        Dim sep As String = sepCharacterAsPipe
        If downloadExt.ToLower.Contains("csv") Then sep = sepCharacterAsComma
        Dim sb As StringBuilder = New StringBuilder()
        sb.Append("Entry")
        sb.Append(sep)
        sb.Append("PioneerParentAccountId")
        sb.Append(sep)
        sb.Append("PioneerAccountOwnerId")
        sb.Append(sep)
        sb.Append("AgentParentAccountId")
        sb.Append(sep)
        sb.Append("AgentAccountOwnerId")
        sb.Append(sep)
        sb.Append("AccountGrossReceipts")
        sb.Append(sep)
        sb.Append("AccountExcemptReceipts")
        sb.Append(sep)
        sb.Append("ValdaViaExciseAccountOwnerName")
        sb.Append(sep)
        sb.Append("ValdaViaExciseParentAccountName")
        sb.Append(sep)
        sb.Append("AgentUse01")
        sb.Append(sep)
        sb.Append("AgentUse02")
        sb.AppendLine(String.Empty)

        Dim counter As Integer = 0

        For Each item In lst
            counter = counter + 1
            sb.Append(PadLeftFormat(sep, "Entry", counter.ToString))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "PioneerParentAccountId", item.PioneerParentAccountId))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "PioneerAccountOwnerId", item.PioneerAccountOwnerId))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "AgentParentAccountId", item.AgentParentAccountId))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "AgentAccountOwnerId", item.AgentAccountOwnerId))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "AccountGrossReceipts", item.AccountGrossReceipts))
            sb.Append(sep)
            sb.Append(PadLeftFormat(sep, "AccountExcemptReceipts", item.AccountExcemptReceipts))
            sb.Append(sep)
            sb.Append(PadRightFormat(sep, "ValdaViaExciseAccountOwnerName", item.ValdaViaExciseAccountOwnerName))
            sb.Append(sep)
            sb.Append(PadRightFormat(sep, "ValdaViaExciseParentAccountName", item.ValdaViaExciseParentAccountName))
            sb.Append(sep)
            sb.Append(PadRightFormat(sep, "AgentUse01", item.AgentUse01))
            sb.Append(sep)
            sb.Append(PadRightFormat(sep, "AgentUse02", item.AgentUse02))
            sb.AppendLine(String.Empty)

        Next

        Return sb.ToString
    End Function


    ''' <summary>
    ''' These values are compared with "|" in the Format functions to choose the mask text.
    ''' </summary>
    Public Shared sepCharacterAsPipe As String = "|"
    Public Shared sepCharacterAsComma As String = ","

End Class
