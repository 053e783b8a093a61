Imports FENRIZALib
Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting.FENRIZACommand

Partial Public Class cUser
	Inherits ExciseBaseDataItem

#Region "Constructor"
	''' <summary>
	''' Constructor for a new blank New User
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
	End Sub
	''' <summary>
	''' Constructor with an established connection, no data is fetched unless requested with .Load
	''' </summary>
	''' <param name="pDB">Connection activated Already</param>
	''' <remarks></remarks>
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
	<System.ComponentModel.Bindable(False)> <System.ComponentModel.ListBindable(False)>
	Public Overridable ReadOnly Property ParentUsers() As cUsers
        Get
            Return CType(ParentCollection, cUsers)
        End Get
    End Property

    ''' <summary>
    ''' Base Table contains common Fields from the tblUser table
    ''' </summary>
    ''' <remarks></remarks>
#End Region
#Region "Base Table Local Storage"
	Private _UserID As Integer = 0
	Private _UserGUID As Integer = 0
    Private _UserCode As String = String.Empty
    Private _UserName As String = String.Empty
    Private _Password As String = String.Empty
    Private _EMailAddress As String = String.Empty
    Private _Address1 As String = String.Empty
    Private _Address2 As String = String.Empty
    Private _City As String = String.Empty
    Private _State As String = String.Empty
    Private _UserCountry As String = String.Empty
    Private _Zip As String = String.Empty
    Private _Phone As String = String.Empty
    Private _Phone2 As String = String.Empty
    Private _Fax As String = String.Empty
    Private _UserType As String = String.Empty
    Private _RiseEmployee As Boolean = False
    Private _ContactName As String = String.Empty
    Private _UserStatus As String = String.Empty
    Private _Active As Boolean = False
	Private _RoleID As Integer = 0
    Private _LastLogin As Date = Date.MinValue
    Private _LoginCount As Integer = 0
    Private _LastIP As String = String.Empty
    Private _SecurityQuestion As String = String.Empty
    Private _SecurityAnswer As String = String.Empty
    Private _CorrespondencePreference As String = String.Empty
    Private _DefaultBankAccountID As Integer = 0
    Private _ParentUserID As Integer = 0
	Private _CreateByUserID As Integer = 0
	Private _CreateDate As Date = Date.MinValue
	Private _ModifyByUserID As Integer = 0
	Private _ModifyDate As Date = Date.MinValue
    Private _EULAAcceptDate As Date = Date.MinValue
    Private _AmandaAccountNumber As String = String.Empty
    Private _PasswordBTClearText As String = String.Empty
    Private _PartyWebAddress As String = String.Empty
    Private _DBRALicense As String = String.Empty
    Private _DriverLicenseNumber As String = String.Empty
    Private _StateDorSalesTaxNumber As String = String.Empty
    Private _StateIssued As String = String.Empty
    Private _CityRentalRegistrationNumber As String = String.Empty
    Private _CityOf As String = String.Empty
#End Region
#Region "Base Table Properties"
    ''' <summary>
    ''' Instance Override to have all these objects use the same ID Field  UserID 
    ''' </summary>
    ''' <value>The Primary Key ID Value</value>
    ''' <returns>Primary Key ID Value</returns>
    ''' <remarks></remarks>
    Public Overrides Property ID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            _UserID = value
        End Set
    End Property
    ''' <summary>
    ''' Primary Key ID Value
    ''' </summary>
    ''' <value>The Primary Key ID Value</value>
    ''' <returns>Primary Key ID Value</returns>
    ''' <remarks></remarks>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the User Table, the User ID", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="UserID")>
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            If _UserID <> value Then
                ValueChanged("UserID", _UserID, value)
                _UserID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' FakeGuid, used for password hash salting
    ''' </summary>
    ''' <value>FakeGuid</value>
    ''' <returns>FakeGuid</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Fake Guid used for password hash salting only", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="UserGUID")>
    Public Property UserGUID() As Integer
        Get
            Return _UserGUID
        End Get
        Set(ByVal value As Integer)
            If _UserGUID <> value Then
                ValueChanged("UserGUID", _UserGUID, value)
                _UserGUID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The User Login or code for the user
    ''' </summary>
    ''' <value>The User Login or Code for the User</value>
    ''' <returns>The User Login or code for the user</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="The User Login or code for the user", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="UserCode")>
    Public Property UserCode() As String
        Get
            Return _UserCode
        End Get
        Set(ByVal value As String)
            If _UserCode <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("UserCode", _UserCode, value)
                _UserCode = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Full Name for the User
    ''' </summary>
    ''' <value>The Full Name for the User</value>
    ''' <returns>The Full Name for the User</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="The Full Name for the User", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="UserName")>
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            If _UserName <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("UserName", _UserName, value)
                _UserName = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Contains the user's password
    ''' </summary>
    ''' <value>Contains the user's password</value>
    ''' <returns>Contains the user's password</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Contains the user's password", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Password")>
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            If _Password <> value Then
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Password", _Password, value)
                _Password = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Contains the User's email address
    ''' </summary>
    ''' <value>Contains the user's email address</value>
    ''' <returns>Contains the user's email address</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Contains the User's email address", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="EMailAddress")>
    Public Property EMailAddress() As String
        Get
            Return _EMailAddress
        End Get
        Set(ByVal value As String)
            If _EMailAddress <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("EMailAddress", _EMailAddress, value)
                _EMailAddress = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Line 1 for the user's primary Address
    ''' </summary>
    ''' <value>Line 1 for the user's primary Address</value>
    ''' <returns>Line 1 for the user's primary Address</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Line 1 for the user's primary Address", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="Address1")>
    Public Property Address1() As String
        Get
            Return _Address1
        End Get
        Set(ByVal value As String)
            If _Address1 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Address1", _Address1, value)
                _Address1 = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Line 2 for the user's primary address
    ''' </summary>
    ''' <value>Line 2 for the user's primary address</value>
    ''' <returns>Line 2 for the user's primary address</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Line 2 for the user's primary address", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="Address2")>
    Public Property Address2() As String
        Get
            Return _Address2
        End Get
        Set(ByVal value As String)
            If _Address2 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Address2", _Address2, value)
                _Address2 = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User's primary City
    ''' </summary>
    ''' <value>User's primary City</value>
    ''' <returns>User's primary City</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User's primary City", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="City")>
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal value As String)
            If _City <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("City", _City, value)
                _City = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User's Primary State
    ''' </summary>
    ''' <value>User's Primary State</value>
    ''' <returns>User's Primary State</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User's Primary State", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="State")>
    Public Property State() As String
        Get
            Return _State
        End Get
        Set(ByVal value As String)
            If _State <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("State", _State, value)
                _State = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Country of mailing address
    ''' </summary>
    ''' <value>Country of mailing address</value>
    ''' <returns>Country of mailing address</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Country of mailing address", MaxLength:=50, DefaultValue:="('USA')", NativeType:="varchar", ColumnName:="UserCountry")>
    Public Property UserCountry() As String
        Get
            Return _UserCountry
        End Get
        Set(ByVal value As String)
            If _UserCountry <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("UserCountry", _UserCountry, value)
                _UserCountry = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User's Primary Zip or Postal Code
    ''' </summary>
    ''' <value>User's Primary Zip or Postal Code</value>
    ''' <returns>User's Primary Zip or Postal Code</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User's Primary Zip or Postal Code", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Zip")>
    Public Property Zip() As String
        Get
            Return _Zip
        End Get
        Set(ByVal value As String)
            If _Zip <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Zip", _Zip, value)
                _Zip = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User's Primary Phone Number
    ''' </summary>
    ''' <value>User's Primary Phone Number</value>
    ''' <returns>User's Primary Phone Number</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User's Primary Phone Number", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Phone")>
    Public Property Phone() As String
        Get
            Return _Phone
        End Get
        Set(ByVal value As String)
            If _Phone <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Phone", _Phone, value)
                _Phone = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Secondary Phone Number, like a Mobile #
    ''' </summary>
    ''' <value>Secondary Phone Number, like a Mobile #</value>
    ''' <returns>Secondary Phone Number, like a Mobile #</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:=" Secondary Phone Number, like a Mobile #", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Phone2")>
    Public Property Phone2() As String
        Get
            Return _Phone2
        End Get
        Set(ByVal value As String)
            If _Phone2 <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Phone2", _Phone2, value)
                _Phone2 = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User's Primary Fax Number
    ''' </summary>
    ''' <value>User's Primary Fax Number</value>
    ''' <returns>User's Primary Fax Number</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User's Primary Fax Number", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fax")>
    Public Property Fax() As String
        Get
            Return _Fax
        End Get
        Set(ByVal value As String)
            If _Fax <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Fax", _Fax, value)
                _Fax = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Type of User
    ''' </summary>
    ''' <value>Type of User</value>
    ''' <returns>Type of User</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Type of User", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="UserType")>
    Public Property UserType() As String
        Get
            Return _UserType
        End Get
        Set(ByVal value As String)
            If _UserType <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("UserType", _UserType, value)
                _UserType = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Idicates that a user is a Rise Employee (May also need to be in a role that allows this also)
    ''' </summary>
    ''' <value>Idicates that a user is a Rise Employee (May also need to be in a role that allows this also)</value>
    ''' <returns>Idicates that a user is a Rise Employee (May also need to be in a role that allows this also)</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Idicates that a user is a Rise Employee (May also need to be in a role that allows this also)", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="RiseEmployee")>
    Public Property RiseEmployee() As Boolean
        Get
            Return _RiseEmployee
        End Get
        Set(ByVal value As Boolean)
            If _RiseEmployee <> value Then
                ValueChanged("RiseEmployee", _RiseEmployee, value)
                _RiseEmployee = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Contact Name
    ''' </summary>
    ''' <value>Contact Name</value>
    ''' <returns>Contact Name</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Contact Name", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="ContactName")>
    Public Property ContactName() As String
        Get
            Return _ContactName
        End Get
        Set(ByVal value As String)
            If _ContactName <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("ContactName", _ContactName, value)
                _ContactName = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="UserStatus")>
    Public Property UserStatus() As String
        Get
            Return _UserStatus
        End Get
        Set(ByVal value As String)
            If _UserStatus <> value Then
                If value.Length > 32 Then Throw New FENRIZALib.MaxLengthExceededException(value, 32, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("UserStatus", _UserStatus, value)
                _UserStatus = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Account Active or Disabled flag
    ''' </summary>
    ''' <value>Account Active or Disabled flag</value>
    ''' <returns>Account Active or Disabled flag</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Account Active or Disabled flag", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")>
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            If _Active <> value Then
                ValueChanged("Active", _Active, value)
                _Active = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Role ID from the tblRoles table that this user is a member of
    ''' </summary>
    ''' <value>The Role ID from the tblRoles table that this user is a member of</value>
    ''' <returns>The Role ID from the tblRoles table that this user is a member of</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="The Role ID from the tblRoles table that this user is a member of", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RoleID")>
    Public Property RoleID() As Integer
        Get
            Return _RoleID
        End Get
        Set(ByVal value As Integer)
            If _RoleID <> value Then
                ValueChanged("RoleID", _RoleID, value)
                _RoleID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Last Login Date/Time
    ''' </summary>
    ''' <value>Last Login Date/Time</value>
    ''' <returns>Last Login Date/Time</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Last Login Date/Time", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastLogin")>
    Public Property LastLogin() As Date
        Get
            Return _LastLogin
        End Get
        Set(ByVal value As Date)
            If _LastLogin <> value Then
                ValueChanged("LastLogin", _LastLogin, value)
                _LastLogin = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Count of the Number of logins for this user
    ''' </summary>
    ''' <value>Count of the number of logins</value>
    ''' <returns>Count of the number of logins</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of the Number of logins for this user", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="LoginCount")>
    Public Property LoginCount() As Integer
        Get
            Return _LoginCount
        End Get
        Set(ByVal value As Integer)
            If _LoginCount <> value Then
                ValueChanged("LoginCount", _LoginCount, value)
                _LoginCount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Last IP address the user logged on as
    ''' </summary>
    ''' <value>Last IP address the user logged on as</value>
    ''' <returns>Last IP address the user logged on as</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Last IP address the user logged on as", MaxLength:=40, DefaultValue:="", NativeType:="varchar", ColumnName:="LastIP")>
    Public Property LastIP() As String
        Get
            Return _LastIP
        End Get
        Set(ByVal value As String)
            If _LastIP <> value Then
                If value.Length > 40 Then Throw New FENRIZALib.MaxLengthExceededException(value, 40, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("LastIP", _LastIP, value)
                _LastIP = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="SecurityQuestion", LookupLink:="SecurityQuestion")>
    Public Property SecurityQuestion() As String
        Get
            Return _SecurityQuestion
        End Get
        Set(ByVal value As String)
            If _SecurityQuestion <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("SecurityQuestion", _SecurityQuestion, value)
                _SecurityQuestion = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="SecurityAnswer")>
    Public Property SecurityAnswer() As String
        Get
            Return _SecurityAnswer
        End Get
        Set(ByVal value As String)
            If _SecurityAnswer <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("SecurityAnswer", _SecurityAnswer, value)
                _SecurityAnswer = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' List of methods this user perfers to see Correspondence ie PRINT,EMAIL
    ''' </summary>
    ''' <value>List of methods this user perfers to see Correspondence ie PRINT,EMAIL</value>
    ''' <returns>List of methods this user perfers to see Correspondence ie PRINT,EMAIL</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="List of methods this user perfers to see Correspondence ie PRINT,EMAIL", MaxLength:=50, DefaultValue:="('PRINT')", NativeType:="varchar", ColumnName:="CorrespondencePreference")>
    Public Property CorrespondencePreference() As String
        Get
            Return _CorrespondencePreference
        End Get
        Set(ByVal value As String)
            If _CorrespondencePreference <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CorrespondencePreference", _CorrespondencePreference, value)
                _CorrespondencePreference = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the Default Bank Account Id to used for payments
    ''' </summary>
    ''' <value>ID of the Default bank account to use</value>
    ''' <returns>Bank Account ID to use</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Holds the Default Bank Account Id to used for payments", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="DefaultBankAccountID")>
    Public Property DefaultBankAccountID() As Integer
        Get
            Return _DefaultBankAccountID
        End Get
        Set(ByVal value As Integer)
            If _DefaultBankAccountID <> value Then
                ValueChanged("DefaultBankAccountID", _DefaultBankAccountID, value)
                _DefaultBankAccountID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' If not zero, this user account is a sub account of the parent user.
    ''' </summary>
    ''' <value>Parent user account.</value>
    ''' <returns>Parent user account.</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="If not zero, this user account is a sub account of the parent user.", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ParentUserID")>
    Public Property ParentUserID() As Integer
        Get
            Return _ParentUserID
        End Get
        Set(ByVal value As Integer)
            If _ParentUserID <> value Then
                ValueChanged("ParentUserID", _ParentUserID, value)
                _ParentUserID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID that created this record
    ''' </summary>
    ''' <value>User ID that created this record</value>
    ''' <returns>User ID that created this record</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreateByUserID <> value Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date and Time of Record Creation
    ''' </summary>
    ''' <value>Date and Time of Record Creation</value>
    ''' <returns>Date and Time of Record Creation</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID that last modified this record
    ''' </summary>
    ''' <value>User ID that last modified this record</value>
    ''' <returns>User ID that last modified this record</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifyByUserID <> value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The last date/time this record was modified
    ''' </summary>
    ''' <value>Date and Time of Last Record Modification</value>
    ''' <returns>Date and Time of Last Record Modification</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The date the EULA was accepted.
    ''' </summary>
    ''' <value>The date the EULA was accepted.</value>
    ''' <returns>EULAs Accept date.</returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The date the EULA was accepted.", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="EULAAcceptDate")>
    Public Property EULAAcceptDate() As Date
        Get
            Return _EULAAcceptDate
        End Get
        Set(ByVal value As Date)
            If _EULAAcceptDate <> value Then
                ValueChanged("EULAAcceptDate", _EULAAcceptDate, value)
                _EULAAcceptDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="AmandaAccountNumber")>
    Public Property AmandaAccountNumber() As String
        Get
            Return _AmandaAccountNumber
        End Get
        Set(ByVal value As String)
            If _AmandaAccountNumber <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("AmandaAccountNumber", _AmandaAccountNumber, value)
                _AmandaAccountNumber = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="PasswordBTClearText")>
    Public Property PasswordBTClearText() As String
        Get
            Return _PasswordBTClearText
        End Get
        Set(ByVal value As String)
            If _PasswordBTClearText <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PasswordBTClearText", _PasswordBTClearText, value)
                _PasswordBTClearText = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=150, DefaultValue:="('')", NativeType:="varchar", ColumnName:="PartyWebAddress")>
    Public Property PartyWebAddress() As String
        Get
            Return _PartyWebAddress
        End Get
        Set(ByVal value As String)
            If _PartyWebAddress <> value Then
                If value.Length > 150 Then Throw New FENRIZALib.MaxLengthExceededException(value, 150, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PartyWebAddress", _PartyWebAddress, value)
                _PartyWebAddress = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="DBRALicense")>
    Public Property DBRALicense() As String
        Get
            Return _DBRALicense
        End Get
        Set(ByVal value As String)
            If _DBRALicense <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("DBRALicense", _DBRALicense, value)
                _DBRALicense = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="DriverLicenseNumber")>
    Public Property DriverLicenseNumber() As String
        Get
            Return _DriverLicenseNumber
        End Get
        Set(ByVal value As String)
            If _DriverLicenseNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("DriverLicenseNumber", _DriverLicenseNumber, value)
                _DriverLicenseNumber = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="StateDorSalesTaxNumber")>
    Public Property StateDorSalesTaxNumber() As String
        Get
            Return _StateDorSalesTaxNumber
        End Get
        Set(ByVal value As String)
            If _StateDorSalesTaxNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("StateDorSalesTaxNumber", _StateDorSalesTaxNumber, value)
                _StateDorSalesTaxNumber = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="StateIssued")>
    Public Property StateIssued() As String
        Get
            Return _StateIssued
        End Get
        Set(ByVal value As String)
            If _StateIssued <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("StateIssued", _StateIssued, value)
                _StateIssued = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="CityRentalRegistrationNumber")>
    Public Property CityRentalRegistrationNumber() As String
        Get
            Return _CityRentalRegistrationNumber
        End Get
        Set(ByVal value As String)
            If _CityRentalRegistrationNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CityRentalRegistrationNumber", _CityRentalRegistrationNumber, value)
                _CityRentalRegistrationNumber = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="CityOf")>
    Public Property CityOf() As String
        Get
            Return _CityOf
        End Get
        Set(ByVal value As String)
            If _CityOf <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CityOf", _CityOf, value)
                _CityOf = value.Trim
            End If
        End Set
    End Property

#End Region

End Class
