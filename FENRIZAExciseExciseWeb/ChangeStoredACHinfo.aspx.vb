' Lets an administrator view and edit the stored ACH transfer settings held in Globals.ACHInfo. On
' first load the text boxes are filled from that object. On every load, including postbacks, a
' last-modified line is shown. The submit button calls ApplyChanges, optionally behind a second
' login when Settings.DoubleConfirmAdmin is set. ApplyChanges validates each field, copies
' accepted values into Globals.ACHInfo, lists what changed and saves once at the end. Option
' Compare Text makes the plain = and <> string tests below case-insensitive, so an edit that only
' changes letter case is not treated as a change.
Option Compare Text

Imports Telerik.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZA

Public Class ChangeStoredACHinfo
    Inherits ExcisePage

    ''' <summary>
    ''' Rebuilt from its header text on each ApplyChanges call, so it only ever lists the changes
    ''' from the current submit.
    ''' </summary>
    Private _Changed As String


    ''' <summary>
    ''' Page_Load runs before the button handler on a postback, so after a save the last-modified
    ''' label still shows the values from before that save.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        DoubleLoginCheck1.Visible = Settings.DoubleConfirmAdmin
        ' Fill the boxes only on the first request; on postbacks this keeps what the user typed so
        ' ApplyChanges can read it.
        If Not IsPostBack Then
            PopulateDefaults()
        End If
        Dim Lastmodified As String = "(Never)"
        Dim lm As Date
        ' If reading ModifyDate fails, the object is reloaded and read again. If Globals.ACHInfo
        ' is Nothing, both reads fail and lm falls to Date.MinValue, which shows "(Never)".
        Try
            lm = Globals.ACHInfo.ModifyDate
        Catch ex As Exception
            If Globals.ACHInfo IsNot Nothing Then Globals.ACHInfo.Load()
            Try
                lm = Globals.ACHInfo.ModifyDate
            Catch es As Exception
                lm = Date.MinValue
            End Try
        End Try
        If lm > Date.MinValue Then
            Lastmodified = lm.ToShortDateString & " " & lm.ToShortTimeString
            ' Produces text such as "Last Modified: <short date> <short time> by <user code> :
            ' <user id>".
            Lastmodified &= " by " & DataLayer.GetUserCodeString(FENRIZALib.Conversion.CIntFromObj(Globals.ACHInfo.ModifyByUserID), "FENRIZA") & " : " & FENRIZALib.StringUtils.GetString(Globals.ACHInfo.ModifyByUserID, "")
        End If
        lblLastModified.Text = "Last Modified: " & Lastmodified
    End Sub

    ''' <summary>
    ''' The bank account number and transfer password boxes are never filled, and the passcode box
    ''' is explicitly blanked, so secrets are not sent back to the browser.
    ''' </summary>
    Protected Sub PopulateDefaults()
        If Globals.ACHInfo IsNot Nothing Then
            txtABARoutingID.Text = Globals.ACHInfo.DestinationBankRoutingID
            txtBankName.Text = Globals.ACHInfo.DestinationBankName
            txtCountyTaxID.Text = Globals.ACHInfo.CountyTaxID
            txtDestinationBankLocation.Text = Globals.ACHInfo.DestinationBankLocation
            txtToUser.Text = Globals.ACHInfo.ToUser
            txtPortID.Value = Globals.ACHInfo.ToPortID
            txtFileName.Text = Globals.ACHInfo.ACHFileName
            txtIPorDNS.Text = Globals.ACHInfo.ToIPorDNS
            txtImmediateOriginRTID.Text = Globals.ACHInfo.ImmediateOriginRTID
            txtOriginName.Text = Globals.ACHInfo.OriginName
            txtCompanyEntryDescription.Text = Globals.ACHInfo.CompanyEntryDescription
            txtPrivateKeyFileName.Text = Globals.ACHInfo.ToPrivateKeyFileName
            txtPrivateKeyPassCode.Text = String.Empty
            txtPrivateKeyUploadPostfix.Text = Globals.ACHInfo.ToUploadFolder
        End If
    End Sub


    ''' <summary>
    ''' With double confirmation on and an invalid second login, nothing is applied and no message
    ''' is set here.
    ''' </summary>
    Protected Sub btnCompletechanges_Click(sender As Object, e As EventArgs) Handles btnCompletechanges.Click
        If Settings.DoubleConfirmAdmin Then
            If DoubleLoginCheck1.ValidLogin Then
                ApplyChanges()
            End If
        Else
            ApplyChanges()
        End If
    End Sub


    ''' <summary>
    ''' Each field follows one pattern. A trimmed, valid value that differs from the stored one is
    ''' assigned, named in _Changed, and has its label hidden. Otherwise the box is reset to the
    ''' stored value and its label shown, so the label also appears when the value simply did not
    ''' change. Globals.ACHInfo must not be Nothing here.
    ''' </summary>
    Private Sub ApplyChanges()
        Dim tmp As String = String.Empty
        _Changed = "Changes applied to the following items: " & vbCrLf
        'test bank name
        tmp = txtBankName.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.DestinationBankName <> tmp Then
            Globals.ACHInfo.DestinationBankName = tmp
            _Changed &= "Bank Name" & vbCrLf
            Label1.Visible = False
        Else
            txtBankName.Text = Globals.ACHInfo.DestinationBankName
            Label1.Visible = True
        End If
        'test bank account
        tmp = txtBankAccountNumber.Text.Trim
        ' No comparison is made: any non-blank entry replaces the stored account and is always
        ' reported as changed.
        If tmp.Length > 0 Then
            Globals.ACHInfo.SetEncryptedData(tmp)
            _Changed &= "Bank Account Number Replaced" & vbCrLf
            Label2.Visible = False
        Else
            txtBankAccountNumber.Text = String.Empty
            Label2.Visible = True
        End If
        'test aba number
        tmp = txtABARoutingID.Text.Trim
        ' Must be exactly 9 characters and numeric. For example, an 8-digit entry fails, so the
        ' box reverts to the stored routing ID and Label3 is shown.
        If tmp.Length = 9 AndAlso IsNumeric(tmp) AndAlso Globals.ACHInfo.DestinationBankRoutingID <> tmp Then
            Globals.ACHInfo.DestinationBankRoutingID = tmp
            _Changed &= "ABA Number" & vbCrLf
            Label3.Visible = False
        Else
            txtABARoutingID.Text = Globals.ACHInfo.DestinationBankRoutingID
            Label3.Visible = True
        End If
        'bank address
        tmp = txtDestinationBankLocation.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.DestinationBankLocation <> tmp Then
            Globals.ACHInfo.DestinationBankLocation = tmp
            _Changed &= "Bank Address/Location" & vbCrLf
            Label4.Visible = False
        Else
            txtDestinationBankLocation.Text = Globals.ACHInfo.DestinationBankLocation
            Label4.Visible = True
        End If
        'Tax ID
        tmp = txtCountyTaxID.Text.Trim
        ' The length test uses the untrimmed text. An all-space entry passes it, but IsNumeric on
        ' the trimmed empty string fails, so the value reverts.
        If txtCountyTaxID.Text.Length > 0 AndAlso IsNumeric(tmp) AndAlso Globals.ACHInfo.CountyTaxID <> txtCountyTaxID.Text.Trim Then
            Globals.ACHInfo.CountyTaxID = tmp
            _Changed &= "Tax ID" & vbCrLf
            Label5.Visible = False
        Else
            txtCountyTaxID.Text = Globals.ACHInfo.CountyTaxID
            Label5.Visible = True
        End If
        'Immediate Origin RTID
        tmp = txtImmediateOriginRTID.Text.Trim
        ' Same rule as the routing ID, but exactly 10 characters are required.
        If tmp.Length = 10 AndAlso IsNumeric(tmp) AndAlso Globals.ACHInfo.ImmediateOriginRTID <> tmp Then
            Globals.ACHInfo.ImmediateOriginRTID = tmp
            _Changed &= "Immediate Origin RTID" & vbCrLf
            Label6.Visible = False
        Else
            txtImmediateOriginRTID.Text = Globals.ACHInfo.ImmediateOriginRTID
            Label6.Visible = True
        End If
        ' Origin Name
        tmp = txtOriginName.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.OriginName <> tmp Then
            Globals.ACHInfo.OriginName = tmp
            _Changed &= "Origin Name" & vbCrLf
            Label7.Visible = False
        Else
            txtOriginName.Text = Globals.ACHInfo.OriginName
            Label7.Visible = True
        End If
        ' Company Entry Description
        tmp = txtCompanyEntryDescription.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.CompanyEntryDescription <> tmp Then
            Globals.ACHInfo.CompanyEntryDescription = tmp
            _Changed &= "Company Entry Description" & vbCrLf
            Label8.Visible = False
        Else
            txtCompanyEntryDescription.Text = Globals.ACHInfo.CompanyEntryDescription
            Label8.Visible = True
        End If
        'To IP or DNS
        tmp = txtIPorDNS.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.ToIPorDNS <> tmp Then
            Globals.ACHInfo.ToIPorDNS = tmp
            _Changed &= "Port Number" & vbCrLf
            Label9.Visible = False
        Else
            txtIPorDNS.Text = Globals.ACHInfo.ToIPorDNS
            Label9.Visible = True
        End If
        'To Pass
        tmp = txtToPassword.Text.Trim
        ' Like the account number, any non-blank password is replaced without comparison, and no
        ' validation label is toggled.
        If tmp.Length > 0 Then
            Globals.ACHInfo.SetEncryptedPassword(tmp)
            _Changed &= "Password Replaced" & vbCrLf
        Else
            txtToPassword.Text = String.Empty
        End If
        'To USER
        tmp = txtToUser.Text.Trim
        If tmp.Length > 0 AndAlso Globals.ACHInfo.ToUser <> tmp Then
            Globals.ACHInfo.ToUser = tmp
            _Changed &= "User Replaced" & vbCrLf
            Label11.Visible = False
        Else
            txtToUser.Text = Globals.ACHInfo.ToUser
            Label11.Visible = True
        End If
        ' Text length only confirms something was entered. The numeric Value is what gets compared
        ' and stored.
        If txtPortID.Text.Length > 0 AndAlso Globals.ACHInfo.ToPortID <> CInt(txtPortID.Value) Then
            Globals.ACHInfo.ToPortID = CInt(txtPortID.Value)
            _Changed &= "Port ID" & vbCrLf
            Label12.Visible = False
        Else
            txtPortID.Text = Globals.ACHInfo.ToPortID.ToString
            Label12.Visible = True
        End If
        'FileName
        tmp = txtFileName.Text.Trim
        If tmp.Length > 0 AndAlso tmp <> Globals.ACHInfo.ACHFileName Then
            Globals.ACHInfo.ACHFileName = tmp
            _Changed &= "File Name" & vbCrLf
            Label13.Visible = False
        Else
            txtFileName.Text = Globals.ACHInfo.ACHFileName
            Label13.Visible = True
        End If
        'Private Key File
        tmp = txtPrivateKeyFileName.Text.Trim
        If tmp.Length > 0 AndAlso tmp <> Globals.ACHInfo.ToPrivateKeyFileName Then
            Globals.ACHInfo.ToPrivateKeyFileName = tmp
            _Changed &= "Private Key File Name" & vbCrLf
        Else
            txtPrivateKeyFileName.Text = Globals.ACHInfo.ToPrivateKeyFileName
        End If
        'Upload Folder
        tmp = txtPrivateKeyUploadPostfix.Text.Trim
        If tmp.Length > 0 AndAlso tmp <> Globals.ACHInfo.ToUploadFolder Then
            Globals.ACHInfo.ToUploadFolder = tmp
            _Changed &= "Upload Folder" & vbCrLf
        Else
            txtPrivateKeyUploadPostfix.Text = Globals.ACHInfo.ToUploadFolder
        End If
        'Private Key PassCode
        tmp = txtPrivateKeyPassCode.Text.Trim
        ' An ordinal comparison, unlike the case-insensitive ones above, so a passcode that
        ' differs only in letter case still counts as a change.
        If tmp.Length > 0 AndAlso Not String.Equals(tmp, Globals.ACHInfo.ToPrivateKeyPassCode, System.StringComparison.Ordinal) Then
            Globals.ACHInfo.ToPrivateKeyPassCode = tmp
            _Changed &= "Private Key File Name" & vbCrLf
        Else
            ' Always blanked, so the passcode is never echoed back even when it was not accepted.
            txtPrivateKeyPassCode.Text = String.Empty
        End If
        ' Saves once, after all fields are processed, even when nothing changed. In that case
        ' lblChangedItems shows only the header line.
        Globals.ACHInfo.Save(FENRIZALib.FENRIZATime.Now())
        lblChangedItems.Text = _Changed
    End Sub

End Class
