Imports System.Data.Common
Imports System.Collections.ObjectModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

<Serializable(), FENRIZATableInfo("tblMonthYearHistory", "Month Year History for Reports dealing with historical Data")> _
Public Class cMonthYearHistorys
    Inherits ExciseBaseDataCollection(Of cMonthYearHistory)
    ''' <summary>
    '''   Load/fill a collection from the database by YYYYMM
    ''' </summary>
    ''' <param name="pPeriod">The reporting period you wish to load</param>
    ''' <param name="pTaxAuthorityID">The taxing authority you wish to load</param>
    ''' <returns>The number of items filled</returns>
    Public Overloads Function LoadByPeriod(ByVal pPeriod As Integer,
                                           ByVal pTaxAuthorityID As Integer) As Integer
        ' WITH(NOLOCK) reads without waiting on writers' locks, so rows from transactions not
        ' yet committed can be returned. Only the table name is joined into the text; both
        ' filter values go in as parameters.
        Dim strSql As String = "SELECT * FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE Period = @Period AND TaxAuthorityID = @TaxID"

        Dim cmdLoadByID As DbCommand = _DB.GetCommand(strSql)
        ' Period is in yyyymm form, that is Year * 100 + Month, so any July period ends in 07.
        ' A bare year or a bare month is not a period.
        cmdLoadByID.Parameters.Add(_DB.Param("Period", pPeriod))
        cmdLoadByID.Parameters.Add(_DB.Param("TaxID", pTaxAuthorityID))

        ' Returns the count that Load reports for this command.
        Return Me.Load(cmdLoadByID)
    End Function

    ''' <summary>
    '''   Load/fill a collection from the database by year, month and taxing authority
    ''' </summary>
    ''' <returns>The number of items filled</returns>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>
    ''' objcMonthYearHistorys = New cMonthYearHistorys(Conn, Global)
    ''' objcMonthYearHistorys.LoadByYearMonthTaxAuth(2020, 1, 1)
    ''' </code>
    ''' </remarks>
    Public Overloads Function LoadByYearMonthTaxAuth(ByVal pYear As Integer,
                                                     ByVal pMonth As Integer,
                                                     ByVal pTaxAuthorityID As Integer) As Integer

        ' This filters on the separate Month and Year columns, not on Period. Nothing in this
        ' class keeps Period equal to Year * 100 + Month, so this load and LoadByPeriod can
        ' return different rows for the same month.
        Dim strSql As String = "SELECT * FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE Month = @Month AND Year = @Year AND TaxAuthorityID = @TaxID"

        Dim cmdLoadByID As DbCommand = _DB.GetCommand(strSql)
        cmdLoadByID.Parameters.Add(_DB.Param("Month", pMonth))
        cmdLoadByID.Parameters.Add(_DB.Param("Year", pYear))
        cmdLoadByID.Parameters.Add(_DB.Param("TaxID", pTaxAuthorityID))

        Return Me.Load(cmdLoadByID)

    End Function

    ''' <summary>
    '''   Class Constructor, singular Month-Year Historys 
    ''' </summary>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcMonthYearHistorys As new cMonthYearHistorys</code>
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        'this function intentionally left blank
    End Sub

    ''' <summary>
    '''  Class constructor passing the following items defined below..
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase - Database Connection Object</param>
    ''' <param name="pGlobal">FENRIZA.Excise.Remoting.cGlobal - Global settings class</param>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcMonthYearHistorys As new cMonthYearHistorys(Conn, Global)</code>
    ''' </remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' ByRef only lets the callee reassign the caller's variables. Both arguments are
        ' objects, so they are references either way.
        MyBase.New(pDB, pGlobal)
        'this function intentionally left blank
    End Sub

End Class

''' <summary>
'''     Class allowing the user to collect money collection history data to create our historical charts..
'''     (cMonthYearHistorys) - collection name = + cMonthYearHistory - this item's name.
''' </summary>
<Serializable()> _
 <FENRIZATableInfo("tblMonthYearHistory", "Month Year History for Reports dealing with historical Data", _
                   FENRIZATableInfo.eClassType.Table, _
                   FENRIZATableInfo.eCollectionOrItem.Item)> _
Public Class cMonthYearHistory
    Inherits ExciseBaseDataItem

#Region "Class Variable Definitions"
    ''' <summary>
    ''' MonthYearHistoryID is the autonumber key. ID reads and writes this same field.
    ''' </summary>
    Private _MonthYearHistoryID As Integer = 0
    Private _Period As Integer = 0
    Private _Month As Integer = 0
    Private _Year As Integer = 0
    Private _TaxAuthorityID As Integer = 0
    ''' <summary>
    ''' This is a Decimal to match the money column, which keeps four decimal places.
    ''' </summary>
    Private _MoneyCollected As Decimal = 0 ' Currency
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Nothing for a DateTime is DateTime.MinValue, not a null. The getdate() default in the
    ''' column attribute is a database default and does not set this field.
    ''' </summary>
    Private _CreateDate As DateTime = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = Nothing
#End Region

    ''' <summary>
    '''   Class Constructor
    ''' </summary>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcMonthYearHistory As New cMonthYearHistory</code>
    ''' </remarks>
    Public Sub New()
        ' Do nothing
    End Sub

    ''' <summary>
    '''  Class constructor passing the following items defined below..
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase - Database Connection Object</param>
    ''' <param name="pGlobal">FENRIZA.Excise.Remoting.cGlobal - Global settings class</param>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcMonthYearHistory As New cMonthYearHistory (Conn, Global)</code>
    ''' </remarks>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Gets a reference to the parent collection this Class is a part of
    ''' </summary>
    ''' <value>cMonthYearHistorys</value>
    ''' <returns>cMonthYearHistorys</returns>
    ''' <remarks>All class properties/methods can be called from this property</remarks>
    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentMonthYearHistorys() As cMonthYearHistorys
        Get
            ' CType leaves Nothing as Nothing when there is no parent. A parent of another
            ' collection type raises InvalidCastException.
            Return CType(MyBase.ParentCollection, cMonthYearHistorys)
        End Get
    End Property

    ''' <summary>
    ''' Returns/Sets the Unique ID of this Item
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    Public Overrides Property ID() As Integer
        Get
            Return _MonthYearHistoryID
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the MonthYearHistoryID setter, this sets the key without raising
            ' ValueChanged.
            _MonthYearHistoryID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the MonthYearHistoryID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Primary Autonumber</remarks>
    <DBColumn(False, DbType.Int32, True, "", 4, "", "int", "MonthYearHistoryID")> _
    Public Property MonthYearHistoryID() As Integer
        Get
            Return _MonthYearHistoryID
        End Get
        Set(ByVal Value As Integer)
            ' Setting the value the field already holds does nothing. ValueChanged fires only
            ' on a real change and receives the old value before the new one.
            If _MonthYearHistoryID <> Value Then
                ValueChanged("MonthYearHistoryID", _MonthYearHistoryID, Value)
                _MonthYearHistoryID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the Period field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Period in the format of yyyymm</remarks>
    <DBColumn(True, DbType.Int32, False, "Period in the format of yyyymm", 4, "", "int", "Period")> _
    Public Property Period() As Integer
        Get
            Return _Period
        End Get
        Set(ByVal Value As Integer)
            ' The setter takes any integer and does not update Month or Year to match. Any
            ' check that Period equals Year * 100 + Month has to happen elsewhere.
            If _Period <> Value Then
                ValueChanged("Period", _Period, Value)
                _Period = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the Month field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Month Number 1-12</remarks>
    <DBColumn(True, DbType.Int32, False, "Month Number 1-12", 4, "", "int", "Month")> _
    Public Property Month() As Integer
        Get
            Return _Month
        End Get
        Set(ByVal Value As Integer)
            ' Month is expected to be 1 to 12, but this setter does not check the range.
            If _Month <> Value Then
                ValueChanged("Month", _Month, Value)
                _Month = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the Year field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Four digit Year of the Period</remarks>
    <DBColumn(True, DbType.Int32, False, "Four digit Year of the Period", 4, "", "int", "Year")> _
    Public Property Year() As Integer
        Get
            Return _Year
        End Get
        Set(ByVal Value As Integer)
            ' The year is meant to have four digits, but this setter does not check that.
            If _Year <> Value Then
                ValueChanged("Year", _Year, Value)
                _Year = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the TaxAuthorityID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Taxing Authority ID Associated with this Entry</remarks>
    <DBColumn(True, DbType.Int32, False, "Taxing Authority ID Associated with this Entry", 4, "", "int", "TaxAuthorityID")> _
    Public Property TaxAuthorityID() As Integer
        Get
            Return _TaxAuthorityID
        End Get
        Set(ByVal Value As Integer)
            If _TaxAuthorityID <> Value Then
                ValueChanged("TaxAuthorityID", _TaxAuthorityID, Value)
                _TaxAuthorityID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the MoneyCollected field in the database
    ''' </summary>
    ''' <value>Decimal</value>
    ''' <returns>Decimal</returns>
    ''' <remarks>Amount of Money Collected for this Period</remarks>
    <DBColumn(True, DbType.Currency, False, "Amount of Money Collected for this Period", 8, "", "money", "MoneyCollected")> _
    Public Property MoneyCollected() As Decimal
        Get
            Return _MoneyCollected
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal equality compares values, so 5.0 and 5.00 count as equal and raise no
            ' change.
            If _MoneyCollected <> Value Then
                ValueChanged("MoneyCollected", _MoneyCollected, Value)
                _MoneyCollected = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the CreateByUserID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>User ID that created this record</remarks>
    <DBColumn(True, DbType.Int32, False, "User ID that created this record", 4, "((0))", "int", "CreateByUserID")> _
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

    ''' <summary>
    ''' Gets/Sets the CreateDate field in the database
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks>Date and Time of Record Creation</remarks>
    <DBColumn(True, DbType.DateTime, False, "Date and Time of Record Creation", 8, "(getdate())", "datetime", "CreateDate")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality compares ticks only, so the same instant marked Local and
            ' marked Utc counts as unchanged.
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the ModifyByUserID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>User ID that last modified this record</remarks>
    <DBColumn(True, DbType.Int32, False, "User ID that last modified this record", 4, "((0))", "int", "ModifyByUserID")> _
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

    ''' <summary>
    ''' Gets/Sets the ModifyDate field in the database
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks>The last date/time this record was modified</remarks>
    <DBColumn(True, DbType.DateTime, False, "The last date/time this record was modified", 8, "(getdate())", "datetime", "ModifyDate")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

End Class
