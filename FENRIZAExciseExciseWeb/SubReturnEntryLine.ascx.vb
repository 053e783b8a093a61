' Renders one line of a sub-return entry list, showing a numbered owner-account link and editable
' gross and exempt receipt amounts for a cSubReturn. Initcontrol must run before SaveData or
' ValidData, because both read the sub-return it stores. Client-side totals come from the script
' that GetAdditionScript returns, and both editors also call a script function named recalcValues
' when their value changes.
Option Compare Text

Imports System.Drawing
Imports FENRIZALib.Conversion

Public Class SubReturnEntryLine
    Inherits ExciseWebControl

#Region "Public Properties"

    ''' <summary>
    ''' This is a plain field, not kept in ViewState, so after a postback it is empty until
    ''' Initcontrol or SubReturnClass sets it again.
    ''' </summary>
    Dim _SubReturn As Remoting.cSubReturn = Nothing
    Dim _UseNickname As Boolean = False

    Public Property UseNickname As Boolean
        Get
            Return _UseNickname
        End Get
        Set(value As Boolean)
            _UseNickname = value
        End Set
    End Property

    Public Property AllowEdit As Boolean
        Get
            ' Defaults to True when nothing has been stored; a stored value persists across
            ' postbacks through ViewState.
            If ViewState("AllowEdit") Is Nothing Then Return True
            ' Assigning to the property name sets the getter's return value.
            AllowEdit = CBoolFromObj(ViewState("AllowEdit"))
        End Get
        Set(ByVal Value As Boolean)
            ViewState("AllowEdit") = Value
        End Set
    End Property

    Public ReadOnly Property GrossEntry As Infragistics.WebUI.WebDataInput.WebCurrencyEdit
        Get
            Return wceGrossReceipts
        End Get
    End Property

    Public Property SubReturnClass As Remoting.cSubReturn
        Get
            Return (_SubReturn)
        End Get
        Set(value As Remoting.cSubReturn)
            _SubReturn = value
        End Set

    End Property

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub Initcontrol(ByVal pSubReturn As Remoting.cSubReturn, ByVal bAllowEdit As Boolean)

        SubReturnClass = pSubReturn
        AllowEdit = bAllowEdit
        Dim goDAL As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim ownerAccount As Remoting.cAccount

        wceExemptReceipt.ClientSideEvents.ValueChange = "recalcValues"
        wceGrossReceipts.ClientSideEvents.ValueChange = "recalcValues"

        'remove currency symbol
        Dim nfi As System.Globalization.NumberFormatInfo
        ' The editor's format is cloned so that removing the symbol does not alter the original
        ' object; the same copy is then shared by both editors.
        nfi = DirectCast(wceExemptReceipt.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
        nfi.CurrencySymbol = ""
        wceExemptReceipt.NumberFormat = nfi
        wceGrossReceipts.NumberFormat = nfi

        ' Stored amounts are loaded only on first render, so amounts the user typed and posted
        ' back are not overwritten.
        If Not IsPostBack Then
            wceExemptReceipt.Value = SubReturnClass.ExemptReceipts
            wceGrossReceipts.Value = SubReturnClass.GrossReceipts
        End If

        wceExemptReceipt.ReadOnly = Not bAllowEdit
        wceGrossReceipts.ReadOnly = Not bAllowEdit

        Dim ReadOnlyColor As Color = Color.White
        If Not bAllowEdit Then
            ReadOnlyColor = Color.LightGray
        End If
        wceExemptReceipt.BackColor = ReadOnlyColor
        wceGrossReceipts.BackColor = ReadOnlyColor

        ' Runs the exempt check at once, so a line loaded with exempt above gross shows red
        ' immediately. It also replaces the exempt background set above, so that editor shows
        ' white or red rather than light gray.
        wceExemptReceipt_ValueChange(Nothing, Nothing)

        ' The counter lives in Session and grows by one per Initcontrol call. For example, three
        ' lines initialised in a session are numbered 1, 2 and 3, and no reset happens here.
        If IsNothing(Session("SubReturnCounter")) Then Session("SubReturnCounter") = 0
        Dim iSubReturnCounter As Integer = Convert.ToInt32(Session("SubReturnCounter"))
        iSubReturnCounter += 1
        Session("SubReturnCounter") = iSubReturnCounter
        lblLineNumber.Text = iSubReturnCounter.ToString
        lblAccountID.Text = SubReturnClass.OwnerAccountID.ToString()
        ownerAccount = SubReturnClass.GetOwnerAccountClass()

        ' An ID of zero or less is treated as the owner account not being found.
        If ownerAccount.ID > 0 Then
            If Not UseNickname Then
                hlAccountName.Text = ownerAccount.Name
            Else
                hlAccountName.Text = SubReturnClass.NickName
            End If
            hlAccountName.ToolTip = "1st Property Address:" + vbNewLine + ownerAccount.PropertyFullAddress
            ' Only employees get the edit link, plus the nickname in the tooltip when it differs
            ' from the account name.
            If IsEmployee() Then
                hlAccountName.NavigateUrl = "~/EditAccount.aspx?id=" & ownerAccount.ID.ToString
                If SubReturnClass.NickName <> ownerAccount.Name Then hlAccountName.ToolTip &= vbNewLine & "Nickname: " & SubReturnClass.NickName
            End If
        Else
            hlAccountName.Text = "ACCOUNT ID # " & SubReturnClass.OwnerAccountID.ToString + " NOT FOUND"
            hlAccountName.ForeColor = Color.Red
        End If

    End Sub

    Public Function SaveData() As Integer

        ' Throws rather than saving when no sub-return has been supplied; the result is whatever
        ' Save returns.
        If _SubReturn Is Nothing Then
            Throw New ApplicationException("No Subreturn class passed to subreturnentry line save")
        End If

        _SubReturn.ExemptReceipts = wceExemptReceipt.ValueDecimal
        _SubReturn.GrossReceipts = wceGrossReceipts.ValueDecimal

        Return _SubReturn.Save

    End Function

    Public Function ValidData() As Boolean

        Dim bGoodData As Boolean = True

        If _SubReturn Is Nothing Then Throw New ApplicationException("No Subreturn class passed to subreturnentry line save")

        ' A line is valid only when gross is at least exempt. For example, gross 100 with exempt
        ' 150 gives False, while equal amounts pass.
        If wceGrossReceipts.ValueDecimal < wceExemptReceipt.ValueDecimal Then bGoodData = False

        Return bGoodData

    End Function

    Public Function GetAdditionScript(ByVal setFromUpload As Boolean, ByVal sGrossReceipts As String, ByVal sExemptReceipt As String) As String

        Dim sb As System.Text.StringBuilder

        ' Uploaded text fills the editors, and colours flag it: gross is green when it parses
        ' above zero, yellow when it is zero or unparseable, and salmon when empty; exempt is
        ' green for any non-empty text.
        If setFromUpload Then
            If sGrossReceipts <> String.Empty Then
                wceGrossReceipts.Text = sGrossReceipts
                Dim dGrossReceipts As Decimal = 0
                ' A failed parse leaves 0, so gross text such as "abc" is shown yellow.
                Decimal.TryParse(sGrossReceipts, dGrossReceipts)
                If CDbl(dGrossReceipts) > 0 Then
                    wceGrossReceipts.BackColor = Color.LightGreen
                Else
                    wceGrossReceipts.BackColor = Color.Yellow
                End If
            Else
                wceGrossReceipts.BackColor = Color.LightSalmon
            End If

            If sExemptReceipt <> String.Empty Then
                wceExemptReceipt.Text = sExemptReceipt
                wceExemptReceipt.BackColor = Color.LightGreen
            Else
                wceExemptReceipt.BackColor = Color.LightSalmon
            End If
        End If

        ' The script is built whether or not values came from an upload. It adds each editor's
        ' client value to the page variables TotalGrossReceipts and TotalExemptReceipts.
        sb = New System.Text.StringBuilder()
        sb.Append("TotalGrossReceipts += ")
        sb.Append("igedit_getById('")
        sb.Append(wceGrossReceipts.ClientID)
        sb.Append("').value;")
        sb.Append(vbCrLf)
        sb.Append("TotalExemptReceipts += ")
        sb.Append("igedit_getById('")
        sb.Append(wceExemptReceipt.ClientID)
        sb.Append("').value;")
        sb.Append(vbCrLf)

        Return sb.ToString()

    End Function

    Private Sub wceExemptReceipt_ValueChange(ByVal sender As Object, ByVal e As Infragistics.WebUI.WebDataInput.ValueChangeEventArgs) Handles wceExemptReceipt.ValueChange

        ' Marks the exempt editor red on the server when exempt exceeds gross, and white
        ' otherwise.
        If Convert.ToDecimal(wceExemptReceipt.ValueDecimal) > Convert.ToDecimal(wceGrossReceipts.ValueDecimal) Then
            wceExemptReceipt.BackColor = Color.Red
        Else
            wceExemptReceipt.BackColor = Color.White
        End If

    End Sub

End Class
