Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports FENRIZALib.StringUtils
Imports FENRIZALib.PDFUtils
Imports FENRIZALib
Imports System.Web.UI.WebControls

Public Module WebUtils


    Public Function GetFormFieldsCollection(ByVal pRequest As HttpRequest, Optional ByVal pbPDFTrim As Boolean = False) As FieldsCollection
        Dim rtn As New FieldsCollection
        For Each FieldName As String In pRequest.Form
            Dim TempFieldName As String = FieldName
            If pbPDFTrim Then TempFieldName = PdfFieldShortName(TempFieldName)
            ' pRequest.Form(FieldName) reads only the posted form, so a query-string value
            ' with the same name is ignored.
            rtn.Add(TempFieldName, FENRIZALib.StringUtils.GetString(pRequest.Form(FieldName), DBNullVals.ReturnEmptyString))
        Next
        Return rtn
    End Function

    Public Function GVColumn(ByVal psHeaderText As String, ByVal psFieldName As String) As BoundField
        Dim bf As New BoundField
        bf.HeaderText = psHeaderText
        bf.DataField = psFieldName
        bf.SortExpression = psFieldName
        Return bf
    End Function

    Public Sub OpenPopUp(ByVal opener As WebControls.WebControl, ByVal PagePath As String)
        Dim clntscript As String = String.Concat("window.open('", PagePath, "')")
        opener.Attributes.Add("onClick", clntscript)
    End Sub

    Public Sub OpenPopUp(ByVal opener As WebControls.WebControl, ByVal PagePath As String, ByVal windowName As String, ByVal width As Integer, ByVal height As Integer)
        ' Calls that use the same windowName reuse one browser window.
        windowName = windowName.Replace(" ", "_")
        ' The quote marks close and reopen the JavaScript string so the browser works out left
        ' and top at click time and centres the window. For example, width 400 gives
        ' "left='+((screen.width -400) / 2)+'".
        Dim attr As String = "width=" & width & "px,height=" & height & "px,left='+((screen.width -" & width & ") / 2)+',top='+ (screen.height - " & height & ") / 2+'"
        Dim clntscript As String = String.Concat("window.open('", PagePath, "','", windowName, "','", attr, "');return false;")
        opener.Attributes.Add("onClick", clntscript)
    End Sub

    Public Sub AddConfirmToControl(ByVal pControl As WebControls.WebControl, ByVal psMessage As String)
        pControl.Attributes.Add("onclick", "return confirm('" & EscapeJavascript(psMessage) & "');")
    End Sub

    Public Sub MakeControlDefaultOnReturn(ByVal pControl As WebControls.WebControl)
        ' Key code 13 is Enter. The control clicks itself, and return false stops the
        ' browser's default form submit.
        pControl.Attributes.Add("onkeydown", "if(event.which || event.keyCode){if ((event.which == 13) || (event.keyCode == 13)) {document.getElementById('" & pControl.ClientID & "').click();return false;}} else {return true}; ")
    End Sub

    Public Function EscapeJavascript(ByVal psIntText As String) As String
        ' Every backslash is doubled first, so literal backslash text such as "\r\n" and "\t"
        ' stays as typed. Real CR and LF characters are turned into \r and \n only at the end.
        Return psIntText.Replace("\", "\\").Replace("<!--", "").Replace("//-->", "").Replace("'-->", "").Replace("-->", "").Replace("""", "\""").Replace("'", "\'").Replace(">", "\>").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Public Function NewLineToLineBreak(ByVal psInText As String, Optional ByVal bNothingIfBlank As Boolean = False) As String
        Dim tempstring As String

        tempstring = ""
        ' With bNothingIfBlank set, Nothing or "" returns "". Only CRLF pairs are converted,
        ' and lone LF characters stay as they are.
        If psInText IsNot Nothing AndAlso (psInText <> "" Or bNothingIfBlank = False) Then
            ' The trim removes the trailing line break, so "a" & vbCrLf gives "a<br />".
            tempstring = psInText.Replace(vbCrLf, "<br />" & vbCrLf).Trim
        End If
        Return tempstring

    End Function

    ''' <summary>
    ''' This is a depth-first search with a case-insensitive ID match. A parent is checked
    ''' before its children, and the first match wins. A Nothing collection returns Nothing.
    ''' </summary>
    Public Function RecursiveFindControl(ByVal pLabelName As String, ByVal pControls As ControlCollection) As Control
        Dim rtn As Control = Nothing
        If pControls IsNot Nothing Then
            For Each ctrl As Control In pControls

                If String.Compare(ctrl.ID, pLabelName, True) = 0 Then
                    rtn = ctrl
                    Exit For
                Else
                    rtn = RecursiveFindControl(pLabelName, ctrl.Controls)
                    If rtn IsNot Nothing Then
                        Exit For
                    End If
                End If

            Next
        End If
        Return rtn
    End Function

    Public Sub DisableCaching(ByRef pResponse As System.Web.HttpResponse)
        pResponse.Cache.SetCacheability(HttpCacheability.NoCache)
        ' The expiry is one second in the past, so any copy is already stale.
        pResponse.Cache.SetExpires(Now.AddSeconds(-1))
        pResponse.Cache.SetNoStore()
        pResponse.AppendHeader("Pragma", "no-cache")
    End Sub

    ''' <summary>
    ''' Returns a gridview column matching the header text, if any.
    ''' </summary>
    ''' <param name="pGridView"></param>
    ''' <param name="psHeaderText">The header text to match.  The idea was to be able to access a gridview column by the header text instead of 
    '''   relying on column index which is more likely to change.  This of course assumes the header text does NOT change which is a matter of programmer discipline.</param>
    ''' <returns>A reference to a gridview column if a match is found; otherwise Nothing</returns>
    ''' <remarks></remarks>
    Public Function GetGridViewByHeaderText(ByVal pGridView As GridView, ByVal psHeaderText As String) As DataControlField
        ' The match is case-insensitive, and the first matching column is returned.
        psHeaderText = psHeaderText.ToLower
        For Each fld As DataControlField In pGridView.Columns
            If fld.HeaderText.ToLower = psHeaderText Then
                Return fld

            End If
        Next
        Return Nothing
    End Function

    Public Function GetGridViewCellIndexByColumnName(ByVal pGridView As GridView, ByVal psHeaderText As String) As Integer
        ' -1 means no column header matched.
        Dim rtn As Integer = -1
        psHeaderText = psHeaderText.ToLower
        For i As Integer = 0 To pGridView.Columns.Count - 1
            If pGridView.Columns.Item(i).HeaderText.ToLower = psHeaderText Then
                rtn = i
                Exit For
            End If
        Next
        Return rtn
    End Function

    '''' <summary>
    '''' Creates the onclick properties for a webcontrol so that client javascript validation is applied 
    '''' and the control is disabled in the browser to prevent the page from being submitted more than once
    '''' </summary>
    '''' <param name="pControl"></param>
    '''' <param name="psMessage"></param>
    '''' <param name="psAdditionalConfirmScript">Another javascript function to call to confirm.  Called to make sure it returns true before firing off the postback.</param>
    '''' <remarks></remarks>
    Public Sub DisableButtonOnClick(ByVal pControl As WebControl, Optional ByVal psMessage As String = "Please Wait...", Optional ByVal psAdditionalConfirmScript As String = "")
        Dim sb As New System.Text.StringBuilder
        ' The include is registered under the key GlobalScript, so calling this for several
        ' buttons on one page includes it once.
        pControl.Page.ClientScript.RegisterClientScriptInclude("GlobalScript", pControl.Page.ResolveUrl("~/js/global.js"))
        ' Validation runs first so that a failed validation returns false before the button is
        ' relabelled or disabled.
        sb.Append("if (typeof(Page_ClientValidate) == 'function') { ")
        sb.Append("if (Page_ClientValidate() == false) { return false; }} ")
        ' The extra script is inserted as a raw expression. When it is false, the click
        ' returns false and nothing is posted.
        If psAdditionalConfirmScript <> "" Then
            sb.Append("if (")
            sb.Append(psAdditionalConfirmScript)
            sb.Append(") {")
        End If
        sb.Append("this.value = '" & EscapeJavascript(psMessage) & "';")
        sb.Append("this.disabled = true;")
        sb.Append("DisableAllButtons(); ")
        ' A disabled button no longer submits by itself, so the postback is fired from script
        ' here.
        sb.Append(pControl.Page.ClientScript.GetPostBackEventReference(pControl, "")) 'need the  last parameter for some reason
        sb.Append(";")
        If psAdditionalConfirmScript <> "" Then
            sb.Append(" } else { return false; }")
        End If
        pControl.Attributes.Add("onclick", sb.ToString)
    End Sub


    Public Sub SetDDLValue(ByVal ddl As DropDownList, ByVal psValue As String)
        Dim li As ListItem = ddl.Items.FindByValue(psValue)
        If Not li Is Nothing Then
            ' An unknown value leaves the current selection unchanged.
            ddl.ClearSelection()
            ddl.SelectedIndex = ddl.Items.IndexOf(li)
        End If
    End Sub

    Public Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable, Optional ByVal psValueField As String = "Code", Optional ByVal psTextField As String = "Description")
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField ' "Description"
        pDropdowntoPopulate.DataValueField = psValueField ' "Code"
        pDropdowntoPopulate.DataBind()

    End Sub
End Module
