Option Compare Text

Imports Telerik.Web.UI
Imports Telerik.Web.UI.GridExpandCollapseImages
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise
Imports FENRIZA.Excise.DBUtils
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.CSLib
Imports FENRIZALib
Imports FENRIZALib.StringUtils
Imports FENRIZALib.Conversion


Partial Class EditSettings

    Inherits ExcisePage

    ''' <summary>
    ''' Only employees whose rights include "AdminEditor" may stay; everyone else is redirected to
    ''' the home page that ExciseWebGlobal chooses. This check runs on every request, postbacks
    ''' included.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (IsEmployee() And ExciseWebGlobal.CurrentUser().Rights.CanAccess("AdminEditor")) Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        Else

            ' Grouping comparisons ignore case, so "Billing" and "billing" fall into one group.
            Me.RadGrid1.GroupingSettings.CaseSensitive = False


            ' When a last-added account ID is available, it is copied into the
            ' "LastAccountAddedID" setting and saved. When the ID is Nothing, that setting is left
            ' unchanged.
            Dim i As Nullable(Of Integer) = ExciseWebGlobal.RetrieveLastAccountAdded()
            If Not (i Is Nothing) Then

                Dim Setting As cSetting = Globals.Settings.GetSetting("LastAccountAddedID")
                Setting.SettingValue = System.Convert.ToString(i.Value)
                Setting.Save()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs for each grid item as it is created. The DataItem checks skip items that are created
    ''' without a bound data row.
    ''' </summary>
    Private Sub RadGrid1_ItemCreated(sender As Object, e As GridItemEventArgs) Handles RadGrid1.ItemCreated
        'Displays Settings grid for immediate edit of boolean values
        If TypeOf (e.Item) Is GridDataItem Then
            If e.Item.DataItem IsNot Nothing Then


                ' Each bound row is a DataRowView over the table that NeedDataSource assigns.
                Dim drv As DataRowView = DirectCast(e.Item.DataItem, DataRowView)
                Dim txt As TextBox = DirectCast(e.Item.FindControl("txtValueDisplay"), TextBox)
                Dim chk As CheckBox = DirectCast(e.Item.FindControl("chkValueDisplay"), CheckBox)
                ' The type name is lower-cased before comparison, so "Bool" and "BOOLEAN" both
                ' show the read-only checkbox instead of the text box.
                Dim datatype As String = GetString(drv("SettingDataType"), "").ToLower()
                Dim value As String = GetString(drv("SettingValue"), "")
                ' If the row template lacks either display control, the row is left exactly as the
                ' markup defines it.
                If Not txt Is Nothing AndAlso Not chk Is Nothing Then
                    If datatype = "bool" OrElse datatype = "boolean" Then
                        chk.Visible = True
                        chk.Checked = CBoolFromObj(value)
                        txt.Visible = False
                    Else
                        txt.Visible = True
                        chk.Visible = False
                    End If
                End If


            End If


        ElseIf TypeOf (e.Item) Is GridEditFormItem Then
            'Displays Settings grid as editable in an Editform for every column except boolean
            If e.Item.DataItem IsNot Nothing Then

                ' The edit form reads the same row columns to choose which single editor to show
                ' for the value.
                Dim drv As DataRowView = DirectCast(e.Item.DataItem, DataRowView)
                If Not e.Item.DataItem Is Nothing Then

                    Dim sDataType As String = GetString(drv("SettingDataType"), "")
                    Dim value As String = GetString(drv("SettingValue"), "")

                    Dim txt As TextBox = DirectCast(e.Item.FindControl("txtValue"), TextBox)
                    Dim chk As CheckBox = DirectCast(e.Item.FindControl("chkValue"), CheckBox)
                    Dim rnt As RadNumericTextBox = DirectCast(e.Item.FindControl("rntValue"), RadNumericTextBox)
                    Dim rdp As RadDatePicker = DirectCast(e.Item.FindControl("rdpValue"), RadDatePicker)
                    Dim lbl As Label = CType(e.Item.FindControl("lblLastModified"), Label)
                    Dim hprl As HyperLink = CType(e.Item.FindControl("hlAudit"), HyperLink)

                    ' If any of the six controls is absent, the method exits before any visibility
                    ' is changed.
                    If txt Is Nothing OrElse chk Is Nothing OrElse rnt Is Nothing OrElse rdp Is Nothing OrElse lbl Is Nothing _
                        OrElse hprl Is Nothing Then Exit Sub

                    ' hide unneeded controls
                    rdp.Visible = False
                    ' Every editor is hidden first, so exactly one is switched on by the branches
                    ' below.
                    rnt.Visible = False
                    chk.Visible = False
                    txt.Visible = False

                    ' The current raw URL is URL-encoded so that its own query string travels as
                    ' one prevpage parameter.
                    hprl.NavigateUrl = "~/admin/ViewAuditLog.aspx?table=tblSetting&rowid=" & drv("SettingID").ToString() &
                        "&prevpage=" & System.Web.HttpUtility.UrlEncode(Request.RawUrl)

                    ' "(Never)" stays when ModifyDate converts to a value no later than
                    ' DateTime.MinValue. Otherwise the label reads as date and time, then "by",
                    ' the user code, and the raw ModifyByUserId.
                    Dim sTime As String = "(Never)"
                    Dim dtLastMod As DateTime = CDateFromObj(drv("ModifyDate"))
                    If dtLastMod > DateTime.MinValue Then
                        sTime = dtLastMod.ToShortDateString() & " " & dtLastMod.ToShortTimeString()
                        sTime = sTime & " by " & DataLayer.GetUserCodeString(CIntFromObj(drv("ModifyByUserId")), "FENRIZA") & " : " &
                        GetString(drv("ModifyByUserId"), "")
                    End If
                    lbl.Text = sTime
                    ' display control relevant to field value
                    If sDataType.ToLower = "int32" OrElse
                    sDataType.ToLower = "int" OrElse
                    sDataType.ToLower = "int64" OrElse
                    sDataType.ToLower = "integer" OrElse
                    sDataType.ToLower = "long" OrElse
                    sDataType.ToLower = "double" OrElse
                    sDataType.ToLower = "decimal" OrElse
                    sDataType.ToLower = "money" Then
                        ' Numeric types are edited in the numeric box. The stored text goes
                        ' through Decimal to Double, so "12.5" with type "money" shows 12.5.
                        txt.Visible = False
                        rnt.Value = System.Convert.ToDouble(CDecFromObj(value))
                        ' "int32", "int", "int64" and "integer" contain "int" and show no
                        ' decimals. "long", "double", "decimal" and "money" keep the box's default
                        ' digits.
                        If sDataType.ToLower.Contains("int") Then
                            rnt.NumberFormat.DecimalDigits = 0
                        End If
                        rnt.Visible = True
                    ElseIf sDataType.ToLower = "boolean" OrElse sDataType.ToLower = "bool" Then
                        ' The checkbox reflects the stored text as converted by CBoolFromObj.
                        Dim tf As Boolean = CBoolFromObj(value)
                        txt.Visible = False
                        chk.Visible = True
                        chk.Checked = tf
                    ElseIf sDataType.ToLower = "date" OrElse sDataType.ToLower = "datetime" Then
                        ' A value that converts to DateTime.MinValue leaves the picker empty
                        ' rather than showing that date.
                        Dim d As DateTime = CDateFromObj(value)
                        rdp.Visible = True
                        txt.Visible = False
                        If d = DateTime.MinValue Then
                            rdp.SelectedDate = Nothing
                        Else
                            rdp.SelectedDate = d
                        End If
                    Else
                        ' Any other type name, including an empty one, falls back to the plain
                        ' text box.
                        rdp.Visible = False
                        rnt.Visible = False
                        chk.Visible = False
                        txt.Visible = True
                    End If
                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' Reloads all settings rows for the current settings group whenever the grid asks for data.
    ''' The WITH(NOLOCK) hint reads without waiting on row locks.
    ''' </summary>
    Private Sub RadGrid1_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        Dim SQL As String = "SELECT     SettingID, SettingCategory, SettingKey, SettingDescription, SettingValue, " &
            "DefaultValue, SettingDataType, ModifyByUserID, ModifyDate " &
        "fROM tblSetting WITH(NOLOCK) " &
        "WHERE SettingGroup = '" & FENRIZALib.StringUtils.EscapeSQL(Globals.SettingsGroup) & "'"

        ' Only the first table of the result set is bound.
        Dim ds As DataSet = DataLayer.DB.GetDataSet(SQL, False)

        RadGrid1.DataSource = ds.Tables(0)

    End Sub

    Private Sub RadGrid1_UpdateCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        If e.CommandName = "Update" OrElse e.CommandName = "UpdateEdited" Then
            If Not (e.Item Is Nothing) Then
                Dim item As GridEditableItem = DirectCast(e.Item, GridEditableItem)
                ' The setting ID comes from the grid's data keys, so "SettingID" must be among the
                ' table view's DataKeyNames.
                Dim SettingID As Integer = CInt(item.OwnerTableView.DataKeyValues(item.ItemIndex)("SettingID"))

                Dim txt As TextBox = DirectCast(e.Item.FindControl("txtValue"), TextBox)
                Dim chk As CheckBox = DirectCast(e.Item.FindControl("chkValue"), CheckBox)
                Dim rnt As RadNumericTextBox = DirectCast(e.Item.FindControl("rntValue"), RadNumericTextBox)
                Dim rdp As RadDatePicker = DirectCast(e.Item.FindControl("rdpValue"), RadDatePicker)

                ' Whichever editor ItemCreated made visible supplies the value, copied into txt so
                ' that one string is compared and saved. A checked box gives "True"; an empty
                ' numeric box or date picker gives an empty string, because a Nullable's ToString
                ' returns "" when it holds no value.
                If chk.Visible Then
                    txt.Text = chk.Checked.ToString()
                ElseIf rnt.Visible Then
                    txt.Text = rnt.Value.ToString()
                ElseIf rdp.Visible Then
                    txt.Text = rdp.SelectedDate.ToString()
                End If


                ' Saves only when the text differs from the stored value; the HTML-decoded text is
                ' what gets stored. The global load time is then set to the moment of this change.
                If Globals.Settings(SettingID).SettingValue <> txt.Text Then
                    Globals.Settings(SettingID).SettingValue = System.Web.HttpUtility.HtmlDecode(txt.Text)
                    Globals.Settings(SettingID).Save()
                    DataLayer.LastGlobalLoadTime = FENRIZATime.Now()
                End If


                ' Leaving the command uncancelled lets the grid finish its own update handling.
                e.Canceled = False

            End If

        End If


    End Sub

    ''' <summary>
    ''' Converts any object with Convert.ToString, where Nothing gives an empty string, then
    ''' HTML-encodes it. For example, "&lt;b&gt;" becomes "&amp;lt;b&amp;gt;".
    ''' </summary>
    Public Function EncodeString(ByVal text As Object) As String
        Dim cleanText As String = System.Convert.ToString(text)
        Return System.Web.HttpUtility.HtmlEncode(cleanText)
    End Function

End Class
