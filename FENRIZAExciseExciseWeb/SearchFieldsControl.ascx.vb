' Renders one labelled input row for each field of the query chosen by QueryID, and keeps the
' entered values in FieldValues, keyed by field name. BuildFieldItems picks each field's value and
' recreates the controls; the value comes from the stored entry, then the web-fill overrides, then
' DefaultFieldValues. ParseEntryTable reads posted controls back into FieldValues, using the field
' name embedded in each control ID. An edit or the search button runs parse and then build, and
' the button then raises DoSearch. PreRender builds the table once a query is set, and when no row
' is visible BuildFieldItems flags an auto search. Option Compare Text makes the string
' comparisons here case-insensitive.
Option Compare Text

Imports FENRIZALib
Imports Telerik.Web.UI.Calendar

Partial Public Class controls_SearchParameters
    Inherits ExciseWebControl

    Private _QueryId As Integer
    ''' <summary>
    ''' Set only by BuildFieldItems and exposed read-only through DoAutoSearch.
    ''' </summary>
    Private _DoAutoSearch As Boolean = False
    Private _AllowAutoSearch As Boolean = True
    ''' <summary>
    ''' Cleared on every load; PreRender builds the table only while this is False.
    ''' </summary>
    Private _bBuiltQueryItems As Boolean = False
    ''' <summary>
    ''' Starts True so the first BuildFieldItems fetches the query's fields; after that mFields is
    ''' reused until a different QueryID is assigned.
    ''' </summary>
    Private _bReloadFields As Boolean = True

    Public mFields As Remoting.cQueryFields
    Public ShowBox As Boolean = True
    Public FieldValues As FieldsCollection
    Public DefaultFieldValues As Collection

    Public Event DoSearch()

#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(FieldValues) Then FieldValues = New FieldsCollection
        If IsNothing(DefaultFieldValues) Then DefaultFieldValues = New Collection
        If Not IsPostBack Then [Shared].Web.WebUtils.MakeControlDefaultOnReturn(btnSearch)
        CollapseEnd.Text = "</div></div>"
        _bBuiltQueryItems = False
    End Sub


    Public Property AllowAutoSearch() As Boolean
        Get
            Return _AllowAutoSearch
        End Get
        Set(ByVal Value As Boolean)
            _AllowAutoSearch = Value
        End Set
    End Property

    ''' <summary>
    ''' Keys are field names; a key that is not present reads as an empty string.
    ''' </summary>
    Default Public Property DefaultFieldValue(ByVal sKey As String) As String
        Get
            If IsNothing(DefaultFieldValues) Then DefaultFieldValues = New Collection
            If DefaultFieldValues.Contains(sKey) Then
                Return DefaultFieldValues.Item(sKey).ToString
            Else
                Return String.Empty
            End If
        End Get
        Set(ByVal Value As String)
            If IsNothing(DefaultFieldValues) Then DefaultFieldValues = New Collection
            ' The existing entry is removed first because Collection.Add raises an error for a key
            ' that is already present.
            If DefaultFieldValues.Contains(sKey) Then DefaultFieldValues.Remove(sKey)
            DefaultFieldValues.Add(Value, sKey)
        End Set
    End Property

    Public Property QueryID() As Integer
        Get
            Return _QueryId
        End Get
        Set(ByVal Value As Integer)
            ' Parsed as (_QueryId = Value) = False, so the field list is reloaded only when a
            ' different ID is assigned; assigning the same ID keeps the cached mFields.
            If _QueryId = Value = False Then
                _bReloadFields = True
            End If
            _QueryId = Value

        End Set
    End Property

    Public Property SearchButtonText() As String
        Get
            Return btnSearch.Text
        End Get
        Set(ByVal Value As String)
            btnSearch.Text = Value
        End Set
    End Property

    Public ReadOnly Property DoAutoSearch() As Boolean
        Get
            Return _DoAutoSearch
        End Get
    End Property

    ''' <summary>
    ''' Posted control values are read into FieldValues, then controls and FieldValues are rebuilt
    ''' before DoSearch handlers run, so they read the values just computed.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ParseEntryTable(phEntryTable.Controls)
        BuildFieldItems()
        RaiseEvent DoSearch()
    End Sub

    Private Sub RadDatePicker1_SelectedDateChanged(sender As Object, e As SelectedDateChangedEventArgs) Handles RadDatePicker1.SelectedDateChanged
        EntriesChanged(sender, Nothing)
    End Sub

#End Region

    Public Sub BuildFieldItems(Optional ByVal bClearViewState As Boolean = False)
        ' Old controls are dropped first so each call leaves exactly one table in the placeholder.
        phEntryTable.Controls.Clear()
        Dim iVisibleCount As Integer = 0
        If _bReloadFields Then
            Dim dl = GetDataLayer()
            mFields = dl.Globals.Queries.Item(_QueryId).QueryFields
            _bReloadFields = False
        End If

        Dim oTable As New Table
        If IsNothing(FieldValues) Then FieldValues = New FieldsCollection

        For Each oField As Remoting.cQueryField In mFields
            Dim oTR As New System.Web.UI.WebControls.TableRow
            Dim oLeftCell As New System.Web.UI.WebControls.TableCell
            Dim oRightCell As New System.Web.UI.WebControls.TableCell

            Dim lbl As New System.Web.UI.WebControls.Label
            Dim sLabel As String = StringUtils.GetString(oField.FieldQuestion, "")
            Dim sFieldName = StringUtils.GetString(oField.FieldName, "")
            ' A field with no question gets "Enter <name>"; when both are empty the label stays
            ' empty and the text box built below is hidden.
            If sLabel = "" AndAlso sFieldName <> "" Then
                sLabel = "Enter " + oField.FieldName
            End If
            lbl.Text = sLabel
            oLeftCell.Controls.Add(lbl)

            Dim sValue As String = ""
            Dim dt As Date
            ' Date fields start at today's date, which any stored value, web-fill flag or default
            ' then replaces.
            Select Case oField.FieldType.ToLower.Trim
                Case "datetime", "date"
                    dt = FENRIZATime.Now
                    dt = dt.Date
                    sValue = dt.ToShortDateString
                Case Else
            End Select
            Dim oInputControl As System.Web.UI.Control = Nothing
            Dim ofValue As clsField
            ofValue = FieldValues.Item(oField.FieldName)
            If Not IsNothing(ofValue) Then
                sValue = ofValue.FieldValue
            Else
            End If

            ' The web-fill checks run in this order, so when several flags are set the later one
            ' wins: current date over user ID over transaction ID. They replace even a value the
            ' user typed.
            If oField.IsWebFillTransactionID Then
                If Not IsNothing(Session("PetitionerTID")) Then
                    sValue = StringUtils.GetString(Session("PetitionerTID"), "")
                End If
            End If

            If oField.IsWebFillUserID Then
                Dim oUser = CurrentUser()
                If Not IsNothing(oUser) Then
                    sValue = oUser.UserID.ToString
                End If
            End If

            If oField.IsWebFillCurrentDate Then
                dt = FENRIZATime.Now
                sValue = dt.ToShortDateString
            End If

            ' Defaults apply only when nothing earlier produced a value; a date field gets here
            ' only if its stored value is empty.
            If sValue = "" AndAlso Not IsNothing(DefaultFieldValues) Then
                If DefaultFieldValues.Contains(oField.FieldName) Then
                    sValue = DefaultFieldValue(oField.FieldName).ToString
                End If
            End If

            ' Writing the chosen value back keeps FieldValues equal to what the rebuilt controls
            ' show.
            If IsNothing(ofValue) Then
                FieldValues.Add(New clsField(oField.FieldName, sValue))
            Else
                ofValue.FieldValue = sValue
            End If

            Select Case oField.FieldType.ToLower.Trim
                Case "datetime", "date"
                    ' A new picker is created for every date field, so RadDatePicker1 ends up
                    ' referring to the last one built.
                    RadDatePicker1 = New Telerik.Web.UI.RadDatePicker
                    RadDatePicker1.Calendar.ShowRowHeaders = False
                    RadDatePicker1.Visible = True
                    RadDatePicker1.Skin = "Office2007"
                    ' ParseEntryTable takes the text after the first underscore as the field name,
                    ' e.g. "dtPicker12_Start_Date" gives "Start_Date".
                    RadDatePicker1.ID = "dtPicker" & oField.QueryFieldID & "_" + oField.FieldName
                    ' An empty value falls back to today's date so the picker is always given a
                    ' selected date.
                    If sValue.Length = 0 Then
                        dt = DateTime.Now
                        sValue = dt.ToShortDateString
                    End If
                    RadDatePicker1.SelectedDate = FENRIZALib.[Shared].ToNullableDate(FENRIZALib.Conversion.CDateFromObj(sValue))
                    oInputControl = RadDatePicker1
                    AddHandler RadDatePicker1.SelectedDateChanged, AddressOf RadDatePicker1_SelectedDateChanged
                Case Else
                    txtEntryBox = New System.Web.UI.WebControls.TextBox
                    ' Same ID layout as the date picker; the QueryFieldID before the underscore
                    ' keeps IDs distinct between fields.
                    txtEntryBox.ID = "txtEntry" & oField.QueryFieldID & "_" + oField.FieldName
                    If sFieldName = "" Then
                        txtEntryBox.Visible = False
                    Else
                        txtEntryBox.Visible = True
                    End If
                    txtEntryBox.Text = sValue
                    oInputControl = txtEntryBox
                    AddHandler txtEntryBox.TextChanged, AddressOf EntriesChanged
            End Select


            If Not IsNothing(oInputControl) Then
                oRightCell.Controls.Add(oInputControl)

                oTR.Cells.Add(oLeftCell)
                oTR.Cells.Add(oRightCell)

                ' Hidden rows are still added to the table but are not rendered, and they do not
                ' count toward iVisibleCount.
                If oField.IsWebHidden Then
                    oTR.Visible = False
                Else
                    iVisibleCount += 1
                End If

                oTable.Rows.Add(oTR)
            End If
        Next
        phEntryTable.Controls.Add(oTable)
        ' A query whose fields are all IsWebHidden, or that has no fields, leaves iVisibleCount at
        ' 0. With AllowAutoSearch on, DoAutoSearch then reports that the search can run without
        ' input, and the collapsible header is hidden.
        If iVisibleCount = 0 AndAlso AllowAutoSearch Then
            _DoAutoSearch = True
            CollapseStart.Visible = False
            Me.Visible = True
        Else
            _DoAutoSearch = False
            CollapseStart.Visible = True
            Me.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Reading before rebuilding keeps what was typed, since BuildFieldItems recreates every
    ''' control from FieldValues.
    ''' </summary>
    Protected Sub EntriesChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEntryBox.TextChanged
        ParseEntryTable(phEntryTable.Controls)
        BuildFieldItems()
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first, children before the control itself. Each date picker or
    ''' text box becomes a FieldValues entry named by the text after the first underscore of its ID.
    ''' For example, "txtEntry7_Amount" has length 16 with its underscore at position 10, so Right
    ''' keeps 6 characters, "Amount".
    ''' </summary>
    Private Sub ParseEntryTable(ByRef pCollection As System.Web.UI.ControlCollection)
        For Each oCntrl As System.Web.UI.Control In pCollection
            ParseEntryTable(oCntrl.Controls)
            If TypeOf oCntrl Is Telerik.Web.UI.RadDatePicker Then
                Dim oRadDate As Telerik.Web.UI.RadDatePicker
                oRadDate = CType(oCntrl, Telerik.Web.UI.RadDatePicker)
                Dim sName As String = ""
                sName = Right(oRadDate.ID, oRadDate.ID.Length - InStr(oRadDate.ID, "_"))
                Dim ofValue As clsField = FieldValues.Item(sName)
                If IsNothing(ofValue) Then
                    ofValue = New clsField
                Else
                    ' The old entry is removed and a fresh one is re-added, so each name ends with
                    ' a single entry holding the posted value.
                    FieldValues.Remove(ofValue)
                End If
                ofValue.FieldName = sName
                ofValue.FieldValue = StringUtils.GetString(oRadDate.SelectedDate, "")
                FieldValues.Add(ofValue)

            End If
            If TypeOf oCntrl Is System.Web.UI.WebControls.TextBox Then
                Dim oTextBox As System.Web.UI.WebControls.TextBox

                oTextBox = CType(oCntrl, System.Web.UI.WebControls.TextBox)
                Dim sName As String = ""

                sName = Right(oTextBox.ID, oTextBox.ID.Length - InStr(oTextBox.ID, "_"))

                Dim ofValue As clsField = FieldValues.Item(sName)
                If IsNothing(ofValue) Then
                    ofValue = New clsField
                Else
                    FieldValues.Remove(ofValue)
                End If
                ofValue.FieldName = sName
                ofValue.FieldValue = oTextBox.Text
                FieldValues.Add(ofValue)
            Else

            End If
        Next
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Nothing is built until a nonzero QueryID has been set.
        If _QueryId <> 0 AndAlso Not _bBuiltQueryItems Then
            BuildFieldItems()
        End If
    End Sub
End Class
