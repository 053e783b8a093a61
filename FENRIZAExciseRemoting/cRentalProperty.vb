Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
''' <summary>
''' This class is one row of tblRentalProperty. Each data property backs the column named in its
''' DBColumn attribute and reports edits through ValueChanged. String setters enforce that
''' column's MaxLength and store trimmed text. The read-only properties at the top build display
''' addresses and decide between email and print delivery.
''' </summary>
<Serializable(), FENRIZATableInfo("tblRentalProperty", "General Rental Property Information",
                                                           FENRIZATableInfo.eClassType.InteractiveClass,
                                                           FENRIZATableInfo.eCollectionOrItem.Item,
ExcludeAudit:=False, ExcludeModify:=False,
SingleClassName:="cRentalProperty", CollectionClassName:="cRentalProperties", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cRentalProperty : Inherits ExciseBaseDataItem

    ''' <summary>
    '''  This is a convenience method. It forces us to control how we define
    ''' when an email will be sent (or attempted). When email is not available
    ''' or a request flag is invalid / improperly set, return false. Otherwise
    ''' return true
    ''' </summary>
    Public ReadOnly Property EmailRequested As Boolean
        Get
            ' This matches only when the lowercased flag contains the whole word "email". A
            ' flag of just "E", as the column description reads, does not match. The address
            ' test only looks for an "@" in the trimmed text, so "x@" passes and a value with
            ' no "@" fails.
            Return CorrespondenceFlag.ToLower.Contains("email") AndAlso OwnerEmail.Trim.Contains("@")
        End Get
    End Property

    ''' <summary>
    ''' This is the print counterpart of EmailRequested. It returns True only when the lowercased
    ''' flag contains "print" and OwnerAddress1, OwnerCity, OwnerState and OwnerZip are each
    ''' non-blank after trimming. OwnerAddress2 and OwnerCountry are not required, so a record with
    ''' an empty second line and no country can still be printed.
    ''' </summary>
    Public ReadOnly Property PrintRequested As Boolean
        Get
            ' AndAlso stops at the first False, so the address fields are not read unless the flag
            ' matches. For example, a flag of "Print" with street, city and state filled but a
            ' blank zip gives False. A flag of "PRINT" gives True once all four fields hold text,
            ' because ToLower removes case from the test.
            Return CorrespondenceFlag.ToLower.Contains("print") AndAlso OwnerAddress1.Trim.Length > 0 AndAlso
                OwnerCity.Trim.Length > 0 AndAlso OwnerState.Trim.Length > 0 AndAlso OwnerZip.Trim.Length > 0
        End Get
    End Property

    ''' <summary>
    ''' This builds "Name &lt;address&gt;" from the trimmed values and checks neither. A blank
    ''' owner name yields " &lt;address&gt;" with a leading space, and a blank email yields
    ''' "Name &lt;&gt;".
    ''' </summary>
    Public ReadOnly Property FancyOwnerEmail As String
        Get
            ' A StringBuilder assembles the four pieces in order: name, then a space and opening
            ' angle bracket, then the address, then the closing bracket.
            Dim sEmail As New Text.StringBuilder

            ' Trim is applied here even though the setter already stores OwnerName trimmed, so the
            ' result never carries spaces from the stored value.
            sEmail.Append(OwnerName.Trim)
            sEmail.Append(" <")
            ' Nothing here checks the address; whatever OwnerEmail holds goes between the brackets
            ' unchanged apart from trimming.
            sEmail.Append(OwnerEmail.Trim)
            sEmail.Append(">")

            ' The result is built fresh on every read, so it always reflects the current OwnerName
            ' and OwnerEmail.
            Return sEmail.ToString
        End Get
    End Property

    Public ReadOnly Property PropertyFullAddress As String
        Get
            ' Each part is appended in reading order. The whole text is trimmed only once, at the
            ' end, so any stray breaks or spaces at either edge are removed in one place.
            Dim sAddress As New Text.StringBuilder

            ' The setters store trimmed text, so comparing with "" here also rules out
            ' whitespace-only input set through the property.
            If RentalPropertyAddress1 <> "" Then
                sAddress.Append(RentalPropertyAddress1)
                ' vbCrLf is the two-character carriage return plus line feed. Callers that split
                ' the result into lines should split on that pair.
                sAddress.Append(vbCrLf)
            End If
            If RentalPropertyAddress2.Trim <> "" Then
                sAddress.Append(RentalPropertyAddress2)
                sAddress.Append(vbCrLf)
            End If
            ' IIf returns Object, hence the .ToString. The comma appears only after a
            ' non-blank city, and state and zip are always joined by one space. City
            ' "Springfield", state "IL" and zip "62701" give "Springfield, IL 62701". A blank
            ' city gives "IL 62701", and a blank state gives "Springfield,  62701" with two
            ' spaces. If all three are blank, this leaves a single space, which the Trim below
            ' removes.
            sAddress.Append(RentalPropertyCity & IIf(RentalPropertyCity.Trim <> "", ", ", "").ToString &
                            RentalPropertyState & " " & RentalPropertyZip)
            ' Nothing or whitespace-only skips the unit line. A value of "4B" is added on its
            ' own line as "unit 4B".
            If Not String.IsNullOrWhiteSpace(RentalNumberOfUnit) Then
                ' The unit line starts with its own break and follows the city/state/zip line.
                ' When city, state and zip are all blank, that middle line is a single space,
                ' which the final Trim then removes.
                sAddress.Append(vbCrLf)
                ' The unit value comes straight from RentalNumberOfUnit, which the setter stored
                ' trimmed. A unit of "12" therefore reads "unit 12" with exactly one space.
                sAddress.Append("unit " & RentalNumberOfUnit)
            End If
            ' Trim also strips leading and trailing line breaks. With only a unit of "4B" set,
            ' the builder holds a lone space, a line break and "unit 4B", and this returns
            ' "unit 4B". With nothing set, the trimmed text is empty and "(No Address)" is
            ' returned.
            Dim sAnswer As String = sAddress.ToString.Trim
            ' The placeholder is returned only when every field was blank. Any single non-blank
            ' part, even just the unit, produces real text instead.
            If sAnswer = "" Then sAnswer = "(No Address)"
            ' The result is plain text with CR+LF breaks and no trailing break, because of the
            ' Trim above.
            Return sAnswer
        End Get
    End Property

    ''' <summary>
    ''' This returns the trimmed owner name alone. Only when the name is blank does it fall back
    ''' to "(No Owner Name) " followed by the full property address. That address may span
    ''' several lines or be "(No Address)".
    ''' </summary>
    Public ReadOnly Property PropertyOwnerNameOrAddress As String
        Get
            ' The builder starts with the trimmed owner name. Its length then decides whether the
            ' fallback is needed.
            Dim text As New System.Text.StringBuilder
            ' A whitespace-only name trims to nothing, so it is treated the same as an empty name.
            text.Append(OwnerName.Trim)
            ' A non-zero length means an owner name exists, and the name alone is returned with no
            ' address.
            If text.Length = 0 Then
                ' The prefix ends in a space so that the address follows on the same line. For
                ' example, a blank name with the address "Springfield, IL 62701" gives "(No Owner
                ' Name) Springfield, IL 62701".
                text.Append("(No Owner Name) ")
                ' This reads the full rental property address, not the owner's mailing address.
                ' Any CR+LF breaks in that address stay in the result, so only its first line
                ' follows the prefix.
                text.Append(PropertyFullAddress)
            End If

            ' The result is never empty. It is either the owner name or the prefix plus an address
            ' text, which itself is never empty.
            Return text.ToString
        End Get
    End Property

    ''' <summary>
    ''' This returns 0 for a blank owner name and 1 otherwise, so an ascending sort on it puts
    ''' records without an owner name first.
    ''' </summary>
    Public ReadOnly Property SortNameFirst As Integer
        Get
            ' Trimming means a name of only spaces counts as blank here, in line with
            ' PropertyOwnerNameOrAddress.
            If OwnerName.Trim.Length = 0 Then
                ' Zero sorts before one in ascending order, which places records without owner
                ' names first.
                Return 0
            Else
                ' All named owners share the value 1, so a secondary sort key is needed to order
                ' them among themselves.
                Return 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' This builds the owner's mailing address in the same layout as PropertyFullAddress, but it
    ''' uses the Owner fields and ends with an optional country line instead of a unit line.
    ''' OwnerNumberOfUnit is not included. For example, "PO Box 9", city "Austin", state "TX", zip
    ''' "73301" and country "USA" give two lines: "PO Box 9" and "Austin, TX 73301".
    ''' </summary>
    Public ReadOnly Property OwnerFullAddress As String
        Get
            ' The same build-then-trim pattern as PropertyFullAddress is used, so blank parts
            ' leave no empty lines at the start or end.
            Dim sAddress As New Text.StringBuilder

            ' The untrimmed test against "" relies on the setter having stored trimmed text.
            If OwnerAddress1 <> "" Then
                sAddress.Append(OwnerAddress1)
                sAddress.Append(vbCrLf)
            End If
            ' The second owner line is optional and is skipped when blank, as on the property
            ' side.
            If OwnerAddress2.Trim <> "" Then
                ' The stored value is appended directly. The setter already trimmed it.
                sAddress.Append(OwnerAddress2)
                sAddress.Append(vbCrLf)
            End If
            ' The comma rule matches the property address. City "Austin", state "TX" and zip
            ' "73301" give "Austin, TX 73301". A blank city gives "TX 73301", and a blank state
            ' gives "Austin,  73301".
            sAddress.Append(OwnerCity & IIf(OwnerCity.Trim <> "", ", ", "").ToString &
                            OwnerState & " " & OwnerZip)
            ' The country line is left out when the trimmed country is blank or equals "usa"
            ' in any case. The column default is 'USA', so such records show no country line.
            ' "CANADA" would be added as the last line.
            If OwnerCountry.Trim <> "" AndAlso OwnerCountry.Trim.ToLower <> "usa" Then
                ' The country line gets its own break after the city/state/zip line, so a foreign
                ' country always appears last.
                sAddress.Append(vbCrLf)
                ' The stored country is added as is. "Canada" keeps its capitals, and "U.S.A." is
                ' not equal to "usa", so it is printed as a country line.
                sAddress.Append(OwnerCountry)
            End If
            ' The same trimming applies here. With only OwnerAddress1 "PO Box 9" set, the
            ' trailing line break and the lone space from the city/state/zip line are removed,
            ' giving "PO Box 9".
            Dim sAnswer As String = sAddress.ToString.Trim
            ' Only an address with every owner part blank, or with just a USA country, reaches
            ' this fallback.
            If sAnswer = "" Then sAnswer = "(No Address)"
            ' As with PropertyFullAddress, the caller always gets non-empty text.
            Return sAnswer
        End Get
    End Property

    ''' <summary>
    ''' This creates an instance with no database or global object passed to the base class. Every
    ''' field keeps the initial value declared beside it below.
    ''' </summary>
    Public Sub New()
        ' The base class's parameterless constructor runs before any field initializers in this
        ' class are observed by callers.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This creates an instance tied to a database and a global object. ByRef allows reassignment
    ''' of the caller's variables, but this body only forwards both to the base constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' Both arguments go to the base class unchanged. This class stores neither of them itself.
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' This property is hidden from data binding, so bound lists and grids do not offer the
    ''' parent collection as a column. Shadows hides the base member of the same name and
    ''' exposes it as cRentalProperties.
    ''' </summary>
    <ComponentModel.Bindable(False), ComponentModel.ListBindable(False)>
    Public Overridable Shadows ReadOnly Property ParentRentalProperties As cRentalProperties
        Get
            ' The base member's value is returned as cRentalProperties. A parent collection of any
            ' other type fails that conversion at run time.
            Return MyBase.ParentCollection
        End Get
    End Property

#Region "Base Property Overrides"
    ''' <summary>
    ''' ID is the base-class view of the key. It reads and writes the same field as
    ''' RentalPropertyID, so the two always agree.
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            ' Reading through ID and through RentalPropertyID returns identical values, because
            ' both read _RentalPropertyID.
            Return _RentalPropertyID
        End Get
        Set(value As Integer)
            ' This writes the key field directly and skips the ValueChanged call that the
            ' RentalPropertyID setter makes. Changes made through ID are not reported.
            _RentalPropertyID = value
        End Set
    End Property

#End Region

#Region " Data Properties "
    ''' <summary>
    ''' This is the primary key. Both ID and RentalPropertyID read and write this one field.
    ''' </summary>
    Private _RentalPropertyID As Integer = 0
    ''' <summary>
    ''' Primary Key ID For the Business or Organization
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key ID For the Business or Organization", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RentalPropertyID")>
    Public Property RentalPropertyID As Integer
        Get
            ' The getter returns the field with no lookup, so the key is whatever was last
            ' assigned through either property.
            Return _RentalPropertyID
        End Get
        Set(ByVal value As Integer)
            ' Integer and date setters only report real changes. They neither trim nor
            ' range-check. MaxLength 4 on Int32 columns and 8 on datetime columns is the SQL
            ' storage size in bytes, not a digit limit.
            If _RentalPropertyID <> value Then
                ' The change is reported before the field is overwritten. That way ValueChanged
                ' receives the old value and the new one as distinct arguments. Swapping these two
                ' lines would pass the new value twice. Every setter in this class keeps this
                ' order.
                ValueChanged("RentalPropertyID", _RentalPropertyID, value)
                ' The field changes only after the report, and only when the value actually
                ' differs. Setting 5 over 5 does nothing.
                _RentalPropertyID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The account link starts at 0, which matches the column default of 0. No check here ties the
    ''' number to an existing account.
    ''' </summary>
    Private _AccountID As Integer = 0
    ''' <summary>
    ''' Link to Account Table
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to Account Table", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="AccountID")>
    Public Property AccountID As Integer
        Get
            ' The getter returns the stored link unchanged.
            Return _AccountID
        End Get
        Set(ByVal value As Integer)
            ' Only a differing value is reported and stored. Setting 0 on a fresh instance is
            ' silent.
            If _AccountID <> value Then
                ' The old account number goes to ValueChanged before it is replaced.
                ValueChanged("AccountID", _AccountID, value)
                ' The field is assigned after the report, as in every setter here.
                _AccountID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The name starts as an empty string, which matches the column's empty default. It stores at
    ''' most 60 characters after trimming.
    ''' </summary>
    Private _RentalPropertyName As String = String.Empty
    ''' <summary>
    ''' Name of Organization
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Name of Organization", MaxLength:=60, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyName")>
    Public Property RentalPropertyName As String
        Get
            ' The returned name is the trimmed form saved by the setter, never the raw text that
            ' was assigned.
            Return _RentalPropertyName
        End Get
        Set(ByVal value As String)
            ' The comparison is against the stored value, which is already trimmed. Assigning
            ' "Main St " over "Main St" therefore counts as a change and is reported again,
            ' while the stored text stays the same. In Visual Basic, Nothing compares equal to
            ' an empty string, so assigning Nothing to an empty field is ignored.
            If _RentalPropertyName <> value Then
                ' The length test runs on the untrimmed value, before the trim below. So 58
                ' characters plus 3 trailing spaces (61) throw, even though only 58 would be
                ' stored. Inside a setter, GetCurrentMethod.Name gives
                ' "set_RentalPropertyName". Every string setter in this class follows this
                ' pattern with its own limit.
                If value.Length > 60 Then Throw New FENRIZALib.MaxLengthExceededException(value, 60, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' ValueChanged receives the value as passed, untrimmed, while the field keeps
                ' the trimmed form. The reported new value and the stored one can differ by
                ' surrounding spaces.
                ValueChanged("RentalPropertyName", _RentalPropertyName, value)
                ' Because only the trimmed text is kept, the getter never returns leading or
                ' trailing spaces, whatever was assigned.
                _RentalPropertyName = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts empty while the column default is 'A'. The description lists the codes
    ''' A, N and I, but the setter checks only the 5-character limit, not the code.
    ''' </summary>
    Private _Status As String = String.Empty
    ''' <summary>
    ''' Status of Organization - A = Active, N = New Entry, I = Inactive
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of Organization - A = Active, N = New Entry, I = Inactive", MaxLength:=5, DefaultValue:="('A')", NativeType:="varchar", ColumnName:="Status", LookupLink:="businessstatus")>
    Public Property Status As String
        Get
            ' This returns the trimmed status code, or an empty string until one is set.
            Return _Status
        End Get
        Set(ByVal value As String)
            ' The stored status is compared with the raw value, so " A" over "A" counts as a
            ' change.
            If _Status <> value Then
                ' The 5-character limit counts spaces. "Active" (6) throws, while " A " (3) passes
                ' and is stored as "A".
                If value.Length > 5 Then Throw New FENRIZALib.MaxLengthExceededException(value, 5, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' A value that throws above is never reported, and the field keeps its previous
                ' status.
                ValueChanged("Status", _Status, value)
                ' Trailing and leading spaces are removed, so a lookup against the codes sees "A"
                ' rather than " A ".
                _Status = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner user link starts at 0, which matches the column default. Nothing here checks that
    ''' the user exists.
    ''' </summary>
    Private _OwnerUserID As Integer = 0
    ''' <summary>
    ''' Link to the Owner User ID (If applicable)  Allows individual property owner to view if payments handled by an agent/management company.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to the Owner User ID (If applicable)  Allows individual property owner to view if payments handled by an agent/management company.", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OwnerUserID")>
    Public Property OwnerUserID As Integer
        Get
            ' Zero is returned until a link is set.
            Return _OwnerUserID
        End Get
        Set(ByVal value As Integer)
            ' Same-value assignments are ignored, so they generate no change record.
            If _OwnerUserID <> value Then
                ' The previous user ID goes to ValueChanged before it is overwritten.
                ValueChanged("OwnerUserID", _OwnerUserID, value)
                _OwnerUserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The tax ID is kept as free text. There is no format or digit check, so dashes and spaces
    ''' count toward the 15-character limit before trimming.
    ''' </summary>
    Private _TID As String = String.Empty
    ''' <summary>
    ''' Social Security or Federal Tax ID Number
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Social Security or Federal Tax ID Number", MaxLength:=15, DefaultValue:="", NativeType:="varchar", ColumnName:="TID")>
    Public Property TID As String
        Get
            ' The getter returns the trimmed tax ID text as stored.
            Return _TID
        End Get
        Set(ByVal value As String)
            ' The comparison is exact and case-sensitive for ordinary text, so changing only
            ' letter case counts as a change.
            If _TID <> value Then
                ' For example, 15 characters plus one trailing space is 16 and throws, even though
                ' 15 would have been stored.
                If value.Length > 15 Then Throw New FENRIZALib.MaxLengthExceededException(value, 15, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("TID", _TID, value)
                ' Only the trimmed value is saved, so the stored ID may be shorter than the length
                ' that was checked.
                _TID = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The contact text allows up to 1500 characters, the largest limit in this class.
    ''' </summary>
    Private _RentalPropertyContact As String = String.Empty
    ''' <summary>
    ''' Primary Contact Name
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Primary Contact Name", MaxLength:=1500, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyContact")>
    Public Property RentalPropertyContact As String
        Get
            ' The contact is returned trimmed. Any line breaks inside the text are kept, because
            ' Trim removes them only at the ends.
            Return _RentalPropertyContact
        End Get
        Set(ByVal value As String)
            ' Only real changes reach the length check and the change report.
            If _RentalPropertyContact <> value Then
                ' Text of 1501 characters or more throws before anything is reported or stored.
                If value.Length > 1500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 1500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyContact", _RentalPropertyContact, value)
                _RentalPropertyContact = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The code is free text of up to 20 characters. The setter does not check which coding scheme
    ''' it follows.
    ''' </summary>
    Private _BusinessCode As String = String.Empty
    ''' <summary>
    ''' Business Code, such as SIC, NAICS, or similar code
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Business Code, such as SIC, NAICS, or similar code", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="BusinessCode")>
    Public Property BusinessCode As String
        Get
            ' The getter returns the trimmed code.
            Return _BusinessCode
        End Get
        Set(ByVal value As String)
            If _BusinessCode <> value Then
                ' A 20-character code with a trailing space is 21 characters and throws.
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("BusinessCode", _BusinessCode, value)
                _BusinessCode = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, so an unset date reads as that value rather than as
    ''' empty. Callers must test for Date.MinValue to treat the date as missing. The same holds
    ''' for every Date property below.
    ''' </summary>
    Private _PurchaseDate As Date = Nothing
    ''' <summary>
    ''' Optional Date the Property was bought by the current owner.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Optional Date the Property was bought by the current owner.", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="PurchaseDate")>
    Public Property PurchaseDate As Date
        Get
            ' An unset purchase date reads as Date.MinValue, as explained on the field.
            Return _PurchaseDate
        End Get
        Set(ByVal value As Date)
            ' Date equality compares the instant only. Assigning the same instant with a different
            ' DateTimeKind is treated as no change and is not reported.
            If _PurchaseDate <> value Then
                ' The old date, possibly Date.MinValue, is passed along with the new one.
                ValueChanged("PurchaseDate", _PurchaseDate, value)
                _PurchaseDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The reference field allows up to 300 characters, enough to hold several numbers in one text.
    ''' </summary>
    Private _PropertyReference As String = String.Empty
    ''' <summary>
    ''' Reference Number fields, such as OR Book/Page, CFN or instrument numbers, etc.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Reference Number fields, such as OR Book/Page, CFN or instrument numbers, etc.", MaxLength:=300, DefaultValue:="", NativeType:="varchar", ColumnName:="PropertyReference")>
    Public Property PropertyReference As String
        Get
            ' The getter returns the trimmed reference text.
            Return _PropertyReference
        End Get
        Set(ByVal value As String)
            If _PropertyReference <> value Then
                ' Lengths of 301 or more throw and leave the stored reference untouched.
                If value.Length > 300 Then Throw New FENRIZALib.MaxLengthExceededException(value, 300, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PropertyReference", _PropertyReference, value)
                _PropertyReference = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' PropertyFullAddress tests this value against "" without trimming and relies on the setter's
    ''' trim. A non-empty value always becomes the first address line.
    ''' </summary>
    Private _RentalPropertyAddress1 As String = String.Empty
    ''' <summary>
    ''' Address Line 1 of Business Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Address Line 1 of Business Location", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyAddress1")>
    Public Property RentalPropertyAddress1 As String
        Get
            ' The getter returns trimmed text, which is why the untrimmed test in
            ' PropertyFullAddress is enough.
            Return _RentalPropertyAddress1
        End Get
        Set(ByVal value As String)
            If _RentalPropertyAddress1 <> value Then
                ' The 100-character limit is checked before trimming, as with every string setter
                ' here.
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyAddress1", _RentalPropertyAddress1, value)
                ' Storing the trimmed value means a whitespace-only assignment leaves an empty
                ' field, and no address line is produced for it.
                _RentalPropertyAddress1 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second address line is optional and appears in PropertyFullAddress only when non-blank.
    ''' </summary>
    Private _RentalPropertyAddress2 As String = String.Empty
    ''' <summary>
    ''' Address Line 2 of Business Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Address Line 2 of Business Location", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyAddress2")>
    Public Property RentalPropertyAddress2 As String
        Get
            ' The getter returns trimmed text, or an empty string when unset.
            Return _RentalPropertyAddress2
        End Get
        Set(ByVal value As String)
            If _RentalPropertyAddress2 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyAddress2", _RentalPropertyAddress2, value)
                ' A value made only of spaces is stored as empty and so drops out of the built
                ' address.
                _RentalPropertyAddress2 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The city decides whether PropertyFullAddress puts a comma before the state. A blank city
    ''' gives no comma.
    ''' </summary>
    Private _RentalPropertyCity As String = String.Empty
    ''' <summary>
    ''' City of Business Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="City of Business Location", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyCity")>
    Public Property RentalPropertyCity As String
        Get
            ' The getter returns the trimmed city.
            Return _RentalPropertyCity
        End Get
        Set(ByVal value As String)
            If _RentalPropertyCity <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyCity", _RentalPropertyCity, value)
                ' "Springfield " is stored as "Springfield", so the built address gets exactly ",
                ' " after the city and no extra space.
                _RentalPropertyCity = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The property state allows 50 characters, while OwnerState allows only 12.
    ''' </summary>
    Private _RentalPropertyState As String = String.Empty
    ''' <summary>
    ''' State of Business Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="State of Business Location", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyState")>
    Public Property RentalPropertyState As String
        Get
            ' The getter returns the trimmed state text.
            Return _RentalPropertyState
        End Get
        Set(ByVal value As String)
            If _RentalPropertyState <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyState", _RentalPropertyState, value)
                ' The stored state is placed between the comma and the zip in PropertyFullAddress.
                _RentalPropertyState = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The zip is text, so leading zeros survive. "01234" is stored and shown as "01234", not 1234.
    ''' </summary>
    Private _RentalPropertyZip As String = String.Empty
    ''' <summary>
    ''' Zip Code for Business/Organization Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Zip Code for Business/Organization Location", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyZip")>
    Public Property RentalPropertyZip As String
        Get
            ' The getter returns the trimmed zip.
            Return _RentalPropertyZip
        End Get
        Set(ByVal value As String)
            If _RentalPropertyZip <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyZip", _RentalPropertyZip, value)
                ' The zip always follows the state and a single space in the built address, even
                ' when the state is blank.
                _RentalPropertyZip = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The county is stored but not used by PropertyFullAddress, so it never appears in the built
    ''' address.
    ''' </summary>
    Private _RentalPropertyCounty As String = String.Empty
    ''' <summary>
    ''' County Name of Business Location
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="County Name of Business Location", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyCounty")>
    Public Property RentalPropertyCounty As String
        Get
            ' The getter returns the trimmed county name.
            Return _RentalPropertyCounty
        End Get
        Set(ByVal value As String)
            If _RentalPropertyCounty <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyCounty", _RentalPropertyCounty, value)
                _RentalPropertyCounty = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The telephone is free text. Its format is not checked, and punctuation counts toward the 50
    ''' characters.
    ''' </summary>
    Private _RentalPropertyTelephone1 As String = String.Empty
    ''' <summary>
    ''' Primary Telephone for the Business
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Primary Telephone for the Business", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyTelephone1")>
    Public Property RentalPropertyTelephone1 As String
        Get
            ' The getter returns the trimmed number text.
            Return _RentalPropertyTelephone1
        End Get
        Set(ByVal value As String)
            If _RentalPropertyTelephone1 <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyTelephone1", _RentalPropertyTelephone1, value)
                _RentalPropertyTelephone1 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second telephone follows the same rules as the first and is independent of it.
    ''' </summary>
    Private _RentalPropertyTelephone2 As String = String.Empty
    ''' <summary>
    ''' Secondary Telephone for the Business
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Secondary Telephone for the Business", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyTelephone2")>
    Public Property RentalPropertyTelephone2 As String
        Get
            ' The getter returns the trimmed second number.
            Return _RentalPropertyTelephone2
        End Get
        Set(ByVal value As String)
            If _RentalPropertyTelephone2 <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyTelephone2", _RentalPropertyTelephone2, value)
                _RentalPropertyTelephone2 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The fax number is free text of up to 50 characters, with no format check.
    ''' </summary>
    Private _RentalPropertyFax As String = String.Empty
    ''' <summary>
    ''' Fax Number for Business
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fax Number for Business", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyFax")>
    Public Property RentalPropertyFax As String
        Get
            ' The getter returns the trimmed fax text.
            Return _RentalPropertyFax
        End Get
        Set(ByVal value As String)
            If _RentalPropertyFax <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyFax", _RentalPropertyFax, value)
                _RentalPropertyFax = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the property's own email. EmailRequested and FancyOwnerEmail read OwnerEmail
    ''' instead, so this value has no effect on email delivery.
    ''' </summary>
    Private _RentalPropertyEmail As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyEmail")>
    Public Property RentalPropertyEmail As String
        Get
            ' The getter returns the trimmed address as stored.
            Return _RentalPropertyEmail
        End Get
        Set(ByVal value As String)
            If _RentalPropertyEmail <> value Then
                ' Addresses longer than 50 characters, counting surrounding spaces, throw before
                ' any change is reported.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyEmail", _RentalPropertyEmail, value)
                _RentalPropertyEmail = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The attribute names a "businesstype" lookup, but the setter checks only the 10-character
    ''' limit, not membership in that lookup.
    ''' </summary>
    Private _BusinessType As String = String.Empty
    ''' <summary>
    ''' Business Type associated with this account Group
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Business Type associated with this account Group", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="BusinessType", LookupLink:="businesstype")>
    Public Property BusinessType As String
        Get
            ' The getter returns the trimmed type code.
            Return _BusinessType
        End Get
        Set(ByVal value As String)
            If _BusinessType <> value Then
                ' "RESIDENTIAL" is 11 characters and throws. A code of 10 or fewer passes.
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("BusinessType", _BusinessType, value)
                _BusinessType = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a district code, also tied by attribute to a lookup. The setter enforces only its
    ''' 32-character limit.
    ''' </summary>
    Private _RentalPropertyDistrict As String = String.Empty
    ''' <summary>
    ''' District/City Code for Reporting
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="District/City Code for Reporting", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalPropertyDistrict", LookupLink:="districtcodes")>
    Public Property RentalPropertyDistrict As String
        Get
            ' The getter returns the trimmed district code.
            Return _RentalPropertyDistrict
        End Get
        Set(ByVal value As String)
            If _RentalPropertyDistrict <> value Then
                If value.Length > 32 Then Throw New FENRIZALib.MaxLengthExceededException(value, 32, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalPropertyDistrict", _RentalPropertyDistrict, value)
                _RentalPropertyDistrict = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parcel ID is text of up to 30 characters. Any leading zeros or punctuation are kept as
    ''' entered.
    ''' </summary>
    Private _ParcelID As String = String.Empty
    ''' <summary>
    ''' Parcel ID for lookup
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Parcel ID for lookup", MaxLength:=30, DefaultValue:="", NativeType:="varchar", ColumnName:="ParcelID")>
    Public Property ParcelID As String
        Get
            ' The getter returns the trimmed parcel ID.
            Return _ParcelID
        End Get
        Set(ByVal value As String)
            If _ParcelID <> value Then
                If value.Length > 30 Then Throw New FENRIZALib.MaxLengthExceededException(value, 30, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("ParcelID", _ParcelID, value)
                _ParcelID = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' OwnerName feeds SortNameFirst, PropertyOwnerNameOrAddress and FancyOwnerEmail. A blank value
    ''' changes the output of all three.
    ''' </summary>
    Private _OwnerName As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerName")>
    Public Property OwnerName As String
        Get
            ' The getter returns the trimmed name, so the Trim calls in those properties act on
            ' already-trimmed text.
            Return _OwnerName
        End Get
        Set(ByVal value As String)
            If _OwnerName <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerName", _OwnerName, value)
                ' Storing trimmed text means a name of only spaces becomes empty, and
                ' SortNameFirst returns 0 for it.
                _OwnerName = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner's business type is also linked to a lookup by attribute. The setter checks only
    ''' its length of 50.
    ''' </summary>
    Private _OwnerBusinessType As String = String.Empty
    ''' <summary>
    ''' Type of Business the Owner is in
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Type of Business the Owner is in", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerBusinessType", LookupLink:="OwnerBusinessType")>
    Public Property OwnerBusinessType As String
        Get
            ' The getter returns the trimmed type text.
            Return _OwnerBusinessType
        End Get
        Set(ByVal value As String)
            If _OwnerBusinessType <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerBusinessType", _OwnerBusinessType, value)
                _OwnerBusinessType = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner contact allows 50 characters, far fewer than the 1500 of RentalPropertyContact.
    ''' Copying a long property contact here can throw.
    ''' </summary>
    Private _OwnerContact As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerContact")>
    Public Property OwnerContact As String
        Get
            ' The getter returns the trimmed contact.
            Return _OwnerContact
        End Get
        Set(ByVal value As String)
            If _OwnerContact <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerContact", _OwnerContact, value)
                _OwnerContact = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' OwnerAddress1 must be non-blank for PrintRequested to return True. It is also the first line
    ''' of OwnerFullAddress.
    ''' </summary>
    Private _OwnerAddress1 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerAddress1")>
    Public Property OwnerAddress1 As String
        Get
            ' The getter returns trimmed text, which OwnerFullAddress tests against "" directly.
            Return _OwnerAddress1
        End Get
        Set(ByVal value As String)
            If _OwnerAddress1 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerAddress1", _OwnerAddress1, value)
                ' A whitespace-only assignment is stored as empty, which by itself turns
                ' PrintRequested off.
                _OwnerAddress1 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second owner line is optional both for printing and for OwnerFullAddress.
    ''' </summary>
    Private _OwnerAddress2 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerAddress2")>
    Public Property OwnerAddress2 As String
        Get
            ' The getter returns trimmed text, or an empty string.
            Return _OwnerAddress2
        End Get
        Set(ByVal value As String)
            If _OwnerAddress2 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerAddress2", _OwnerAddress2, value)
                _OwnerAddress2 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' OwnerCity is required by PrintRequested and decides whether OwnerFullAddress places a comma
    ''' before the state.
    ''' </summary>
    Private _OwnerCity As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerCity")>
    Public Property OwnerCity As String
        Get
            ' The getter returns the trimmed city.
            Return _OwnerCity
        End Get
        Set(ByVal value As String)
            If _OwnerCity <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerCity", _OwnerCity, value)
                _OwnerCity = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner state is required for print delivery and is capped at 12 characters by its setter.
    ''' </summary>
    Private _OwnerState As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=12, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerState")>
    Public Property OwnerState As String
        Get
            ' The getter returns the trimmed state.
            Return _OwnerState
        End Get
        Set(ByVal value As String)
            If _OwnerState <> value Then
                ' The limit here is 12 characters, narrower than the 50 allowed for
                ' RentalPropertyState. A spelled-out state name copied from the property side
                ' can throw here.
                If value.Length > 12 Then Throw New FENRIZALib.MaxLengthExceededException(value, 12, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerState", _OwnerState, value)
                _OwnerState = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' OwnerZip is the last of the four fields PrintRequested requires. It is text, so leading
    ''' zeros are kept.
    ''' </summary>
    Private _OwnerZip As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerZip")>
    Public Property OwnerZip As String
        Get
            ' The getter returns the trimmed zip.
            Return _OwnerZip
        End Get
        Set(ByVal value As String)
            If _OwnerZip <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerZip", _OwnerZip, value)
                ' A blank zip is stored as empty, and PrintRequested then returns False.
                _OwnerZip = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner's first telephone is free text, with no format check.
    ''' </summary>
    Private _OwnerTelephone1 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerTelephone1")>
    Public Property OwnerTelephone1 As String
        Get
            ' The getter returns the trimmed number.
            Return _OwnerTelephone1
        End Get
        Set(ByVal value As String)
            If _OwnerTelephone1 <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerTelephone1", _OwnerTelephone1, value)
                _OwnerTelephone1 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second owner telephone is independent of the first and follows the same limit.
    ''' </summary>
    Private _OwnerTelephone2 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerTelephone2")>
    Public Property OwnerTelephone2 As String
        Get
            ' The getter returns the trimmed second number.
            Return _OwnerTelephone2
        End Get
        Set(ByVal value As String)
            If _OwnerTelephone2 <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerTelephone2", _OwnerTelephone2, value)
                _OwnerTelephone2 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner fax is free text of up to 50 characters.
    ''' </summary>
    Private _OwnerFax As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerFax")>
    Public Property OwnerFax As String
        Get
            ' The getter returns the trimmed fax.
            Return _OwnerFax
        End Get
        Set(ByVal value As String)
            If _OwnerFax <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerFax", _OwnerFax, value)
                _OwnerFax = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner email starts empty, which makes EmailRequested False until an address containing
    ''' "@" is set.
    ''' </summary>
    Private _OwnerEmail As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerEmail")>
    Public Property OwnerEmail As String
        Get
            ' The getter returns the trimmed address that FancyOwnerEmail places between angle
            ' brackets.
            Return _OwnerEmail
        End Get
        Set(ByVal value As String)
            If _OwnerEmail <> value Then
                ' EmailRequested and FancyOwnerEmail read this value. The 50-character limit
                ' applies before trimming.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerEmail", _OwnerEmail, value)
                ' Because the trimmed text is stored, the Trim in EmailRequested and
                ' FancyOwnerEmail never finds spaces to remove.
                _OwnerEmail = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts empty while the column default is 'USA'. OwnerFullAddress omits the
    ''' country line in both cases.
    ''' </summary>
    Private _OwnerCountry As String = String.Empty
    ''' <summary>
    ''' Country of user
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Country of user", MaxLength:=20, DefaultValue:="('USA')", NativeType:="varchar", ColumnName:="OwnerCountry")>
    Public Property OwnerCountry As String
        Get
            ' The getter returns the trimmed country. It is empty on a new instance even though
            ' the column default is 'USA'.
            Return _OwnerCountry
        End Get
        Set(ByVal value As String)
            ' "usa" over "USA" counts as a change, although OwnerFullAddress treats both the same.
            If _OwnerCountry <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerCountry", _OwnerCountry, value)
                ' "USA " is stored as "USA", so the country line is still omitted from
                ' OwnerFullAddress.
                _OwnerCountry = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Notes may hold up to 1000 characters. Inner line breaks are kept, and only the ends are
    ''' trimmed.
    ''' </summary>
    Private _AdditionalNotes As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=1000, DefaultValue:="", NativeType:="varchar", ColumnName:="AdditionalNotes")>
    Public Property AdditionalNotes As String
        Get
            ' The getter returns the trimmed notes.
            Return _AdditionalNotes
        End Get
        Set(ByVal value As String)
            If _AdditionalNotes <> value Then
                If value.Length > 1000 Then Throw New FENRIZALib.MaxLengthExceededException(value, 1000, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("AdditionalNotes", _AdditionalNotes, value)
                _AdditionalNotes = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This date has no column default. It reads as Date.MinValue until it is set.
    ''' </summary>
    Private _FirstRentalDateActivity As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FirstRentalDateActivity")>
    Public Property FirstRentalDateActivity As Date
        Get
            ' Callers should test for Date.MinValue before treating this as a real first activity
            ' date.
            Return _FirstRentalDateActivity
        End Get
        Set(ByVal value As Date)
            If _FirstRentalDateActivity <> value Then
                ValueChanged("FirstRentalDateActivity", _FirstRentalDateActivity, value)
                _FirstRentalDateActivity = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts empty while the column default is '0'. Neither value contains "email"
    ''' or "print", so both mean no correspondence by either route.
    ''' </summary>
    Private _CorrespondenceFlag As String = String.Empty
    ''' <summary>
    ''' Flag to indicate that the owner should be notified.  E = Email
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Flag to indicate that the owner should be notified.  E = Email", MaxLength:=5, DefaultValue:="('0')", NativeType:="varchar", ColumnName:="CorrespondenceFlag")>
    Public Property CorrespondenceFlag As String
        Get
            ' The getter returns the trimmed flag. EmailRequested and PrintRequested lowercase it,
            ' so "Email", "EMAIL" and "email" all select email.
            Return _CorrespondenceFlag
        End Get
        Set(ByVal value As String)
            If _CorrespondenceFlag <> value Then
                ' Through this setter the flag is at most 5 characters long. "email" and
                ' "print" are 5 characters each, so a flag set here can satisfy EmailRequested
                ' or PrintRequested but never both.
                If value.Length > 5 Then Throw New FENRIZALib.MaxLengthExceededException(value, 5, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CorrespondenceFlag", _CorrespondenceFlag, value)
                ' The flag is stored trimmed, so " print" becomes "print" and still satisfies
                ' PrintRequested.
                _CorrespondenceFlag = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts at 0 while the column's declared default is 1, so a new instance
    ''' reports 0 units until something sets it.
    ''' </summary>
    Private _NumberUnits As Integer = 0
    ''' <summary>
    ''' Number of Units
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Number of Units", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", ColumnName:="NumberUnits")>
    Public Property NumberUnits As Integer
        Get
            ' The count is returned as stored. It reads 0 on a new instance.
            Return _NumberUnits
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is accepted, including zero and negative numbers. Only a change of value
            ' is reported.
            If _NumberUnits <> value Then
                ValueChanged("NumberUnits", _NumberUnits, value)
                _NumberUnits = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This sales tax number is limited to 20 characters, while StateDorSalesTaxNumber allows 500.
    ''' The two fields are independent.
    ''' </summary>
    Private _SalesTaxNumber As String = String.Empty
    ''' <summary>
    ''' Sales Tax Number
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Sales Tax Number", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="SalesTaxNumber")>
    Public Property SalesTaxNumber As String
        Get
            ' The getter returns the trimmed number text.
            Return _SalesTaxNumber
        End Get
        Set(ByVal value As String)
            If _SalesTaxNumber <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("SalesTaxNumber", _SalesTaxNumber, value)
                _SalesTaxNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The listing number is an Int32, so it holds values up to 2147483647. A value with letters or
    ''' leading zeros cannot be kept in it.
    ''' </summary>
    Private _VRBOListingNumber As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="VRBOListingNumber")>
    Public Property VRBOListingNumber As Integer
        Get
            ' Zero is returned until a listing number is set, because the column has no default.
            Return _VRBOListingNumber
        End Get
        Set(ByVal value As Integer)
            If _VRBOListingNumber <> value Then
                ValueChanged("VRBOListingNumber", _VRBOListingNumber, value)
                _VRBOListingNumber = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The creator's user ID starts at 0, which matches the column default. This class does not
    ''' fill it in itself.
    ''' </summary>
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' User ID that created this record
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID As Integer
        Get
            ' The getter returns the stored creator ID.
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
    ''' The column default is the server time, but the field starts at Date.MinValue. This class
    ''' never stamps a creation time.
    ''' </summary>
    Private _CreateDate As Date = Nothing
    ''' <summary>
    ''' Date and Time of Record Creation
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate As Date
        Get
            ' The getter returns Date.MinValue until a creation date is assigned or loaded.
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
    ''' The modifier's user ID starts at 0. Nothing in this class updates it when other properties
    ''' change.
    ''' </summary>
    Private _ModifyByUserID As Integer = 0
    ''' <summary>
    ''' User ID that was modified
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that was modified", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID As Integer
        Get
            ' The getter returns the stored modifier ID.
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
    ''' Like CreateDate, this starts at Date.MinValue, and no setter in this class updates it when
    ''' other fields are edited.
    ''' </summary>
    Private _ModifyDate As Date = Nothing
    ''' <summary>
    ''' Date the row was last modified
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the row was last modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate As Date
        Get
            ' The getter returns the last assigned modification date.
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
    ''' The unit text starts empty, so PropertyFullAddress adds no unit line until it is set.
    ''' </summary>
    Private _RentalNumberOfUnit As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalNumberOfUnit")>
    Public Property RentalNumberOfUnit As String
        Get
            ' The getter returns trimmed text, which PropertyFullAddress tests with
            ' IsNullOrWhiteSpace.
            Return _RentalNumberOfUnit
        End Get
        Set(ByVal value As String)
            If _RentalNumberOfUnit <> value Then
                ' PropertyFullAddress shows this value as "unit <value>". It is separate from
                ' the NumberUnits count.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalNumberOfUnit", _RentalNumberOfUnit, value)
                _RentalNumberOfUnit = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner's unit text is stored but, unlike the rental unit, OwnerFullAddress does not
    ''' include it.
    ''' </summary>
    Private _OwnerNumberOfUnit As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerNumberOfUnit")>
    Public Property OwnerNumberOfUnit As String
        Get
            ' The getter returns the trimmed owner unit.
            Return _OwnerNumberOfUnit
        End Get
        Set(ByVal value As String)
            If _OwnerNumberOfUnit <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerNumberOfUnit", _OwnerNumberOfUnit, value)
                _OwnerNumberOfUnit = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The bed count is an unchecked Integer. It starts at 0, and the column has no default.
    ''' </summary>
    Private _RentalBedCount As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RentalBedCount")>
    Public Property RentalBedCount As Integer
        Get
            ' The getter returns the stored bed count.
            Return _RentalBedCount
        End Get
        Set(ByVal value As Integer)
            If _RentalBedCount <> value Then
                ValueChanged("RentalBedCount", _RentalBedCount, value)
                _RentalBedCount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner bed count is independent of RentalBedCount and follows the same unchecked rules.
    ''' </summary>
    Private _OwnerBedCount As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="OwnerBedCount")>
    Public Property OwnerBedCount As Integer
        Get
            ' The getter returns the stored owner bed count.
            Return _OwnerBedCount
        End Get
        Set(ByVal value As Integer)
            If _OwnerBedCount <> value Then
                ValueChanged("OwnerBedCount", _OwnerBedCount, value)
                _OwnerBedCount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The rental community text allows 50 characters and is not used by either built address.
    ''' </summary>
    Private _RentalCommunitySub As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RentalCommunitySub")>
    Public Property RentalCommunitySub As String
        Get
            ' The getter returns the trimmed community text.
            Return _RentalCommunitySub
        End Get
        Set(ByVal value As String)
            If _RentalCommunitySub <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RentalCommunitySub", _RentalCommunitySub, value)
                _RentalCommunitySub = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The owner community text mirrors the rental one, with the same 50-character limit.
    ''' </summary>
    Private _OwnerCommunitySub As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="OwnerCommunitySub")>
    Public Property OwnerCommunitySub As String
        Get
            ' The getter returns the trimmed owner community.
            Return _OwnerCommunitySub
        End Get
        Set(ByVal value As String)
            If _OwnerCommunitySub <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("OwnerCommunitySub", _OwnerCommunitySub, value)
                _OwnerCommunitySub = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The integer starts at 0, which matches the column default. No range or existence check is
    ''' made.
    ''' </summary>
    Private _RDCDepartmentId As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="RDCDepartmentId")>
    Public Property RDCDepartmentId As Integer
        Get
            ' The getter returns the stored value.
            Return _RDCDepartmentId
        End Get
        Set(ByVal value As Integer)
            If _RDCDepartmentId <> value Then
                ValueChanged("RDCDepartmentId", _RDCDepartmentId, value)
                _RDCDepartmentId = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The integer starts at 0, which matches the column default. Only a change of value is
    ''' reported.
    ''' </summary>
    Private _RDCClassificationId As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="RDCClassificationId")>
    Public Property RDCClassificationId As Integer
        Get
            ' The getter returns the stored value.
            Return _RDCClassificationId
        End Get
        Set(ByVal value As Integer)
            If _RDCClassificationId <> value Then
                ValueChanged("RDCClassificationId", _RDCClassificationId, value)
                _RDCClassificationId = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' An unset expiry reads as Date.MinValue. The setter does not compare it with
    ''' RDCLicenseBeginDate, so an expiry before the begin date is accepted.
    ''' </summary>
    Private _RDCLicenseExpireDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="RDCLicenseExpireDate")>
    Public Property RDCLicenseExpireDate As Date
        Get
            ' The getter returns the stored expiry, or Date.MinValue.
            Return _RDCLicenseExpireDate
        End Get
        Set(ByVal value As Date)
            If _RDCLicenseExpireDate <> value Then
                ValueChanged("RDCLicenseExpireDate", _RDCLicenseExpireDate, value)
                _RDCLicenseExpireDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' An unset begin date reads as Date.MinValue. It is set independently of the expiry date.
    ''' </summary>
    Private _RDCLicenseBeginDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="RDCLicenseBeginDate")>
    Public Property RDCLicenseBeginDate As Date
        Get
            ' The getter returns the stored begin date.
            Return _RDCLicenseBeginDate
        End Get
        Set(ByVal value As Date)
            If _RDCLicenseBeginDate <> value Then
                ValueChanged("RDCLicenseBeginDate", _RDCLicenseBeginDate, value)
                _RDCLicenseBeginDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column default of an empty string matches this field's initial value, so new and
    ''' defaulted rows agree.
    ''' </summary>
    Private _RDCLicenseNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="RDCLicenseNumber")>
    Public Property RDCLicenseNumber As String
        Get
            ' The getter returns the trimmed license number.
            Return _RDCLicenseNumber
        End Get
        Set(ByVal value As String)
            If _RDCLicenseNumber <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RDCLicenseNumber", _RDCLicenseNumber, value)
                _RDCLicenseNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The comments allow up to 500 characters, with inner line breaks kept.
    ''' </summary>
    Private _RDCLicenseComments As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="('')", NativeType:="varchar", ColumnName:="RDCLicenseComments")>
    Public Property RDCLicenseComments As String
        Get
            ' The getter returns the trimmed comments.
            Return _RDCLicenseComments
        End Get
        Set(ByVal value As String)
            If _RDCLicenseComments <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RDCLicenseComments", _RDCLicenseComments, value)
                _RDCLicenseComments = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The restrictions text allows up to 500 characters and is separate from the comments.
    ''' </summary>
    Private _RDCLicenseRestrictions As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="('')", NativeType:="varchar", ColumnName:="RDCLicenseRestrictions")>
    Public Property RDCLicenseRestrictions As String
        Get
            ' The getter returns the trimmed restrictions text.
            Return _RDCLicenseRestrictions
        End Get
        Set(ByVal value As String)
            If _RDCLicenseRestrictions <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("RDCLicenseRestrictions", _RDCLicenseRestrictions, value)
                _RDCLicenseRestrictions = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The authority code is free text of up to 50 characters. It is not checked against any list.
    ''' </summary>
    Private _TaxAuthorityCode As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="TaxAuthorityCode")>
    Public Property TaxAuthorityCode As String
        Get
            ' The getter returns the trimmed code.
            Return _TaxAuthorityCode
        End Get
        Set(ByVal value As String)
            If _TaxAuthorityCode <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("TaxAuthorityCode", _TaxAuthorityCode, value)
                _TaxAuthorityCode = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The web address is stored as text of up to 150 characters. Its form is not checked.
    ''' </summary>
    Private _WebAddress As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=150, DefaultValue:="('')", NativeType:="varchar", ColumnName:="WebAddress")>
    Public Property WebAddress As String
        Get
            ' The getter returns the trimmed text.
            Return _WebAddress
        End Get
        Set(ByVal value As String)
            If _WebAddress <> value Then
                If value.Length > 150 Then Throw New FENRIZALib.MaxLengthExceededException(value, 150, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("WebAddress", _WebAddress, value)
                _WebAddress = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The locator code allows up to 250 characters of free text.
    ''' </summary>
    Private _PhysicalBusinessLocatorCode As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="('')", NativeType:="varchar", ColumnName:="PhysicalBusinessLocatorCode")>
    Public Property PhysicalBusinessLocatorCode As String
        Get
            ' The getter returns the trimmed locator code.
            Return _PhysicalBusinessLocatorCode
        End Get
        Set(ByVal value As String)
            If _PhysicalBusinessLocatorCode <> value Then
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PhysicalBusinessLocatorCode", _PhysicalBusinessLocatorCode, value)
                _PhysicalBusinessLocatorCode = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is free text of up to 250 characters.
    ''' </summary>
    Private _LicenseNumberState As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="('')", NativeType:="varchar", ColumnName:="LicenseNumberState")>
    Public Property LicenseNumberState As String
        Get
            ' The getter returns the trimmed value.
            Return _LicenseNumberState
        End Get
        Set(ByVal value As String)
            If _LicenseNumberState <> value Then
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("LicenseNumberState", _LicenseNumberState, value)
                _LicenseNumberState = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This number is free text of up to 250 characters.
    ''' </summary>
    Private _FictitiousNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="('')", NativeType:="varchar", ColumnName:="FictitiousNumber")>
    Public Property FictitiousNumber As String
        Get
            ' The getter returns the trimmed number.
            Return _FictitiousNumber
        End Get
        Set(ByVal value As String)
            If _FictitiousNumber <> value Then
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("FictitiousNumber", _FictitiousNumber, value)
                _FictitiousNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This date is independent of Status. Setting it does not change the status code, and reaching
    ''' it does not either.
    ''' </summary>
    Private _RentalBecomesInactiveDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="RentalBecomesInactiveDate")>
    Public Property RentalBecomesInactiveDate As Date
        Get
            ' The getter returns Date.MinValue until the date is set.
            Return _RentalBecomesInactiveDate
        End Get
        Set(ByVal value As Date)
            If _RentalBecomesInactiveDate <> value Then
                ValueChanged("RentalBecomesInactiveDate", _RentalBecomesInactiveDate, value)
                _RentalBecomesInactiveDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This integer link is separate from ParentRentalProperties, which returns the containing
    ''' collection. Zero is the default, and no check stops it from equalling this record's own ID.
    ''' </summary>
    Private _ParentRentalPropertyId As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ParentRentalPropertyId")>
    Public Property ParentRentalPropertyId As Integer
        Get
            ' The getter returns the stored link.
            Return _ParentRentalPropertyId
        End Get
        Set(ByVal value As Integer)
            If _ParentRentalPropertyId <> value Then
                ValueChanged("ParentRentalPropertyId", _ParentRentalPropertyId, value)
                _ParentRentalPropertyId = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The county license number is limited to 20 characters, far less than the 500 allowed for the
    ''' other license fields below.
    ''' </summary>
    Private _BTR_CountyLicenseNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="BTR_CountyLicenseNumber")>
    Public Property BTR_CountyLicenseNumber As String
        Get
            ' The getter returns the trimmed number.
            Return _BTR_CountyLicenseNumber
        End Get
        Set(ByVal value As String)
            If _BTR_CountyLicenseNumber <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("BTR_CountyLicenseNumber", _BTR_CountyLicenseNumber, value)
                _BTR_CountyLicenseNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The zone code is free text of up to 250 characters.
    ''' </summary>
    Private _ZoneCode As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="ZoneCode")>
    Public Property ZoneCode As String
        Get
            ' The getter returns the trimmed zone code.
            Return _ZoneCode
        End Get
        Set(ByVal value As String)
            If _ZoneCode <> value Then
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("ZoneCode", _ZoneCode, value)
                _ZoneCode = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three platform name fields are independent slots of up to 500 characters each. Nothing
    ''' keeps them distinct or fills them in order.
    ''' </summary>
    Private _PlatformName1 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="PlatformName1")>
    Public Property PlatformName1 As String
        Get
            ' The getter returns the trimmed first platform name.
            Return _PlatformName1
        End Get
        Set(ByVal value As String)
            If _PlatformName1 <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PlatformName1", _PlatformName1, value)
                _PlatformName1 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The second slot follows the same rules as the first and may be set while the first is empty.
    ''' </summary>
    Private _PlatformName2 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="PlatformName2")>
    Public Property PlatformName2 As String
        Get
            ' The getter returns the trimmed second platform name.
            Return _PlatformName2
        End Get
        Set(ByVal value As String)
            If _PlatformName2 <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PlatformName2", _PlatformName2, value)
                _PlatformName2 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The third slot has the same 500-character limit.
    ''' </summary>
    Private _PlatformName3 As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="PlatformName3")>
    Public Property PlatformName3 As String
        Get
            ' The getter returns the trimmed third platform name.
            Return _PlatformName3
        End Get
        Set(ByVal value As String)
            If _PlatformName3 <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("PlatformName3", _PlatformName3, value)
                _PlatformName3 = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is free text of up to 500 characters.
    ''' </summary>
    Private _DBRALicense As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="DBRALicense")>
    Public Property DBRALicense As String
        Get
            ' The getter returns the trimmed value.
            Return _DBRALicense
        End Get
        Set(ByVal value As String)
            If _DBRALicense <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("DBRALicense", _DBRALicense, value)
                _DBRALicense = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This state number is kept apart from SalesTaxNumber and may hold up to 500 characters.
    ''' </summary>
    Private _StateDorSalesTaxNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="StateDorSalesTaxNumber")>
    Public Property StateDorSalesTaxNumber As String
        Get
            ' The getter returns the trimmed number.
            Return _StateDorSalesTaxNumber
        End Get
        Set(ByVal value As String)
            If _StateDorSalesTaxNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("StateDorSalesTaxNumber", _StateDorSalesTaxNumber, value)
                _StateDorSalesTaxNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The license number is free text of up to 500 characters. Its format is not checked.
    ''' </summary>
    Private _DriverLicenseNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="DriverLicenseNumber")>
    Public Property DriverLicenseNumber As String
        Get
            ' The getter returns the trimmed number.
            Return _DriverLicenseNumber
        End Get
        Set(ByVal value As String)
            If _DriverLicenseNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("DriverLicenseNumber", _DriverLicenseNumber, value)
                _DriverLicenseNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The issuing state is free text of up to 500 characters. It is separate from OwnerState and
    ''' RentalPropertyState.
    ''' </summary>
    Private _StateIssued As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="StateIssued")>
    Public Property StateIssued As String
        Get
            ' The getter returns the trimmed issuing state.
            Return _StateIssued
        End Get
        Set(ByVal value As String)
            If _StateIssued <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("StateIssued", _StateIssued, value)
                _StateIssued = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The registration number allows up to 500 characters of free text.
    ''' </summary>
    Private _CityRentalRegistrationNumber As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="CityRentalRegistrationNumber")>
    Public Property CityRentalRegistrationNumber As String
        Get
            ' The getter returns the trimmed registration number.
            Return _CityRentalRegistrationNumber
        End Get
        Set(ByVal value As String)
            If _CityRentalRegistrationNumber <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CityRentalRegistrationNumber", _CityRentalRegistrationNumber, value)
                _CityRentalRegistrationNumber = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is free text of up to 500 characters. It is not used by either built address.
    ''' </summary>
    Private _CityOf As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="CityOf")>
    Public Property CityOf As String
        Get
            ' The getter returns the trimmed value.
            Return _CityOf
        End Get
        Set(ByVal value As String)
            If _CityOf <> value Then
                If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("CityOf", _CityOf, value)
                _CityOf = value.Trim
            End If
        End Set
    End Property

#End Region

End Class
