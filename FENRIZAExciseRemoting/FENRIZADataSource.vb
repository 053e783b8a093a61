''' <summary>
''' Extends SqlDataSource so that, at run time, its view runs work through an ExciseDataLayer rather
''' than the control's own connection handling. The owner supplies the connection string, the select
''' command and parameters, and a class name, and the view reads them on each call. Selects run the
''' owner's SQL, with an optional checked ORDER BY, through the data layer's database object and
''' raise the usual Selecting and Selected events. Inserts, updates and deletes create the named
''' item class by reflection, then load, fill, save or delete it.
''' </summary>
Public Class FENRIZADataSource
    Inherits System.Web.UI.WebControls.SqlDataSource


    ''' <summary>
    ''' Short class name inside FENRIZA.Excise.Remoting, for example "cSetting". Insert, update
    ''' and delete need it; select does not.
    ''' </summary>
    Protected _FENRIZAClassName As String = ""
    Property FENRIZAClassName() As String
        Get
            Return _FENRIZAClassName
        End Get
        Set(ByVal value As String)
            _FENRIZAClassName = value
        End Set

    End Property

    ''' <summary>
    ''' At run time wraps the base view in the custom view, passing the request context and its
    ''' session; at design time the base view is used unchanged.
    ''' </summary>
    Protected Overrides Function CreateDataSourceView(ByVal viewName As String) _
        As System.Web.UI.WebControls.SqlDataSourceView

        If Me.DesignMode Then Return MyBase.CreateDataSourceView(viewName)
        Return _
            New FENRIZADataSourceView(Me, viewName, Me.Context, MyBase.CreateDataSourceView(viewName), Context.Session)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        MyBase.Render(writer)
    End Sub

End Class

''' <summary>
''' Selects use the owner's SQL text, while insert, update and delete use an item class created by
''' name instead of the owner's commands.
''' </summary>
Public Class FENRIZADataSourceView
    Inherits System.Web.UI.WebControls.SqlDataSourceView
    Private originalView As System.Web.UI.DataSourceView
    Private session As System.Web.SessionState.HttpSessionState
    Private context As System.Web.HttpContext
    Private owner As FENRIZADataSource

    ''' <summary>
    ''' Filled by the OnSelected and OnSelecting overrides and read back by RaiseOnSelected and
    ''' GetCurrentSelectFilterExpression.
    ''' </summary>
    Dim lastSelectCommand As System.Data.Common.DbCommand
    Dim selectException As System.Exception
    Dim currentSelectParameters As System.Data.Common.DbParameterCollection


    Public Sub New _
        (ByVal owner As System.Web.UI.WebControls.SqlDataSource, ByVal name As String,
         ByVal context As System.Web.HttpContext, ByVal originalView As System.Web.UI.DataSourceView,
         ByVal session As System.Web.SessionState.HttpSessionState)
        MyBase.New(owner, name, context)
        ' TryCast gives Nothing for a plain SqlDataSource, and every member reads owner, so the
        ' owner must be a FENRIZADataSource.
        Me.owner = TryCast(owner, FENRIZADataSource)
        Me.originalView = originalView
        Me.session = session
        Me.context = context
    End Sub

    ''' <summary>
    ''' Looks first in the cache under DL_ plus the session ID (a session abc gives DL_abc), then in
    ''' application state, then builds one on the owner's connection string; with no HTTP context it
    ''' always builds a new one.
    ''' </summary>
    Protected Function GetDataLayer() As ExciseDataLayer
        Dim tDL As ExciseDataLayer = Nothing
        If Not System.Web.HttpContext.Current Is Nothing Then
            If Not System.Web.HttpContext.Current.Session Is Nothing Then
                Dim psCache As String = "DL_" & System.Web.HttpContext.Current.Session.SessionID
                tDL = CType(System.Web.HttpContext.Current.Cache(psCache), ExciseDataLayer)
            End If
            If tDL Is Nothing Then
                tDL = CType(System.Web.HttpContext.Current.Application("ExciseAppRemoteObject"), ExciseDataLayer)
            End If
        End If
        If tDL Is Nothing Then tDL = New ExciseDataLayer(False, owner.ConnectionString)

        Return tDL
    End Function

    ''' <summary>
    ''' Turns each ASP.NET parameter, evaluated against the current request and the owner, into a
    ''' provider parameter made by the data layer's database, copying name, value, direction and
    ''' size in collection order.
    ''' </summary>
    Private Sub InitializeParameters _
        (ByVal tDL As ExciseDataLayer, ByVal command As System.Data.Common.DbCommand,
         ByVal parameters As System.Web.UI.WebControls.ParameterCollection, ByVal exclusionList As System.Collections.IDictionary)
        Dim parameterValues As System.Collections.Specialized.IOrderedDictionary =
                parameters.GetValues(System.Web.HttpContext.Current, owner)
        For Each p As System.Web.UI.WebControls.Parameter In parameters
            Dim dbp As System.Data.Common.DbParameter = tDL.DataBase.CreateParameter
            dbp.ParameterName = p.Name
            dbp.Value = parameterValues(p.Name)
            dbp.Direction = p.Direction
            dbp.Size = p.Size
            command.Parameters.Add(dbp)
        Next
    End Sub

    ''' <summary>
    ''' Builds and parameterizes the command, lets Selecting handlers alter or cancel it, then runs
    ''' it in the owner's DataSourceMode; a cancelled select returns Nothing and raises no Selected
    ''' event.
    ''' </summary>
    Protected Overrides Function ExecuteSelect(ByVal arguments As System.Web.UI.DataSourceSelectArguments) As System.Collections.IEnumerable

        Dim tDL As ExciseDataLayer = GetDataLayer()

        Dim psSQL As String = owner.SelectCommand.ToString
        If arguments.SortExpression.Trim <> "" Then
            ' Only column names, optionally bracketed or qualified, each with ASC or DESC, may be sorted on.
            If Not System.Text.RegularExpressions.Regex.IsMatch(arguments.SortExpression.Trim,
                    "^(\[[^\]]+\]|\w+)(\.(\[[^\]]+\]|\w+))*(\s+(ASC|DESC))?(\s*,\s*(\[[^\]]+\]|\w+)(\.(\[[^\]]+\]|\w+))*(\s+(ASC|DESC))?)*$",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                Throw New ArgumentException("Invalid sort expression.", "arguments")
            End If
            ' A sort such as Name DESC, [t].Code passes and is appended as is, so the select text
            ' must not already end in its own ORDER BY.
            psSQL &= " OrDER BY " & arguments.SortExpression.Trim
        End If
        Dim lcCommand As System.Data.Common.DbCommand = tDL.DataBase.GetCommand(psSQL)

        If owner.SelectParameters.Count > 0 Then
            InitializeParameters(tDL, lcCommand, owner.SelectParameters, Nothing)
        End If

        Dim selectingArgs As New System.Web.UI.WebControls.SqlDataSourceSelectingEventArgs(lcCommand, arguments)
        ' Through the override below, this also saves the command's parameters for
        ' GetCurrentSelectFilterExpression.
        OnSelecting(selectingArgs)
        If selectingArgs.Cancel Then Return Nothing

        If owner.DataSourceMode = System.Web.UI.WebControls.SqlDataSourceMode.DataSet Then
            ' Returns a reader over the filled DataSet; Selected reports the first table's row
            ' count, or 0 when no table came back.
            Dim ds As DataSet = tDL.DataBase.GetDataSet(lcCommand, False)
            OnSelected(New System.Web.UI.WebControls.SqlDataSourceStatusEventArgs(lcCommand,
                    If(ds.Tables.Count > 0, ds.Tables(0).Rows.Count, 0), Nothing))
            Return ds.CreateDataReader()
        Else
            Dim reader As System.Collections.IEnumerable = tDL.DataBase.GetDataReader(lcCommand)
            ' No rows have been read yet at this point, so 0 is reported.
            OnSelected(New System.Web.UI.WebControls.SqlDataSourceStatusEventArgs(lcCommand, 0, Nothing))
            Return reader
        End If
    End Function

    ''' <summary>
    ''' Re-raises Selected with a given row count and the saved command and exception, calling the
    ''' base method so the saved fields stay as they are.
    ''' </summary>
    Private Sub RaiseOnSelected(ByVal rowCount As Integer)
        Dim e As New System.Web.UI.WebControls.SqlDataSourceStatusEventArgs( _
                Me.lastSelectCommand, rowCount, Me.selectException)
        MyBase.OnSelected(e)
    End Sub

    Protected Overrides Sub OnSelected(ByVal e As System.Web.UI.WebControls.SqlDataSourceStatusEventArgs)
        Me.lastSelectCommand = e.Command
        Me.selectException = e.Exception
        MyBase.OnSelected(e)
    End Sub

    ''' <summary>
    ''' Saves the parameters of the command about to run; GetCurrentSelectFilterExpression depends
    ''' on this having happened first.
    ''' </summary>
    Protected Overrides Sub OnSelecting(ByVal e As System.Web.UI.WebControls.SqlDataSourceSelectingEventArgs)
        Me.currentSelectParameters = e.Command.Parameters
        MyBase.OnSelecting(e)
    End Sub

    ''' <summary>
    ''' Handles DataSource Deleting.
    ''' </summary>
    Protected Overrides Function ExecuteDelete _
        (ByVal keys As System.Collections.IDictionary, ByVal oldValues As System.Collections.IDictionary) As Integer

        ' Deletes only when the key loads a row (ID above 0) and then returns 1, otherwise 0; the
        ' item is disposed either way.
        Dim tDL As ExciseDataLayer = GetDataLayer()

        If tDL Is Nothing Then Return 0

        ' Unlike select, a blank class name stops here before any database work.
        If owner.FENRIZAClassName.Trim = "" Then
            Throw New System.ApplicationException(
                "To use Deletion with FENRIZADataSources you must set the FENRIZAClassName Property, ie FENRIZAClassName=""cSetting""")
        End If

        Dim row As SharedRemoting.FENRIZABaseClassItem = _
            DirectCast(CreateClassByName(owner.FENRIZAClassName, tDL), SharedRemoting.FENRIZABaseClassItem)
        Dim lnRetVal As Integer = 0
        ' The key is read under the item's IDFieldName, so the bound control's key names must use
        ' that column, and the value must convert to Integer.
        row.Load(CInt(keys(row.IDFieldName)))
        If row.ID > 0 Then
            row.Delete(True)
            lnRetVal = 1
        End If
        row.Dispose()

        Return lnRetVal
    End Function

    ''' <summary>
    ''' Handles DataSource Updating.
    ''' </summary>
    Protected Overrides Function ExecuteUpdate _
        (ByVal keys As System.Collections.IDictionary, ByVal values As System.Collections.IDictionary,
         ByVal oldValues As System.Collections.IDictionary) As Integer

        ' Loads by key, writes every bound value by field name and returns what Save returns; when
        ' no row loads, nothing is saved and 0 is returned.
        Dim tDL As ExciseDataLayer = GetDataLayer()

        If tDL Is Nothing Then Return False

        If owner.FENRIZAClassName.Trim = "" Then
            Throw New System.ApplicationException(
                "To use Updating with FENRIZADataSources you must set the FENRIZAClassName Property, ie FENRIZAClassName=""cSetting""")
        End If

        Dim row As SharedRemoting.FENRIZABaseClassItem = _
            DirectCast(CreateClassByName(owner.FENRIZAClassName, tDL), SharedRemoting.FENRIZABaseClassItem)
        Dim lnRetVal As Integer = 0
        row.Load(CInt(keys(row.IDFieldName)))
        If row.ID > 0 Then

            For Each de As System.Collections.DictionaryEntry In values
                row.FieldByName(de.Key) = de.Value
            Next

            lnRetVal = row.Save()
        End If
        row.Dispose()

        Return lnRetVal
    End Function

#Region "CreateClassByName Template"
    ''' <summary>
    ''' The name is prefixed with FENRIZA.Excise.Remoting and matched case-insensitively in
    ''' this assembly only. The class needs a public constructor taking (database, globals), as
    ''' cSubReturn has.
    ''' </summary>
    Public Function CreateClassByName(ByVal psName As String, ByVal tDL As ExciseDataLayer) As Object
        Dim x As Object = Nothing
        Dim testArgs() As Object = {tDL.DataBase, tDL.Globals}
        Try

            ' Nothing from CreateInstance becomes a TypeLoadException, so a missing type takes the
            ' same error path as a failing constructor.
            x = Me.GetType().Assembly.CreateInstance("FENRIZA.Excise.Remoting." & psName, True,
                    System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public, Nothing,
                    testArgs, System.Globalization.CultureInfo.CurrentCulture, Nothing)
            If x Is Nothing Then Throw New TypeLoadException("Type not found.")
            Return x

        Catch e As Exception
            ' Each failure is rethrown as ArgumentException naming psName, with the original
            ' exception kept as InnerException.
            Throw _
                New ArgumentException(
                    "Check your FENRIZAClassName Property on the datasource, Could not create class """ & psName &
                    """ by Name : " & e.Message, "psName", e)
        End Try
    End Function

#End Region

    Protected Overrides Function ExecuteInsert(ByVal values As System.Collections.IDictionary) As Integer
        ' Fills a new, unloaded item from the bound values and returns Save's result; fields
        ' absent from values keep the item's defaults.
        Dim tDL As ExciseDataLayer = GetDataLayer()

        If tDL Is Nothing Then Return False

        If owner.FENRIZAClassName.Trim = "" Then
            Throw _
                New System.ApplicationException(
                    "To use Inserting with FENRIZADataSources you must set the FENRIZAClassName Property, ie FENRIZAClassName=""cSetting""")
        End If

        Dim row As SharedRemoting.FENRIZABaseClassItem = _
            DirectCast(CreateClassByName(owner.FENRIZAClassName, tDL), SharedRemoting.FENRIZABaseClassItem)
        Dim lnRetVal As Integer = -1

        For Each de As System.Collections.DictionaryEntry In values
            row.FieldByName(de.Key) = de.Value
        Next
        lnRetVal = row.Save()
        row.Dispose()

        Return lnRetVal
    End Function

    ''' <summary>
    ''' Copies each evaluated parameter value into the DataRow column of the same name and skips
    ''' Nothing values; values and parameters are paired by index and evaluated against the stored
    ''' context.
    ''' </summary>
    Private Sub ExtractCommandParametersToDataRow _
        (ByVal parameters As System.Web.UI.WebControls.ParameterCollection, ByVal row As DataRow)

        Dim parameterValues As System.Collections.Specialized.IOrderedDictionary =
                parameters.GetValues(context, owner)

        For lnx As Integer = 0 To parameters.Count - 1
            If parameterValues(lnx) Is Nothing Then Continue For
            row(parameters(lnx).Name) = parameterValues(lnx)
        Next

    End Sub

    ''' <summary>
    ''' Changes the format of strings and DateTime values so they can be used
    ''' as literals in a query expression.
    ''' </summary>
    Private Function FormatValue(ByVal value As Object) As String
        ' Strings are quoted with inner quotes doubled, so it's becomes 'it''s'; DateTime uses the
        ' invariant culture so the text does not vary with the server culture.
        Dim text As String = TryCast(value, String)
        If text IsNot Nothing Then
            Return "'" & text.Replace("'", "''") & "'"
        End If
        If TypeOf value Is DateTime Then
            Dim dateValue As DateTime = CDate(value)
            Return "'" & dateValue.ToString(System.Globalization.CultureInfo.InvariantCulture) & "'"
        End If
        Return value.ToString()
    End Function

    ''' <summary>
    ''' Extracts WHERE-clause filters from the specified key object, and
    ''' changes the format of the values to conform to what is expected by
    ''' an expression tree.
    ''' </summary>
    Private Function SelectRecordString(ByVal keys As System.Collections.IEnumerable) As String
        ' Joins one condition per entry with AND, in enumeration order: {ID: 5, Code: Nothing}
        ' gives ID = 5 AND Code Is Null.
        Dim tRet As String = String.Empty
        For Each de As System.Collections.DictionaryEntry In keys
            If tRet <> String.Empty Then tRet &= " AND "
            If Not de.Value Is Nothing Then
                tRet &= (de.Key.ToString & " = " & FormatValue(de.Value))
            Else
                tRet &= (de.Key.ToString & " Is Null")
            End If
        Next
        Return tRet
    End Function


    Private Function GetCurrentSelectFilterExpression() As String
        ' Takes the text after the first WHERE, found case-insensitively, and swaps each saved
        ' parameter name for its formatted value: WHERE AccountID = @AccountID with @AccountID set
        ' to 7 gives AccountID = 7. No WHERE gives an empty string.
        Dim startIndex As Integer = Me.owner.SelectCommand.IndexOf("WHERE", StringComparison.InvariantCultureIgnoreCase)
        If (startIndex = -1) Then
            Return String.Empty
        End If
        Dim filter As String = Me.owner.SelectCommand.Substring((startIndex + "WHERE".Length))
        For Each p As System.Data.Common.DbParameter In Me.currentSelectParameters
            filter = filter.Replace(p.ParameterName, Me.FormatValue(p.Value))
        Next p
        Return filter
    End Function

    ''' <summary>
    ''' Compares index by index up to candidateKey's length using rowKey's Equals, so {1, A, 9}
    ''' matches {1, A}; rowKey must be at least as long.
    ''' </summary>
    Private Shared Function CompareRowKeys(ByVal rowKey As Object(), ByVal candidateKey As Object()) As Boolean
        Dim result As Boolean = True
        For i As Integer = 0 To candidateKey.Length - 1
            If Not rowKey(i).Equals(candidateKey(i)) Then
                result = False
                Exit For
            End If
        Next i
        Return result
    End Function

End Class
