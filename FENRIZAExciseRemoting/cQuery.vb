' Holds one stored SQL query and its child parameter fields, and runs that query against the
' database. RunQuery copies caller values into the field collection and turns the WHERE criterion
' of each optional field left blank or "*" into 1=1. It then adds % wildcards per field, binds the
' remaining values as command parameters, times the database call and writes a history row. The
' field collection loads lazily from tblQueryField by QueryID, so QueryID must be set before
' fields are read. cQueryFields holds those rows and offers name lookup plus counts that split
' real parameters from subreport entries.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Diagnostics
Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' One tblQuery row; the ChildTable attribute on QueryFields ties it to its tblQueryField rows
''' through QueryID.
''' </summary>
<FENRIZATableInfo("tblQuery",
              "List of Queries Used for Various Searches, lists, and the like, tblQueryField is a child",
              FENRIZATableInfo.eClassType.Data,
              FENRIZATableInfo.eCollectionOrItem.Item,
              ExcludeAudit:=False,
              ExcludeModify:=False,
              SingleClassName:="cQuery",
              CollectionClassName:="cQueries",
              HasGlobalPointer:=True,
              IsSettingsClass:=False)>
<Serializable()>
Public Class cQuery
  Inherits ExciseBaseDataItem

  ''' <summary>
  ''' Stays Nothing until QueryFields is first read, which creates it once.
  ''' </summary>
  Private _QueryFields As cQueryFields = Nothing
  <ChildTable("tblQueryField", "QueryID", AutoLoad:=True, AutoSave:=True)>
  Public ReadOnly Property QueryFields() As cQueryFields
    Get
      If _QueryFields Is Nothing Then _QueryFields = New cQueryFields(_DB, GlobalClass)
      ' Loads only for a saved query (QueryID above 0) and only while the collection is empty, so
      ' a query with no field rows tries the load again on each access.
      If QueryID > 0 AndAlso
         _QueryFields.Count = 0 Then
        ' Set before loading so GetFieldByFieldName can name this query's ID in its not-found
        ' warning.
        _QueryFields.ParentItem = Me
        _QueryFields.LoadByQueryID(QueryID)
      End If
      Return _QueryFields
    End Get
  End Property

  ''' <summary>
  ''' Copies each supplied value onto the query field with the same name and then runs the query.
  ''' The values stay on the fields after the call. A null pFields runs with the values already
  ''' held.
  ''' </summary>
  Public Function RunQuery(pFields As FieldsCollection, psSource As String) As DataSet
    If pFields IsNot Nothing Then
      For Each clsField As clsField In pFields
        ' A name that matches no field is skipped here; the lookup itself logs a warning for it.
        Dim field As cQueryField = QueryFields.GetFieldByFieldName(clsField.FieldName)
        If field IsNot Nothing Then
          field.FieldValue = clsField.FieldValue
        End If
      Next
    End If

    Return RunQuery(psSource)
  End Function

  ''' <summary>
  ''' Builds the SQL for the current field values, runs it and returns the result set. A required
  ''' field that is blank or "*" throws FieldRequiredException before any database call. The
  ''' wildcard step rewrites FieldValue in place, and the new value stays after the call.
  ''' </summary>
  Public Function RunQuery(psSource As String) As DataSet
    Dim pSQL As String = QueryText
    For Each query As cQueryField In QueryFields
      ' Subreport entries are not SQL parameters, so they skip both criterion removal and wildcard
      ' decoration.
      If query.FieldType.ToLower <> "subreport" Then
        ' Blank means empty after trimming; "*" is treated the same way, as "no filter".
        If StringUtils.GetString(query.FieldValue, "") = "*" Or
           StringUtils.GetString(query.FieldValue, "").Trim = String.Empty Then
          If query.Required Then
            Throw New FieldRequiredException(query.FieldQuestion & " is a required field and cannot be left blank.", query.FieldQuestion, Nothing)
          Else
            'this field has wildcard, so remove it from where clause, in a overly simplified way
            'find @fieldname
            Dim nParamIndex As Integer = FindParameter(QueryText, query.FieldName)
            ' An index of 0 counts as not found. When no operator precedes the parameter, the
            ' criterion is left in the SQL unchanged.
            Dim nOperatorIndex As Integer = If(nParamIndex > 0, FindOperatorStart(QueryText, nParamIndex), -1)
            'look backwards from the comparison operator and remove from there
            If nOperatorIndex > 0 Then
              ' Walks backwards from the character before the comparison operator ("=", "<>",
              ' "LIKE" and the like). It finds the column name before it, and stops at the first
              ' space before that name. For
              ' "WHERE Name = @Name" the scan stops at index 5. The text cut out is then "Name =
              ' @Name" (start 6, length 13 + 4 - 5 = 12), which becomes "WHERE 1=1".
              Dim lFoundequals As Boolean = True
              Dim lFoundFirstSpaceAfterEqual As Boolean = False
              Dim lFoundStartOfField As Boolean = False
              Dim lParsinIndex As Integer = nParamIndex
              ' Positions come from QueryText, while pSQL may already differ from it after earlier
              ' removals, so the result is applied by text search rather than by index.
              For lParsinIndex = nOperatorIndex - 1 To 0 Step -1
                Debug.Assert(lParsinIndex >= 0)
                Dim pszSingleLook As String = QueryText.Substring(lParsinIndex, 1)
                If pszSingleLook = "=" Then
                  lFoundequals = True
                ElseIf lFoundequals Then
                  If pszSingleLook = " " Then
                    If Not lFoundFirstSpaceAfterEqual Then
                      lFoundFirstSpaceAfterEqual = True
                      If lFoundStartOfField Then
                        Exit For
                      End If
                    Else
                      If lFoundStartOfField Then
                        Exit For
                      End If
                    End If
                  Else
                    If Not lFoundStartOfField Then
                      lFoundStartOfField = True
                    End If
                  End If
                End If
              Next

              'ok, replace the critera with 1=1
              Dim pszReplace As String = QueryText.Substring(lParsinIndex + 1, nParamIndex + query.FieldName.Length - lParsinIndex)
              ' Replace changes every occurrence of this exact text in pSQL, so an identical
              ' criterion elsewhere in the query also becomes 1=1.
              pSQL = pSQL.Replace(pszReplace, "1=1")
            End If
          End If
        End If
        ' Decoration runs after the blank check, so that check sees the value as entered. For
        ' "Smi", StartsWith gives "Smi%" and Contains gives "%Smi%".
        Select Case query.WildCardSearchE
          Case eWildCardSearch.Contains
            query.FieldValue = "%" & StringUtils.GetString(query.FieldValue, "") & "%"
          Case eWildCardSearch.EndsWith
            query.FieldValue = "%" & StringUtils.GetString(query.FieldValue, "")
          Case eWildCardSearch.StartsWith
            query.FieldValue = StringUtils.GetString(query.FieldValue, "") & "%"
          Case eWildCardSearch.None
            'nuttin
        End Select
      End If
    Next

    ' Only the rewritten SQL is sent; QueryText itself is left unchanged.
    Dim cmd As DbCommand = _DB.GetCommand(pSQL)
    For Each oField As cQueryField In QueryFields
      ' A parameter is added only when the value, as it stands after decoration, is neither "*"
      ' nor blank. The text is converted to the type named by FieldType and bound with
      ' FieldDBType.
      If StringUtils.GetString(oField.FieldValue, "") <> "*" And StringUtils.GetString(oField.FieldValue, "").Trim() <> String.Empty Then
        cmd.Parameters.Add(_DB.Param(oField.FieldName, FENRIZALib.Conversion.StringToTypedObject(oField.FieldType, oField.FieldValue), oField.FieldDBType))
      End If
    Next
    'Run The Query, though count the run time
    Dim timer As New Stopwatch()
    ' Only the database call is timed, not the SQL building or the history logging.
    timer.Start()

    Dim ds As DataSet = _DB.GetDataSet(cmd, False)
    timer.Stop()

    'save a record of the run with time
    Try
      ' Logging the run is best effort. Any failure here becomes a warning, and the result set is
      ' still returned.
      Dim history As New cQueryHistory(_DB)
      history.QueryID = ID
      history.LoginHistoryId = Me._DB.CurrentUser.LoginHistoryID
      ' Source is cut to its first 255 characters.
      history.Source = Left(psSource, 255)
      Dim sb As New Text.StringBuilder
      For Each oField As cQueryField In QueryFields
        If sb.Length > 0 Then sb.Append(",")
        ' Each entry is written as Name="value" with embedded quotes doubled, so value O"Neil
        ' gives Name="O""Neil". The values recorded are the decorated ones.
        sb.Append($"{oField.FieldName}=""{StringUtils.GetString(oField.FieldValue, "").Replace("""", """""")}""")
      Next
      history.Parameters = sb.ToString
      history.QueryTime = CInt(timer.ElapsedMilliseconds)
      history.Save()
      history.Dispose()
    Catch ex As Exception
      GlobalClass.LogMessage("Failure logging Query Run: " & ex.Message, ex, TraceEventType.Warning)
    End Try

    Return ds
  End Function

  ''' <summary>
  ''' Clears every non-subreport field to no value with the AnsiString type. For each subreport
  ''' field, it finds the query whose key is that field's name, within this query's QueryType, and
  ''' clears that query's fields too. Returns True whenever it finishes.
  ''' </summary>
  Public Function ClearQueryFieldValues() As Boolean
    For Each oField As cQueryField In QueryFields
      With oField
        If oField.FieldType.ToLower = "subreport" Then
          Dim oQuery As cQuery = GlobalClass.Queries.GetByQueryKey(oField.FieldName, Me.QueryType)
          If oQuery IsNot Nothing Then
            oQuery.ClearQueryFieldValues()
          End If
        Else
          .FieldValue = Nothing
          .FieldDBType = DbType.AnsiString
        End If
      End With
    Next
    Return True
  End Function

  ''' <summary>
  ''' Case-insensitive match on the name. Unlike cQueryFields.GetFieldByFieldName, it neither trims
  ''' names nor logs a warning when nothing matches.
  ''' </summary>
  Public Function GetQueryField(psFieldName As String) As cQueryField
    For Each oField As cQueryField In QueryFields
      If oField.FieldName.ToLower = psFieldName.ToLower Then
        Return oField
      End If
    Next
    Return Nothing
  End Function

  Private Shared Function FindParameter(psSQL As String, psFieldName As String) As Integer
    Dim nIndex As Integer = psSQL.IndexOf("@" & psFieldName)
    While nIndex >= 0
      Dim nEnd As Integer = nIndex + psFieldName.Length + 1
      If nEnd >= psSQL.Length OrElse Not (Char.IsLetterOrDigit(psSQL(nEnd)) OrElse psSQL(nEnd) = "_"c) Then Return nIndex
      nIndex = psSQL.IndexOf("@" & psFieldName, nEnd)
    End While
    Return nIndex
  End Function

  Private Shared Function FindOperatorStart(psSQL As String, pnParamIndex As Integer) As Integer
    Dim pszBefore As String = psSQL.Substring(0, pnParamIndex).TrimEnd()
    Dim nStart As Integer = pszBefore.Length
    While nStart > 0 AndAlso "=<>!".IndexOf(pszBefore(nStart - 1)) >= 0
      nStart -= 1
    End While
    ' Checked only when no symbol operator was found. For "WHERE Name NOT LIKE @Name", LIKE starts
    ' at 15, and the preceding NOT moves the result to 11.
    If nStart = pszBefore.Length AndAlso pszBefore.EndsWith(" LIKE", StringComparison.OrdinalIgnoreCase) Then
      nStart -= 4
      Dim pszRest As String = pszBefore.Substring(0, nStart).TrimEnd()
      If pszRest.EndsWith(" NOT", StringComparison.OrdinalIgnoreCase) Then nStart = pszRest.Length - 3
    End If
    ' -1 means no recognised operator precedes the parameter. The index also holds in psSQL,
    ' because pszBefore is a prefix of it trimmed only at the end.
    Return If(nStart = pszBefore.Length, -1, nStart)
  End Function


#Region " Automapped Properties "


  ''' <summary>
  ''' Backing field shared by both ID and QueryID.
  ''' </summary>
  Private _QueryID As Integer = 0
  Private _QueryKey As String = String.Empty
  Private _Description As String = String.Empty
  Private _QueryType As String = String.Empty
  Private _MembershipGroup As String = String.Empty
  Private _QueryText As String = String.Empty
  Private _QueryGroup As String = String.Empty
  Private _QueryGroupOrder As Integer = 0
  Private _QueryLayout As String = String.Empty
  Private _ColumnControl As String = String.Empty
  Private _CreateByUserID As Integer = 0
  ''' <summary>
  ''' Nothing for a Date is Date.MinValue, which stays until a value is loaded or set.
  ''' </summary>
  Private _CreateDate As Date = Nothing
  Private _ModifyByUserID As Integer = 0
  Private _ModifyDate As Date = Nothing

  Sub New()
    MyBase.New
  End Sub

  Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

  <Bindable(False)>
  <ListBindable(False)>
  Public Overridable ReadOnly Property ParentQueries() As cQueries
    Get
      ' DirectCast throws if the parent collection is of another type, and gives Nothing when
      ' there is no parent.
      Return DirectCast(ParentCollection, cQueries)
    End Get
  End Property

  ''' <summary>
  ''' Default ID Property
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      Return _QueryID
    End Get
    Set(value As Integer)
      ' Writes the key without calling ValueChanged, unlike the QueryID setter, so a change made
      ' through ID is not reported.
      _QueryID = value
    End Set
  End Property
  ''' <summary>
  ''' Primary Key for the Query Table, Used by tblQueryField too
  ''' </summary>
  <DBColumn(False, DbType.Int32, PrimaryKey:=True,
            Description:="Primary Key for the Query Table, Used by tblQueryField too", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryID")>
  Public Property QueryID() As Integer
    Get
      Return _QueryID
    End Get
    Set(value As Integer)
      If _QueryID <> value Then
        ' ValueChanged receives the old and new values before the field is updated, and only when
        ' they differ.
        ValueChanged(NameOf(QueryID), _QueryID, value)
        _QueryID = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' English Key for the Query
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="English Key for the Query", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="QueryKey")>
  Public Property QueryKey() As String
    Get
      Return _QueryKey
    End Get
    Set(value As String)
      If _QueryKey <> value Then
        ' The limit is checked before trimming, so a 33-character value with a trailing space is
        ' rejected even though it would store as 32. ValueChanged also receives the untrimmed
        ' value.
        If value.Length > 32 Then
          Throw New MaxLengthExceededException(value, 32, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(QueryKey), _QueryKey, value)
        _QueryKey = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' A descriptive line of text for the item
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="A descriptive line of text for the item", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
  Public Property Description() As String
    Get
      Return _Description
    End Get
    Set(value As String)
      If _Description <> value Then
        ' Same rule as QueryKey, with a 255-character limit.
        If value.Length > 255 Then
          Throw New MaxLengthExceededException(value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(Description), _Description, value)
        _Description = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' The type or context of the query
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="The type or context of the query", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="QueryType")>
  Public Property QueryType() As String
    Get
      Return _QueryType
    End Get
    Set(value As String)
      If _QueryType <> value Then
        ' Same rule as QueryKey, with a 50-character limit. ClearQueryFieldValues also uses this
        ' value to find subreport queries.
        If value.Length > 50 Then
          Throw New MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(QueryType), _QueryType, value)
        _QueryType = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' comma delimited field of MembershipID allowed to view query
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="comma delimited field of MembershipID allowed to view query", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="MembershipGroup")>
  Public Property MembershipGroup() As String
    Get
      Return _MembershipGroup
    End Get
    Set(value As String)
      If _MembershipGroup <> value Then
        ' Same rule as QueryKey, with a 50-character limit.
        If value.Length > 50 Then
          Throw New MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(MembershipGroup), _MembershipGroup, value)
        _MembershipGroup = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' The Actual SQL for the Query
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="The Actual SQL for the Query", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="QueryText")>
  Public Property QueryText() As String
    Get
      Return _QueryText
    End Get
    Set(value As String)
      ' No length check, in line with MaxLength -1 on the column attribute; the stored text is
      ' trimmed.
      If _QueryText <> value Then
        ValueChanged(NameOf(QueryText), _QueryText, value)
        _QueryText = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' Arbitrary Query Grouping, mainly for doing a group of reports into one PDF file, CSV list
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="Arbitrary Query Grouping, mainly for doing a group of reports into one PDF file, CSV list", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="QueryGroup")>
  Public Property QueryGroup() As String
    Get
      Return _QueryGroup
    End Get
    Set(value As String)
      If _QueryGroup <> value Then
        ' Same rule as QueryKey, with a 50-character limit.
        If value.Length > 50 Then
          Throw New MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(QueryGroup), _QueryGroup, value)
        _QueryGroup = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' Order of Which Report to Display in a Query Group, lower value shows first
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False,
            Description:="Order of Which Report to Display in a Query Group, lower value shows first", MaxLength:=4, DefaultValue:="((9999))", NativeType:="int", ColumnName:="QueryGroupOrder")>
  Public Property QueryGroupOrder() As Integer
    Get
      Return _QueryGroupOrder
    End Get
    Set(value As Integer)
      If _QueryGroupOrder <> value Then
        ValueChanged(NameOf(QueryGroupOrder), _QueryGroupOrder, value)
        _QueryGroupOrder = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' Holds Layout Information for the Query
  ''' </summary>
  <DBColumn(True, DbType.Xml, PrimaryKey:=False,
            Description:="Holds Layout Information for the Query", MaxLength:=-1, DefaultValue:="", NativeType:="xml", ColumnName:="QueryLayout")>
  Public Property QueryLayout() As String
    Get
      Return _QueryLayout
    End Get
    Set(value As String)
      If _QueryLayout <> value Then
        ValueChanged(NameOf(QueryLayout), _QueryLayout, value)
        ' Stored as given, without trimming, unlike the string properties above.
        _QueryLayout = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' CSV seperated Column Control Variables for Client Side manipulation of Column Cells, ie In format such as:Column Name=userid,Column2=accountid  -  for lookup translation use Status=Lookup:accountstatus
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False,
            Description:="CSV seperated Column Control Variables for Client Side manipulation of Column Cells, ie In format such as:Column Name=userid,Column2=accountid  -  for lookup translation use Status=Lookup:accountstatus", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="ColumnControl")>
  Public Property ColumnControl() As String
    Get
      Return _ColumnControl
    End Get
    Set(value As String)
      If _ColumnControl <> value Then
        ' Same rule as QueryKey, with a 255-character limit.
        If value.Length > 255 Then
          Throw New MaxLengthExceededException(value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged(NameOf(ColumnControl), _ColumnControl, value)
        _ColumnControl = value.Trim
      End If
    End Set
  End Property
  ''' <summary>
  ''' User ID that created this record
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False,
            Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
  Public Property CreateByUserID() As Integer
    Get
      Return _CreateByUserID
    End Get
    Set(value As Integer)
      If _CreateByUserID <> value Then
        ValueChanged(NameOf(CreateByUserID), _CreateByUserID, value)
        _CreateByUserID = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' Date and Time of Record Creation
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False,
            Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
  Public Property CreateDate() As Date
    Get
      Return _CreateDate
    End Get
    Set(value As Date)
      If _CreateDate <> value Then
        ValueChanged(NameOf(CreateDate), _CreateDate, value)
        _CreateDate = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' The User ID that last modified this Record
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False,
            Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
  Public Property ModifyByUserID() As Integer
    Get
      Return _ModifyByUserID
    End Get
    Set(value As Integer)
      If _ModifyByUserID <> value Then
        ValueChanged(NameOf(ModifyByUserID), _ModifyByUserID, value)
        _ModifyByUserID = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' The last date/time this record was modified
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False,
            Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
  Public Property ModifyDate() As Date
    Get
      Return _ModifyDate
    End Get
    Set(value As Date)
      If _ModifyDate <> value Then
        ValueChanged(NameOf(ModifyDate), _ModifyDate, value)
        _ModifyDate = value
      End If
    End Set
  End Property


#End Region

End Class

''' <summary>
''' Collection of tblQueryField rows for one query, filled by LoadByQueryID and read by cQuery
''' through name lookups and its counts.
''' </summary>
<FENRIZATableInfo("tblQueryField",
              "Holds Query Information for individual query fields that are user definable",
              FENRIZATableInfo.eClassType.Data,
              FENRIZATableInfo.eCollectionOrItem.Collection,
              ExcludeAudit:=False,
              ExcludeModify:=False,
              SingleClassName:="cQueryField",
              CollectionClassName:="cQueryFields",
              HasGlobalPointer:=True,
              IsSettingsClass:=False)>
<Serializable()>
Public Class cQueryFields
  Inherits ExciseBaseDataCollection(Of cQueryField)

  Public Function LoadByQueryID(pQueryID As Integer) As Integer
    ' The query name is bound as a parameter, not joined into the SQL text. The NOLOCK hint lets
    ' the read return rows that other transactions have not yet committed.
    Dim pSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH(NOLOCK) WHERE QueryID = @QueryID"
    Dim cmd As DbCommand
    cmd = _DB.GetCommand
    cmd.CommandText = pSQL
    cmd.Parameters.Add(_DB.Param("QueryID", pQueryID))

    ' Returns whatever Load reports for this command.
    Return Load(cmd)
  End Function

  Public Function GetFieldByFieldName(psFieldName As String) As cQueryField
    Dim oField As cQueryField = Nothing

    ' Both sides are trimmed and lower-cased, so " Name " matches "name".
    psFieldName = psFieldName.Trim.ToLower

    For Each oField In Me
      If oField.FieldName.Trim.ToLower = psFieldName Then
        Return oField
      End If
    Next
    ' The warning is logged only when the collection is attached to a query, and it shows the
    ' trimmed, lower-cased name.
    If ParentItem IsNot Nothing Then GlobalClass.LogMessage("Field Name " & psFieldName & " not found in QueryFields from Query ID " & ParentItem.ID,
                            Nothing, TraceEventType.Warning)
    Return Nothing
  End Function

  ''' <summary>
  ''' Counts entries whose FieldType, in any case, is not "subreport"; together with SubreportCount
  ''' it covers every entry once.
  ''' </summary>
  Public Function ParameterCount() As Integer
    Dim nStatus As Integer = 0

    For Each oField As cQueryField In Me
      If oField.FieldType.ToLower <> "subreport" Then
        nStatus = nStatus + 1
      End If
    Next
    Return nStatus
  End Function

  ''' <summary>
  ''' Counts entries whose FieldType is "subreport" in any case; RunQuery skips these entries, and
  ''' ClearQueryFieldValues follows them.
  ''' </summary>
  Public Function SubreportCount() As Integer
    Dim nStatus As Integer = 0

    For Each oField As cQueryField In Me
      If oField.FieldType.ToLower = "subreport" Then
        nStatus = nStatus + 1
      End If
    Next
    Return nStatus
  End Function


  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

End Class
