' Holds the rental property records of one account and supplies helpers around them: an owner
' email recipient list, spreadsheet column guides and imports, account-level deletes and status
' changes, and index-based loads and lookups. Two nested enums describe two spreadsheet layouts.
' Each member's value is a zero-based column position, and each member carries a Description and
' an ImportField attribute; the List and Import methods read these by reflection, so enum order
' defines the file layout. An import validates every non-blank row against a throwaway record
' first. Only if the caller's StringBuilder is still empty does it delete today's properties on
' the parent account and create and save one new record per row.
Imports System.ComponentModel
Imports System.Text
Imports FENRIZA.CSLib
Imports FENRIZA.Shared
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' Maps the collection to tblRentalProperty with cRentalProperty as its item type; audit and modify
''' tracking are left on.
''' </summary>
<Serializable(),
FENRIZATableInfo("tblRentalProperty", "General Rental Property Information", FENRIZATableInfo.eClassType.Business, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRentalProperty", CollectionClassName:="cRentalProperties", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cRentalProperties
    Inherits ExciseBaseDataCollection(Of cRentalProperty)

    ''' <summary>
    ''' Walks the loaded items and, for each one with EmailRequested set, appends its owner address
    ''' unless it matches excludeEmail or was already added. It builds two parallel
    ''' semicolon-separated strings, one from FancyOwnerEmail and one from OwnerEmail, and returns
    ''' the fancy one unless it is too long. excludeEmail must not be Nothing, because its Length is
    ''' read near the end.
    ''' </summary>
    Public Function GetRequiredEmails(excludeEmail As String) As String
        ' Remembers the upper-cased, trimmed addresses already added, so duplicates that differ
        ' only in case or surrounding spaces are skipped.
        Dim listEmails As New Specialized.StringCollection
        Dim emailAddressesNoFancy As New StringBuilder()
        Dim emailAddressesFancy As New StringBuilder()

        Dim retVal As String
        For Each loRentalProperty As cRentalProperty In Me
            If loRentalProperty.EmailRequested Then
                If (String.Compare(loRentalProperty.OwnerEmail, excludeEmail, True) <> 0) Then
                    Dim adviseOfShutdown As Boolean = True
                    ' Linear scan of the addresses added so far; the first match clears the flag
                    ' and ends the scan.
                    For Each loExcludeName As String In listEmails
                        If (loExcludeName.ToUpper.Trim = loRentalProperty.OwnerEmail.ToUpper.Trim) Then
                            adviseOfShutdown = False
                            Exit For
                        End If
                    Next
                    If (adviseOfShutdown) Then
                        listEmails.Add(loRentalProperty.OwnerEmail.ToUpper.Trim)

                        ' Both builders get their separator together, so they always hold the same
                        ' addresses in the same order, differing only in form.
                        If (emailAddressesFancy.Length > 0) Then
                            emailAddressesFancy.Append(";")
                            emailAddressesNoFancy.Append(";")
                        End If
                        emailAddressesFancy.Append(loRentalProperty.FancyOwnerEmail.Trim)
                        emailAddressesNoFancy.Append(loRentalProperty.OwnerEmail.Trim)
                    End If
                End If
            End If
        Next

        retVal = emailAddressesFancy.ToString()

        ' Falls back to the plain addresses when fancy text plus 20 plus the excluded address
        ' would pass 255 characters. Example: a 240-character fancy list with a 10-character
        ' excludeEmail gives 240 + 20 + 10 = 270 > 255, so the plain list is returned. The plain
        ' list is returned whatever its own length.
        If (retVal.Length + 20 + excludeEmail.Length > 255) Then
            retVal = emailAddressesNoFancy.ToString
        End If

        listEmails.Clear()

        Return (retVal)
    End Function
    ''' <summary>
    ''' Removes the parent account's rental properties whose createdate falls on the database
    ''' server's current date. It works on a separate collection, so the items loaded in this one
    ''' are not touched. ParentItem must be set, since its ID selects the account.
    ''' </summary>
    Public Sub DeleteExistingProperties(ByVal idDeleteExistingProperties As Boolean)


        Dim accountId As Long = Me.ParentItem.ID


        'Delete the rental properties of the account that were created today.
        Dim loRentals As New cRentalProperties(Me._DB, Me.GlobalClass)
        ' Casting both sides to DATE compares only the calendar day, so every row created since
        ' midnight by the server clock matches, whatever its time.
        loRentals.Load(String.Format("select * from tblRentalProperty WITH(NOLOCK) WHERE AccountId={0} and  CAST(createdate AS DATE) = CAST(GETDATE() AS DATE)", accountId))
        ' IDs are gathered first and deleted in a second loop, so nothing is deleted while
        ' loRentals is being enumerated.
        Dim optimizedIdsToDelete As New List(Of Long)
        For Each loRental As cRentalProperty In loRentals

            'Today's properties are deleted whatever the flag says.
            Dim lbDelete As Boolean = idDeleteExistingProperties
            lbDelete = True

            If (lbDelete) Then


                optimizedIdsToDelete.Add(loRental.RentalPropertyID)

            End If

        Next

        For Each rentalPropertyId In optimizedIdsToDelete

            Dim loRental As New cRentalProperty(Me._DB, Me.GlobalClass)

            ' Each record is reloaded by its own ID before deleting. Load takes an Int32 here, so
            ' an ID above Int32.MaxValue raises OverflowException and stops the remaining deletes.
            loRental.Load(Convert.ToInt32(rentalPropertyId))
            loRental.Delete(True)

        Next

    End Sub
    ''' <summary>
    ''' Layout of the 24-column file, A through X. Member values run 0 to 23 and are used directly
    ''' as DataRow column indexes. The letters in the descriptions match these positions.
    ''' </summary>
    Enum ExcelImportColumnIndexesWith24Columns
        <System.ComponentModel.Description("Social Security or Federal Tax ID Number (A)"),
        cRentalProperties.ImportField("TID")> SSN = 0
        <System.ComponentModel.Description("Property Name (B)"),
        cRentalProperties.ImportField("RentalPropertyName", Required:=True)> PropertyName = SSN + 1
        <System.ComponentModel.Description("Address Line 1 of Property Location (C)"),
        cRentalProperties.ImportField("RentalPropertyAddress1", Required:=True)> BusinessAddress1 = PropertyName + 1
        <System.ComponentModel.Description("Address Line 2 of Property Location (D)"),
        cRentalProperties.ImportField("RentalPropertyAddress2")> BusinessAddress2 = BusinessAddress1 + 1
        <System.ComponentModel.Description("City of Property Location (E)"),
        cRentalProperties.ImportField("RentalPropertyCity", Required:=True)> CityOfBusiness = BusinessAddress2 + 1
        <System.ComponentModel.Description("State of Property Location (F)"),
        cRentalProperties.ImportField("RentalPropertyState")> StateOfBusiness = CityOfBusiness + 1
        <System.ComponentModel.Description("Zip Code for Property Location (G)"),
        cRentalProperties.ImportField("RentalPropertyZip")> ZipBusiness = StateOfBusiness + 1
        <System.ComponentModel.Description("Primary Telephone for the Property (H)"),
        cRentalProperties.ImportField("RentalPropertyTelephone1")> PrimaryBusinessTelephone = ZipBusiness + 1
        ''' <summary>
        ''' The only member with a business type lookup group; the imports check its values against
        ''' that lookup and zero-pad numeric entries.
        ''' </summary>
        <System.ComponentModel.Description("Property Type associated with this account Group (I)"),
        cRentalProperties.ImportField("BusinessType", LookupGroup:="businesstype")> BusinessType = PrimaryBusinessTelephone + 1
        <System.ComponentModel.Description("Parcel ID (J)"),
        cRentalProperties.ImportField("ParcelID")> ParcelID = BusinessType + 1
        <System.ComponentModel.Description("Name of the Property Owner (K)"),
        cRentalProperties.ImportField("OwnerName")> NameOfPropertyOwner = ParcelID + 1
        ''' <summary>
        ''' The owner business type lookup group has no special numeric handling in the imports, so
        ''' its values must match a lookup code or description as typed.
        ''' </summary>
        <System.ComponentModel.Description("Owner Business Type (L)"),
        cRentalProperties.ImportField("OwnerBusinessType", LookupGroup:="ownerbusinesstype")> OwnerBusinessType = NameOfPropertyOwner + 1
        <System.ComponentModel.Description("Address Line 1 of the Owner (M)"),
        cRentalProperties.ImportField("OwnerAddress1")> OwnerAddress1 = OwnerBusinessType + 1
        <System.ComponentModel.Description("Address Line 2 of the Owner (N)"),
        cRentalProperties.ImportField("OwnerAddress2")> OwnerAddress2 = OwnerAddress1 + 1
        <System.ComponentModel.Description("City of the Owner (O)"),
        cRentalProperties.ImportField("OwnerCity")> OwnerCity = OwnerAddress2 + 1
        <System.ComponentModel.Description("State of the Owner (P)"),
        cRentalProperties.ImportField("OwnerState")> OwnerState = OwnerCity + 1
        <System.ComponentModel.Description("Zip Code of the Owner (Q)"),
        cRentalProperties.ImportField("OwnerZip")> OwnerZipCode = OwnerState + 1
        <System.ComponentModel.Description("Phone Number of the Owner (R)"),
        cRentalProperties.ImportField("OwnerTelephone1")> OwnerTelephone = OwnerZipCode + 1
        <System.ComponentModel.Description("2nd Phone Number of the Owner (S)"),
        cRentalProperties.ImportField("OwnerTelephone2")> OwnerTelephone2 = OwnerTelephone + 1
        <System.ComponentModel.Description("Fax number of the owner (T)"),
        cRentalProperties.ImportField("OwnerFax")> OwnerFax = OwnerTelephone2 + 1
        <System.ComponentModel.Description("Email address of the Owner (U)"),
        cRentalProperties.ImportField("OwnerEmail")> OwnerEmail = OwnerFax + 1
        <System.ComponentModel.Description("Owner Country (V)"),
        cRentalProperties.ImportField("OwnerCountry")> OwnerCountry = OwnerEmail + 1
        <System.ComponentModel.Description("Number of Units (W)"),
        cRentalProperties.ImportField("NumberUnits")> NumberUnits = OwnerCountry + 1
        <System.ComponentModel.Description("Sales Tax Number (X)"),
        cRentalProperties.ImportField("SalesTaxNumber")> SalesTaxNumber = NumberUnits + 1
    End Enum
    ''' <summary>
    ''' Longer layout with VRBO, BedCount and Refercence after PropertyName, RentalNumberOfUnit
    ''' after BusinessAddress2 and Community after ZipBusiness. Member values run from 0 for SSN to
    ''' 28 for SalesTaxNumber. ListColumns28 prints each member's position (value + 1) beside its
    ''' description, so that printed number, not any letter inside the description text, gives the
    ''' column position.
    ''' </summary>
    Enum ExcelImportColumnIndexesWith28Columns
        <System.ComponentModel.Description("Social Security or Federal Tax ID Number (A)"),
         cRentalProperties.ImportField("TID")> SSN = 0
        <System.ComponentModel.Description("Property Name (B)"),
         cRentalProperties.ImportField("RentalPropertyName", Required:=True)> PropertyName = SSN + 1
        <System.ComponentModel.Description("VRBO #"),
         cRentalProperties.ImportField("VRBOListingNumber", Required:=False)> VRBO = PropertyName + 1
        <System.ComponentModel.Description("BedCount"),
         cRentalProperties.ImportField("RentalBedCount")> BedCount = VRBO + 1
        <System.ComponentModel.Description("Refercence"),
         cRentalProperties.ImportField("PropertyReference")> Refercence = BedCount + 1
        <System.ComponentModel.Description("Address Line 1 of Property Location (C)"),
         cRentalProperties.ImportField("RentalPropertyAddress1", Required:=True)> BusinessAddress1 = Refercence + 1
        <System.ComponentModel.Description("Address Line 2 of Property Location (D)"),
         cRentalProperties.ImportField("RentalPropertyAddress2")> BusinessAddress2 = BusinessAddress1 + 1
        <System.ComponentModel.Description("Number Of Unit"),
         cRentalProperties.ImportField("RentalNumberOfUnit")> RentalNumberOfUnit = BusinessAddress2 + 1
        <System.ComponentModel.Description("City of Property Location (E)"),
         cRentalProperties.ImportField("RentalPropertyCity", Required:=True)> CityOfBusiness = RentalNumberOfUnit + 1
        <System.ComponentModel.Description("State of Property Location (F)"),
         cRentalProperties.ImportField("RentalPropertyState")> StateOfBusiness = CityOfBusiness + 1
        <System.ComponentModel.Description("Zip Code for Property Location (G)"),
         cRentalProperties.ImportField("RentalPropertyZip")> ZipBusiness = StateOfBusiness + 1
        ''' <summary>
        ''' Only this member's field is cut at the first space when saved; see ExcelDatasetImport28.
        ''' </summary>
        <System.ComponentModel.Description("Community"),
         cRentalProperties.ImportField("RentalCommunitySub")> Community = ZipBusiness + 1
        <System.ComponentModel.Description("Primary Telephone for the Property (H)"),
         cRentalProperties.ImportField("RentalPropertyTelephone1")> PrimaryBusinessTelephone = Community + 1
        <System.ComponentModel.Description("Property Type associated with this account Group (I)"),
         cRentalProperties.ImportField("BusinessType", LookupGroup:="businesstype")> BusinessType = PrimaryBusinessTelephone + 1
        <System.ComponentModel.Description("Parcel ID (J)"),
         cRentalProperties.ImportField("ParcelID")> ParcelID = BusinessType + 1
        <System.ComponentModel.Description("Name of the Property Owner (K)"),
         cRentalProperties.ImportField("OwnerName")> NameOfPropertyOwner = ParcelID + 1
        <System.ComponentModel.Description("Owner Business Type (L)"),
         cRentalProperties.ImportField("OwnerBusinessType", LookupGroup:="ownerbusinesstype")> OwnerBusinessType = NameOfPropertyOwner + 1
        <System.ComponentModel.Description("Address Line 1 of the Owner (M)"),
         cRentalProperties.ImportField("OwnerAddress1")> OwnerAddress1 = OwnerBusinessType + 1
        <System.ComponentModel.Description("Address Line 2 of the Owner (N)"),
         cRentalProperties.ImportField("OwnerAddress2")> OwnerAddress2 = OwnerAddress1 + 1
        <System.ComponentModel.Description("City of the Owner (O)"),
         cRentalProperties.ImportField("OwnerCity")> OwnerCity = OwnerAddress2 + 1
        <System.ComponentModel.Description("State of the Owner (P)"),
         cRentalProperties.ImportField("OwnerState")> OwnerState = OwnerCity + 1
        <System.ComponentModel.Description("Zip Code of the Owner (Q)"),
         cRentalProperties.ImportField("OwnerZip")> OwnerZipCode = OwnerState + 1
        <System.ComponentModel.Description("Phone Number of the Owner (R)"),
         cRentalProperties.ImportField("OwnerTelephone1")> OwnerTelephone = OwnerZipCode + 1
        <System.ComponentModel.Description("2nd Phone Number of the Owner (S)"),
         cRentalProperties.ImportField("OwnerTelephone2")> OwnerTelephone2 = OwnerTelephone + 1
        <System.ComponentModel.Description("Fax number of the owner (T)"),
         cRentalProperties.ImportField("OwnerFax")> OwnerFax = OwnerTelephone2 + 1
        <System.ComponentModel.Description("Email address of the Owner (U)"),
         cRentalProperties.ImportField("OwnerEmail")> OwnerEmail = OwnerFax + 1
        <System.ComponentModel.Description("Owner Country (V)"),
         cRentalProperties.ImportField("OwnerCountry")> OwnerCountry = OwnerEmail + 1
        <System.ComponentModel.Description("Number of Units (W)"),
         cRentalProperties.ImportField("NumberUnits")> NumberUnits = OwnerCountry + 1
        <System.ComponentModel.Description("Sales Tax Number (X)"),
         cRentalProperties.ImportField("SalesTaxNumber")> SalesTaxNumber = NumberUnits + 1
    End Enum
    ''' <summary>
    ''' Marks an enum member with the record field it fills. FieldName is passed to FieldByName and
    ''' FieldAttributes, Required makes a blank cell an error, and a non-empty LookupGroup means the
    ''' cell must match a lookup entry. Named arguments such as Required:= and LookupGroup:= in the
    ''' enums set these properties after the constructor runs.
    ''' </summary>
    <AttributeUsage(AttributeTargets.All, Inherited:=True, AllowMultiple:=False)>
    Public Class ImportField
        Inherits Attribute
        ''' <summary>
        ''' The defaults mean "not required" and "no lookup", so an enum member that gives only a
        ''' field name is optional free text.
        ''' </summary>
        Private _FieldName As String = ""
        Private _Required As Boolean = False
        Private _LookupGroup As String = ""

        Public Sub New(pFieldName As String)
            _FieldName = pFieldName
        End Sub
        Public Property FieldName() As String
            Get
                Return (_FieldName)
            End Get
            Set(value As String)
                _FieldName = value
            End Set
        End Property

        Public Property Required() As Boolean
            Get
                Return (_Required)
            End Get
            Set(value As Boolean)
                _Required = value
            End Set
        End Property

        Public Property LookupGroup() As String
            Get
                Return (_LookupGroup)
            End Get
            Set(value As String)
                _LookupGroup = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Appends a numbered guide to the 24-column layout. Each line shows the position (enum value +
    ''' 1) and the description; lookup columns are followed by their allowed codes and descriptions,
    ''' prefixed " ** ". Every member must carry both attributes, because neither fetched attribute
    ''' is checked for Nothing before use.
    ''' </summary>
    Public Sub ListColumns24(ByVal psbText As StringBuilder)
        psbText.AppendLine("Row 1 is skipped, used for column headers.  Columns Expected:")
        For Each llColumnIndex As ExcelImportColumnIndexesWith24Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns))
            Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())

            ' GetCustomAttributes with inherit False returns the attributes declared on this enum
            ' field; GetFirstInArray takes the first one, and AllowMultiple False keeps it to a
            ' single ImportField.
            Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
            Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)


            ' The enum plus 1 becomes an Integer before concatenation. Example: SSN (0) prints as
            ' "1 - Social Security or Federal Tax ID Number (A)".
            psbText.AppendLine(llColumnIndex + 1 & " - " & loDescription.Description)
            If (lattr.LookupGroup <> "") Then
                psbText.AppendLine(" * Value for """ & loDescription.Description & """ must be one of these: ")
                GlobalClass.Lookups.GetListOfCodeDescriptionsForGroup(lattr.LookupGroup, psbText, " ** ", False)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Same guide as ListColumns24, built from the 28-column enum, so positions run 1 to 29.
    ''' </summary>
    Public Sub ListColumns28(ByVal psbText As StringBuilder)
        psbText.AppendLine("Row 1 is skipped, used for column headers.  Columns Expected:")
        For Each llColumnIndex As ExcelImportColumnIndexesWith28Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns))
            Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())

            Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
            Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)


            psbText.AppendLine(llColumnIndex + 1 & " - " & loDescription.Description)
            If (lattr.LookupGroup <> "") Then
                psbText.AppendLine(" * Value for """ & loDescription.Description & """ must be one of these: ")
                GlobalClass.Lookups.GetListOfCodeDescriptionsForGroup(lattr.LookupGroup, psbText, " ** ", False)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Imports the first table of dsData into new records of the parent account using the 24-column
    ''' layout. The caller's psbErrors acts as the pass/fail switch. It returns True only if
    ''' psbErrors is empty at the end, so text the caller put there beforehand also blocks the
    ''' import. Errors in the final saving pass are only logged, so they do not change the result.
    ''' </summary>
    Public Function ExcelDatasetImport24(ByVal dsData As DataSet, ByVal psbErrors As System.Text.StringBuilder, ByVal idDeleteExistingProperties As Boolean) As Boolean
        Dim dt1 As Data.DataTable = dsData.Tables(0)

        Dim liExcelRowIndex As Integer = 0
        Dim liErrorCount As Integer = 0


        ' Both shape checks always run and may both append. Neither returns early; the Length = 0
        ' test below is what stops processing.
        If (dt1.Rows.Count < 1) Then
            psbErrors.AppendLine("The file needs to contain at least one line of data to be imported.")
            ListColumns24(psbErrors)
        End If
        ' GetFields on an enum type returns its public value__ instance field plus one static
        ' field per member, so subtracting 1 gives the member count. Here that is 25 - 1 = 24
        ' required columns.
        If (dt1.Columns.Count < GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns).GetFields.Length - 1) Then
            psbErrors.AppendLine("Input File must have at least " & (GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns).GetFields.Length - 1).ToString & " Columns.  The file you imported only has " & dt1.Columns.Count & ".")
            ListColumns24(psbErrors)
        End If

        If (psbErrors.Length = 0) Then
            ' Values are assigned to this unsaved record during validation only to see whether
            ' conversion to each field's type throws. The saving pass also reads its field types.
            Dim loDummy As New cRentalProperty(Me._DB, Me.GlobalClass)

            For Each ldrPropertyRow As Data.DataRow In dt1.Rows
                ' Counts blank cells across the mapped columns. A row is treated as empty only if
                ' every one of them is blank. Example: 23 blank of 24 gives 23 < 24, so the row is
                ' validated and imported.
                Dim liBlankCounter As Integer = 0
                'Skip empty rows.
                For Each layFirstRow As ExcelImportColumnIndexesWith24Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns))
                    If (StringUtils.GetString(ldrPropertyRow(layFirstRow), "").Trim = "") Then
                        liBlankCounter = liBlankCounter + 1
                    End If
                Next

                If (liBlankCounter >= GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns).GetFields.Length - 1) Then
                    'Can't Check Blank lines in middle of data, don't plan to.
                Else
                    For Each llColumnIndex As ExcelImportColumnIndexesWith24Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns))
                        Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())

                        Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
                        Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)

                        ' Indexing the DataRow by the enum value reads the column at that
                        ' zero-based position, so the cells are matched by position, not by header
                        ' name.
                        Dim lsDataFromfile As String = StringUtils.GetString(ldrPropertyRow(llColumnIndex), "").Trim
                        ' A blank required cell is reported and skips the remaining checks. A
                        ' blank optional cell still goes through the length check and the trial
                        ' assignment.
                        If (lsDataFromfile = "" AndAlso lattr.Required) Then
                            ' Row numbers are liExcelRowIndex + 2, which allows for the header row
                            ' and one-based counting: the first data row reports as Row# 2. Blank
                            ' rows are not counted, so numbers after a skipped row can be off,
                            ' which is why messages say On/Near.
                            psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " is blank.  Data Input required.")
                            liErrorCount = liErrorCount + 1
                        Else
                            ' MaxLength comes from the column metadata for the target field; 0 or
                            ' less disables the check. Example: MaxLength 50 with a 62-character
                            ' cell is reported as too long.
                            Dim loColAttr As DBColumn = Me.FieldAttributes(lattr.FieldName)
                            If (loColAttr.MaxLength > 0 AndAlso lsDataFromfile.Length > loColAttr.MaxLength) Then
                                psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " is too long.  Max length is: " & loColAttr.MaxLength & " data in column is " & lsDataFromfile.Length & " characters """ & lsDataFromfile & """")
                                liErrorCount = liErrorCount + 1
                            Else

                                'Check that it has a lookup value.
                                Dim lbSetData As Boolean = True
                                ' Lookups are checked only for non-empty cells. For the business
                                ' type group a numeric entry is padded to two digits, so "7"
                                ' becomes "07" while "12" stays "12", before being matched by code
                                ' or description. A Nothing result means no match.
                                If (lattr.LookupGroup <> "" AndAlso lsDataFromfile <> "") Then
                                    If String.Compare(lattr.LookupGroup, "businesstype") = 0 AndAlso IsNumeric(lsDataFromfile) Then
                                        lsDataFromfile = CIntFromObj(lsDataFromfile).ToString("00")
                                    End If
                                    Dim loLookupBusinessType As cLookup = GlobalClass.Lookups.GetByCodeOrDescription(lsDataFromfile, lattr.LookupGroup)

                                    If (loLookupBusinessType Is Nothing) Then
                                        psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an invalid value of """ & lsDataFromfile & """. It Must Be one of: ")
                                        GlobalClass.Lookups.GetListOfCodeDescriptionsForGroup(lattr.LookupGroup, psbErrors, " * ", False)
                                        liErrorCount = liErrorCount + 1
                                        lbSetData = False
                                    End If

                                End If

                                If (lbSetData = True) Then
                                    Try
                                        ' FilterDBNull is handed the type of the field's current
                                        ' value and the cell text. Any exception while converting
                                        ' or assigning becomes a row error instead of ending the
                                        ' import.
                                        loDummy.FieldByName(lattr.FieldName) = FilterDBNull(loDummy.FieldByName(lattr.FieldName).GetType, lsDataFromfile)
                                    Catch ex As Exception
                                        psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an error setting value to """ & lsDataFromfile & """: " & ex.Message)
                                        liErrorCount = liErrorCount + 1
                                    End Try
                                End If
                            End If
                        End If

                        ' Checked after every cell; Exit For leaves only the column loop.
                        If (liErrorCount > 25) Then
                            psbErrors.AppendLine("More than 25 Errors have been found, aborting import.")
                            Exit For
                        End If
                    Next
                    ' Ends validation after the first row that added any error text, so the
                    ' messages describe that row alone and later rows are not checked.
                    If (psbErrors.Length > 0) Then
                        Exit For
                    End If

                    ' Counts only non-blank rows; this drives the Row# figure in messages.
                    liExcelRowIndex = liExcelRowIndex + 1
                End If

            Next
            loDummy.Dispose()

            '*****Dish out the Data into the real rows.*****

            'first have to delete the rows on the account that were created today.
            If (psbErrors.Length = 0) Then
                ' Runs only after the whole file passed validation and before any new record is
                ' saved. Rows created today for this account, including those from an earlier
                ' import the same day, are removed first.
                DeleteExistingProperties(idDeleteExistingProperties)
            End If

            If (psbErrors.Length = 0) Then

                liExcelRowIndex = 0
                ' Second pass over the same rows with the same blank-row rule, so exactly the rows
                ' that were validated are created.
                For Each ldrPropertyRow As Data.DataRow In dt1.Rows
                    Dim liBlankCounter As Integer = 0
                    'Skip empty rows.
                    For Each layFirstRow As ExcelImportColumnIndexesWith24Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns))
                        If (StringUtils.GetString(ldrPropertyRow(layFirstRow), "").Trim = "") Then
                            liBlankCounter = liBlankCounter + 1
                        End If
                    Next

                    If (liBlankCounter >= GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns).GetFields.Length - 1) Then
                        'Can't Check Blank lines in middle of data, don't plan to.
                    Else

                        ' A fresh record for each non-blank row; its fields are filled from the
                        ' row below.
                        Dim loPropertyToImport As cRentalProperty = Me.CreateNew

                        For Each llColumnIndex As ExcelImportColumnIndexesWith24Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith24Columns))
                            Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())


                            Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
                            Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)

                            Dim lsDataFromfile As String = StringUtils.GetString(ldrPropertyRow(llColumnIndex), "").Trim
                            Try
                                ' Lookup columns store the matched lookup's Code, so a file
                                ' holding a description is saved as that description's code. Blank
                                ' lookup cells leave the field unset.
                                If (lattr.LookupGroup <> "") Then
                                    If String.Compare(lattr.LookupGroup, "businesstype") = 0 AndAlso IsNumeric(lsDataFromfile) Then
                                        lsDataFromfile = CIntFromObj(lsDataFromfile).ToString("00")
                                    End If
                                    If (lsDataFromfile.Trim <> "") Then
                                        Dim loLookupBusinessType As cLookup = GlobalClass.Lookups.GetByCodeOrDescription(lsDataFromfile, lattr.LookupGroup)

                                        ' Validation already rejected unmatched values, so a
                                        ' lookup is expected here. If it returns Nothing, reading
                                        ' Code throws and the cell is logged and skipped.
                                        loPropertyToImport.FieldByName(lattr.FieldName) = loLookupBusinessType.Code
                                    End If
                                Else
                                    ' Converted with loDummy's field type, as in validation, so
                                    ' the same conversion rules apply to the saved record.
                                    loPropertyToImport.FieldByName(lattr.FieldName) = FilterDBNull(loDummy.FieldByName(lattr.FieldName).GetType, lsDataFromfile)
                                End If

                            Catch ex As Exception
                                ' Failures here are written only to the log as warnings and not to
                                ' psbErrors. The row is still saved with whatever fields were set.
                                GlobalClass.LogMessage("During Real Import (Partial Data may be brought in) On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an error setting value to """ & lsDataFromfile & """: " & ex.Message,
                                                       ex, TraceEventType.Warning)
                            End Try
                        Next

                        ' Status and AccountID come from code, not from the file: every imported
                        ' property starts active and belongs to the parent item's account.
                        loPropertyToImport.Status = "A"
                        loPropertyToImport.AccountID = Me.ParentItem.ID

                        ' Each row is saved on its own. An exception from Save leaves the earlier
                        ' rows saved and today's older rows already deleted.
                        loPropertyToImport.Save()

                        liExcelRowIndex = liExcelRowIndex + 1
                    End If

                Next

            End If
        End If
        ' True means the validation passed and the save pass ran; it does not mean every cell was
        ' stored.
        Return (psbErrors.Length = 0)
    End Function
    ''' <summary>
    ''' Same two-pass import as ExcelDatasetImport24, driven by the 28-column enum. It also cuts the
    ''' community value at its first space before saving.
    ''' </summary>
    Public Function ExcelDatasetImport28(ByVal dsData As DataSet, ByVal psbErrors As System.Text.StringBuilder, ByVal idDeleteExistingProperties As Boolean) As Boolean
        Dim dt1 As Data.DataTable = dsData.Tables(0)

        Dim liExcelRowIndex As Integer = 0
        Dim liErrorCount As Integer = 0


        If (dt1.Rows.Count < 1) Then
            psbErrors.AppendLine("The file needs to contain at least one line of data to be imported.")
            ListColumns28(psbErrors)
        End If
        ' The enum has 29 members, so GetFields gives 30 fields and the file must have at least 29
        ' columns.
        If (dt1.Columns.Count < GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns).GetFields.Length - 1) Then
            psbErrors.AppendLine("Input File must have at least " & (GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns).GetFields.Length - 1).ToString & " Columns.  The file you imported only has " & dt1.Columns.Count & ".")
            ListColumns28(psbErrors)
        End If

        If (psbErrors.Length = 0) Then
            Dim loDummy As New cRentalProperty(Me._DB, Me.GlobalClass)

            For Each ldrPropertyRow As Data.DataRow In dt1.Rows
                Dim liBlankCounter As Integer = 0
                'Skip empty rows.
                For Each layFirstRow As ExcelImportColumnIndexesWith28Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns))
                    If (StringUtils.GetString(ldrPropertyRow(layFirstRow), "").Trim = "") Then
                        liBlankCounter = liBlankCounter + 1
                    End If
                Next

                If (liBlankCounter >= GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns).GetFields.Length - 1) Then
                    'Can't Check Blank lines in middle of data, don't plan to.
                Else
                    For Each llColumnIndex As ExcelImportColumnIndexesWith28Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns))
                        Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())

                        Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
                        Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)

                        Dim lsDataFromfile As String = StringUtils.GetString(ldrPropertyRow(llColumnIndex), "").Trim
                        If (lsDataFromfile = "" AndAlso lattr.Required) Then
                            psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " is blank.  Data Input required.")
                            liErrorCount = liErrorCount + 1
                        Else
                            Dim loColAttr As DBColumn = Me.FieldAttributes(lattr.FieldName)
                            If (loColAttr.MaxLength > 0 AndAlso lsDataFromfile.Length > loColAttr.MaxLength) Then
                                psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " is too long.  Max length is: " & loColAttr.MaxLength & " data in column is " & lsDataFromfile.Length & " characters """ & lsDataFromfile & """")
                                liErrorCount = liErrorCount + 1
                            Else

                                'Check that it has a lookup value.
                                Dim lbSetData As Boolean = True
                                If (lattr.LookupGroup <> "" AndAlso lsDataFromfile <> "") Then
                                    If String.Compare(lattr.LookupGroup, "businesstype") = 0 AndAlso IsNumeric(lsDataFromfile) Then
                                        lsDataFromfile = CIntFromObj(lsDataFromfile).ToString("00")
                                    End If
                                    Dim loLookupBusinessType As cLookup = GlobalClass.Lookups.GetByCodeOrDescription(lsDataFromfile, lattr.LookupGroup)

                                    If (loLookupBusinessType Is Nothing) Then
                                        psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an invalid value of """ & lsDataFromfile & """. It Must Be one of: ")
                                        GlobalClass.Lookups.GetListOfCodeDescriptionsForGroup(lattr.LookupGroup, psbErrors, " * ", False)
                                        liErrorCount = liErrorCount + 1
                                        lbSetData = False
                                    End If

                                End If

                                If (lbSetData = True) Then
                                    Try
                                        loDummy.FieldByName(lattr.FieldName) = FilterDBNull(loDummy.FieldByName(lattr.FieldName).GetType, lsDataFromfile)
                                    Catch ex As Exception
                                        psbErrors.AppendLine("On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an error setting value to """ & lsDataFromfile & """: " & ex.Message)
                                        liErrorCount = liErrorCount + 1
                                    End Try
                                End If
                            End If
                        End If

                        If (liErrorCount > 25) Then
                            psbErrors.AppendLine("More than 25 Errors have been found, aborting import.")
                            Exit For
                        End If
                    Next
                    If (psbErrors.Length > 0) Then
                        Exit For
                    End If

                    liExcelRowIndex = liExcelRowIndex + 1
                End If

            Next
            loDummy.Dispose()

            '*****Dish out the Data into the real rows.*****

            'first have to delete the rows on the account that were created today.
            If (psbErrors.Length = 0) Then
                DeleteExistingProperties(idDeleteExistingProperties)
            End If

            If (psbErrors.Length = 0) Then

                liExcelRowIndex = 0
                For Each ldrPropertyRow As Data.DataRow In dt1.Rows
                    Dim liBlankCounter As Integer = 0
                    'Skip empty rows.
                    For Each layFirstRow As ExcelImportColumnIndexesWith28Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns))
                        If (StringUtils.GetString(ldrPropertyRow(layFirstRow), "").Trim = "") Then
                            liBlankCounter = liBlankCounter + 1
                        End If
                    Next

                    If (liBlankCounter >= GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns).GetFields.Length - 1) Then
                        'Can't Check Blank lines in middle of data, don't plan to.
                    Else

                        Dim loPropertyToImport As cRentalProperty = Me.CreateNew

                        For Each llColumnIndex As ExcelImportColumnIndexesWith28Columns In [Enum].GetValues(GetType(cRentalProperties.ExcelImportColumnIndexesWith28Columns))
                            Dim lFieldInfo = llColumnIndex.GetType().GetField(llColumnIndex.ToString())


                            Dim lattr As cRentalProperties.ImportField = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(cRentalProperties.ImportField), False)), cRentalProperties.ImportField)
                            Dim loDescription As System.ComponentModel.DescriptionAttribute = CType([Shared].GetFirstInArray(lFieldInfo.GetCustomAttributes(GetType(System.ComponentModel.DescriptionAttribute), False)), System.ComponentModel.DescriptionAttribute)

                            Dim lsDataFromfile As String = StringUtils.GetString(ldrPropertyRow(llColumnIndex), "").Trim
                            Try
                                If (lattr.LookupGroup <> "") Then
                                    If String.Compare(lattr.LookupGroup, "businesstype") = 0 AndAlso IsNumeric(lsDataFromfile) Then
                                        lsDataFromfile = CIntFromObj(lsDataFromfile).ToString("00")
                                    End If
                                    If (lsDataFromfile.Trim <> "") Then
                                        Dim loLookupBusinessType As cLookup = GlobalClass.Lookups.GetByCodeOrDescription(lsDataFromfile, lattr.LookupGroup)

                                        loPropertyToImport.FieldByName(lattr.FieldName) = loLookupBusinessType.Code
                                    End If
                                Else

                                    ' I need to handle this section specially for the SubCommunity.
                                    'Only the part before the first space is kept for now.
                                    'I need it to only save the "BZ-1000" part of what is in the excel spreadsheet.

                                    If (lattr.FieldName.ToLower = "rentalcommunitysub") Then
                                        ' Example: "BZ-1000 North Shore" becomes "BZ-1000"; a
                                        ' value with no space is kept whole. This happens only in
                                        ' the saving pass, so the length check during validation
                                        ' was applied to the full text.
                                        Dim lsStuff As String = lsDataFromfile
                                        Dim liFirstIndexOfSpace = lsStuff.IndexOf(" ")
                                        If (liFirstIndexOfSpace > -1) Then
                                            lsDataFromfile = lsStuff.Substring(0, liFirstIndexOfSpace).Trim
                                        End If
                                    End If

                                    ' Community and all other non-lookup columns are converted
                                    ' with the dummy record's field type, as in
                                    ' ExcelDatasetImport24.
                                    loPropertyToImport.FieldByName(lattr.FieldName) = FilterDBNull(loDummy.FieldByName(lattr.FieldName).GetType, lsDataFromfile)
                                End If

                            Catch ex As Exception
                                GlobalClass.LogMessage("During Real Import (Partial Data may be brought in) On/Near Row# " & liExcelRowIndex + 2 & " Column " & loDescription.Description & " has an error setting value to """ & lsDataFromfile & """: " & ex.Message,
                                                       ex, TraceEventType.Warning)
                            End Try
                        Next

                        loPropertyToImport.Status = "A"
                        loPropertyToImport.AccountID = Me.ParentItem.ID

                        loPropertyToImport.Save()

                        liExcelRowIndex = liExcelRowIndex + 1
                    End If

                Next

            End If
        End If
        Return (psbErrors.Length = 0)
    End Function

    ''' <summary>
    ''' Builds a parameterized query for one account's rows using the table's mapped column list,
    ''' fills this collection through Load, and returns Load's result. The command is disposed after
    ''' loading. The parameter here is named without "@", unlike LoadByAccountID.
    ''' </summary>
    Public Function LoadByAccountIDCustom(piAccountID As Integer) As Integer
        Dim lsSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK)" & " WHERE AccountID= @AccountID"
        Dim lcmd As Data.Common.DbCommand = _DB.GetCommand(lsSQL)

        lcmd.Parameters.Add(_DB.Param("AccountID", piAccountID))

        Dim llRetVal As Integer = Me.Load(lcmd)
        lcmd.Dispose()

        Return (llRetVal)
    End Function

    ''' <summary>
    ''' Loads the account's active rows into this collection, then sets each item in the collection
    ''' to "I" and saves it one by one. The collection's contents change as a result, and a failing
    ''' Save stops the loop with earlier items already saved.
    ''' </summary>
    Public Sub SetAllRentalPropertiesToInactive(accountId As Integer)

        Load(String.Format("select * from tblRentalProperty WITH(NOLOCK) WHERE AccountId={0} And [Status] ='A'", accountId))

        For Each rentProperty In Me

            rentProperty.Status = "I"
            rentProperty.Save()

        Next

    End Sub
    ''' <summary>
    ''' Parameterless constructor for cases with no database or global context, such as
    ''' deserialization of this Serializable class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Passes the database connection wrapper and global context to the base collection; Load, _DB
    ''' and GlobalClass depend on them.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Fills the collection from the database with every row of one account, using a parameterized
    ''' query on the AccountID index, and returns what Load returns.
    ''' </summary>
    <Description("Load a collection based on the IX_AccountID index on the AccountID column"),
    IndexInfoItem("IX_AccountID", "", False, False, False, "tblRentalProperty", "AccountID"),
    Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByAccountID(ByVal pAccountID As Integer) As Integer
        Dim lsSQL As String
        Dim lcmd As Data.Common.DbCommand
        Dim llRetVal As Integer

        lsSQL = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE AccountID = @AccountID"

        lcmd = _DB.GetCommand(lsSQL)
        lcmd.Parameters.Add(_DB.Param("@AccountID", pAccountID))

        llRetVal = Me.Load(lcmd)
        lcmd.Dispose()

        Return (llRetVal)
    End Function
    ''' <summary>
    ''' Fills the collection by primary key, so at most one row is loaded.
    ''' </summary>
    <Description("Load a collection based on the PK_tblRentalProperty_1 index on the RentalPropertyID column (PRIMARY KEY)"),
    IndexInfoItem("PK_tblRentalProperty_1", "", True, True, True, "tblRentalProperty", "RentalPropertyID"),
    Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByRentalPropertyID(ByVal pRentalPropertyID As Integer) As Integer
        Dim lsSQL As String
        Dim lcmd As Data.Common.DbCommand
        Dim llRetVal As Integer

        lsSQL = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE RentalPropertyID = @RentalPropertyID"

        lcmd = _DB.GetCommand(lsSQL)
        lcmd.Parameters.Add(_DB.Param("@RentalPropertyID", pRentalPropertyID))

        llRetVal = Me.Load(lcmd)
        lcmd.Dispose()

        Return (llRetVal)
    End Function
    ''' <summary>
    ''' Searches only the items already loaded, with no database query; load the account's rows
    ''' first. Where several items share an AccountID, GetItemByFieldValue decides which one is
    ''' returned.
    ''' </summary>
    <Description("Get an object in this collection based on the IX_AccountID index on the AccountID column"),
    Category("IndexBasedGetBy")>
    Public Overridable Function GetByAccountID(ByVal pAccountID As Integer) As cRentalProperty
        Return (Me.GetItemByFieldValue("AccountID", pAccountID))
    End Function
    ''' <summary>
    ''' Looks up an already-loaded item by primary key without querying the database.
    ''' </summary>
    <Description("Get an object in this collection based on the PK_tblRentalProperty_1 index on the RentalPropertyID column (PRIMARY KEY)"),
    Category("IndexBasedGetBy")>
    Public Overridable Function GetByRentalPropertyID(ByVal pRentalPropertyID As Integer) As cRentalProperty
        Return (Me.GetItemByFieldValue("RentalPropertyID", pRentalPropertyID))
    End Function

End Class
