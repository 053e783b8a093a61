' Holds one business and property record, loaded either from a cRise object (tagged DOR) or from a
' DataRow (tagged EXCISE). It turns that record into an INSERT statement for tblDORReport, a
' fixed-width caret-separated report line, or an address match key. A constructor copies and
' normalizes the fields and splits the property address on spaces into aryAddr. Parse then runs
' the address steps in a fixed order, each one reading private fields the previous step left
' behind: the street number, the street name and where it ends, the trailing unit text, the
' consonant-and-digit base name, and the chosen additional part. Together these form KEY.
Imports FENRIZALib.Base
Imports System.Data.SqlClient
Public Class cPropertyParse
    ''' <summary>
    ''' The statement is one literal string. Every text field is trimmed and each single quote is
    ''' doubled, so a value such as O'Neil stays inside its quoted literal. The two flags become
    ''' numbers, and both address columns are cut to 100 characters. The values must stay in the
    ''' same order as the 23 names in the column list. A Nothing text field makes .Trim throw, which
    ''' is rethrown wrapped.
    ''' </summary>
    Public ReadOnly Property InsertSQL(ByVal pbExistsInDOR As Boolean, ByVal pbExistsInExcise As Boolean) As String
        Get
            Try
                Dim lsSQL As String

                lsSQL = "INSERT INTO tblDORReport (ContactName,ContactAddress,ContactCity,ContactState,ContactZip,ContactPhone,PropertyAddress,"
                lsSQL = lsSQL & "PropertyCity,PropertyState,PropertyZip,PropertyPhone,SalesTaxNumber,ExistsInDOR,ExistsInExcise,"
                lsSQL = lsSQL & "FEIN,Indicator,SICCode,NAICSCode,CountyCode,Kind,OldSalesTaxNumber,BusinessOpenDate,FromDorOrExcise) "
                lsSQL = lsSQL & "values ('"
                lsSQL = lsSQL & ContactName.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & Left(ContactAddress.Trim, 100).Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & ContactCity.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & ContactState.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & ContactZip.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & ContactPhone.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & Left(PropertyAddress.Trim, 100).Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & PropertyCity.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & PropertyState.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & PropertyZip.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & PropertyPhone.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & SalesTaxNumber.Trim.Replace("'", "''") & "',"
                ' True is written as -1 and False as 0, matching VB's own Boolean-to-number
                ' conversion.
                lsSQL = lsSQL & IIf(pbExistsInDOR, -1, 0).ToString & ","
                lsSQL = lsSQL & IIf(pbExistsInExcise, -1, 0).ToString & ",'"
                lsSQL = lsSQL & FEIN.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & Indicator.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & SICCode.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & NAICSCode.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & CountyCode.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & Kind.Trim.Replace("'", "''") & "','"
                lsSQL = lsSQL & OldSalesTaxNumber.Trim.Replace("'", "''") & "','"
                ' The date is not escaped. It becomes text through implicit conversion, so its
                ' layout follows the current culture's date and time format.
                lsSQL = lsSQL & BusinessOpenDate & "','"
                lsSQL = lsSQL & FromDorOrExcise.Trim.Replace("'", "''") & "')"

                Return lsSQL
            Catch ex As Exception
                Throw New Exception("Error in creating SQL statement in cPropertyParse.InsertSQL(Property)", ex)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Each field is padded and then cut to a fixed width, text with spaces and numbers with
    ''' trailing zeros. For example, ContactZip "12345" becomes "123450000" and an empty phone
    ''' becomes ten zeros. Fields are separated by ^, but EndOfFile follows the last 20-character
    ''' field directly. With EndOfFile at "0" a line is 411 field characters plus 21 carets plus 1,
    ''' so 433 characters.
    ''' </summary>
    Public ReadOnly Property ReportLine() As String
        Get
            Try
                Dim lsReportLine As String = String.Empty

                lsReportLine = lsReportLine & Left(ContactName & Space(80), 80) & "^"
                lsReportLine = lsReportLine & Left(ContactAddress & Space(40), 40) & "^"
                lsReportLine = lsReportLine & Left(ContactCity & Space(26), 26) & "^"
                lsReportLine = lsReportLine & Left(ContactState & Space(2), 2) & "^"
                lsReportLine = lsReportLine & Left(ContactZip & "000000000", 9) & "^"
                lsReportLine = lsReportLine & Left(ContactPhone & "0000000000", 10) & "^"
                lsReportLine = lsReportLine & Left(PropertyName & Space(80), 80) & "^"
                lsReportLine = lsReportLine & Left(PropertyAddress & Space(40), 40) & "^"
                lsReportLine = lsReportLine & Left(PropertyCity & Space(26), 26) & "^"
                lsReportLine = lsReportLine & Left(PropertyState & Space(2), 2) & "^"
                lsReportLine = lsReportLine & Left(PropertyZip & "000000000", 9) & "^"
                lsReportLine = lsReportLine & Left(PropertyPhone & "0000000000", 10) & "^"
                lsReportLine = lsReportLine & Left(FEIN & "000000000", 9) & "^"
                lsReportLine = lsReportLine & Left(Indicator & "0", 1) & "^"
                lsReportLine = lsReportLine & Left(SICCode & "0000", 4) & "^"
                lsReportLine = lsReportLine & Left(NAICSCode & "00000", 5) & "^"
                lsReportLine = lsReportLine & Left(CountyCode & "00", 2) & "^"
                lsReportLine = lsReportLine & Left(Kind & "00", 2) & "^"
                lsReportLine = lsReportLine & Left(SalesTaxNumber & "0000000000000", 13) & "^"
                lsReportLine = lsReportLine & Left(OldSalesTaxNumber & "0000000000000", 13) & "^"
                ' Format always yields eight digits here, so the zero padding is never used. A
                ' date left at DateTime.MinValue prints as "00010101".
                lsReportLine = lsReportLine & Left(Format(BusinessOpenDate, "yyyyMMdd") & "00000000", 8) & "^"
                lsReportLine = lsReportLine & Left(Blank & Space(20), 20)
                lsReportLine = lsReportLine & EndOfFile

                Return lsReportLine
            Catch ex As Exception
                Throw New Exception("Error in creating Reoprt Line in cPropertyParse.ReportLine(Property)", ex)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads an eight-character yyyyMMdd string. Any other length, a Nothing input (its .Length
    ''' throws), non-digit parts or an impossible date all give DateTime.MinValue.
    ''' </summary>
    Private Function MakeDateFrom(ByVal psDateString As String) As DateTime
        Try
            If Not psDateString.Length = 8 Then
                Return CDate(Format(DateTime.MinValue, "MM/dd/yyyy"))
            End If

            ' Left, Mid and Right take characters 1-4, 5-6 and 7-8.
            Dim lYear As Integer = CType(Left(psDateString, 4), Integer)
            Dim lMonth As Integer = CType(Mid(psDateString, 5, 2), Integer)
            Dim lDay As Integer = CType(Right(psDateString, 2), Integer)

            ' The date is built from its year, month and day parts, for example "20190305" becomes
            ' 5 March 2019. An out-of-range part throws and returns DateTime.MinValue below.
            Return New DateTime(lYear, lMonth, lDay)
        Catch ex As Exception
            Return CDate(Format(DateTime.MinValue, "MM/dd/yyyy"))
        End Try
    End Function

    ''' <summary>
    ''' The address text that Parse works on. From a DataRow it is only RentalPropertyAddress1; from
    ''' cRise it is the whole PropAddress.
    ''' </summary>
    Public ActualAddress As String = String.Empty
    Private BaseName As String = String.Empty
    Private StreetNumber As Integer = 0
    Private StreetName As String = String.Empty
    Private Apartment As String = String.Empty
    Private Lot As String = String.Empty
    Private Suite As String = String.Empty
    Private Unit As String = String.Empty
    Private UnclaimedNumber As String = String.Empty
    ''' <summary>
    ''' Stays Nothing when the address is empty, and each parse step either checks for that or
    ''' catches the resulting exception. Splitting on single spaces means doubled spaces produce
    ''' empty tokens.
    ''' </summary>
    Private aryAddr() As String
    ''' <summary>
    ''' Index of the last token GetStreetName counted as street name. Tokens after it are the unit
    ''' text that GetApartmentUnitSuiteUnclaimed reads, so GetStreetName must run first.
    ''' </summary>
    Private indxOfLastStreetPart As Integer = 0
    ''' <summary>
    ''' The surrounding spaces let GetStreetName match a token as a whole word by searching for "
    ''' token ". GetBaseName, by contrast, strips these codes as plain substrings.
    ''' </summary>
    Private StreetCodes As String = " AVENUE AVE BOULEVARD BLVD CIRCLE CR CIR DRIVE DR LANE LN ROAD RD STREET ST HIGHWAY HWY "
    ''' <summary>
    ''' Searched without surrounding spaces in GetApartmentUnitSuiteUnclaimed, so any substring of
    ''' this text matches there. Only the exact words in its Select Case actually assign a field.
    ''' </summary>
    Private Codes As String = " APT LOT LOTS SUITE STE UNIT U "
    Private ContactName As String = String.Empty
    Private ContactAddress As String = String.Empty
    Private ContactCity As String = String.Empty
    Private ContactState As String = String.Empty
    Private ContactZip As String = String.Empty
    Private ContactPhone As String = String.Empty
    Private PropertyName As String = String.Empty
    Private PropertyAddress As String = String.Empty
    Private PropertyCity As String = String.Empty
    Private PropertyState As String = String.Empty
    Private PropertyZip As String = String.Empty
    Private PropertyPhone As String = String.Empty
    Private FEIN As String = String.Empty
    Private Indicator As String = String.Empty
    Private SICCode As String = String.Empty
    Private NAICSCode As String = String.Empty
    Public CountyCode As String = String.Empty
    Private Kind As String = String.Empty
    ''' <summary>
    ''' With the parameterless constructor this default reaches ReportLine as "0000000000000".
    ''' </summary>
    Public SalesTaxNumber As String = "0"
    Private OldSalesTaxNumber As String = String.Empty
    Public BusinessOpenDate As DateTime = DateTime.MinValue
    Private Blank As String = String.Empty
    ''' <summary>
    ''' Appended with no separator at the end of ReportLine; every constructor leaves it as "0".
    ''' </summary>
    Private EndOfFile As String = "0"
    Private FromDorOrExcise As String = String.Empty
    ''' <summary>
    ''' Set only by Parse.
    ''' </summary>
    Public KEY As String = String.Empty
    Private Additional As String = String.Empty
    ''' <summary>
    ''' Leaves every field at its default, so ReportLine gives only padding and zeros and Parse
    ''' yields KEY "0".
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the fields as given, without trimming or uppercasing, and tags the record "DOR". The
    ''' open date goes through MakeDateFrom, so anything not in yyyyMMdd form becomes
    ''' DateTime.MinValue.
    ''' </summary>
    Public Sub New(ByRef ptRise As cRise, ByVal pGlobalParent As cRiseReport)
        Try
            Me.ActualAddress = ptRise.PropAddress
            If Me.ActualAddress <> "" Then aryAddr = Split(Me.ActualAddress, " ")

            Me.SalesTaxNumber = ptRise.SalesTaxNumber
            Me.ContactName = ptRise.UserName
            Me.ContactAddress = ptRise.UserAddress
            Me.ContactCity = ptRise.UserCity
            Me.ContactState = ptRise.UserState
            Me.ContactZip = ptRise.UserZip
            Me.ContactPhone = ptRise.UserPhone
            Me.PropertyName = ptRise.PropName
            Me.PropertyAddress = ptRise.PropAddress
            Me.PropertyCity = ptRise.PropCity
            Me.PropertyState = ptRise.PropState
            Me.PropertyZip = ptRise.PropZip
            Me.PropertyPhone = ptRise.PropPhone
            Me.FEIN = ptRise.FEIN
            Me.Indicator = ptRise.Indicator
            Me.SICCode = ptRise.SICCode
            Me.NAICSCode = ptRise.NAICSCode
            Me.CountyCode = ptRise.CountyCode
            Me.Kind = ptRise.Kind
            Me.SalesTaxNumber = ptRise.SalesTaxNumber
            Me.OldSalesTaxNumber = ptRise.OldSalesTaxNumber
            Me.BusinessOpenDate = Me.MakeDateFrom(ptRise.BusinessOpenDate)
            Me.EndOfFile = "0"
            Me.FromDorOrExcise = "DOR"
        Catch ex As Exception
            Throw New Exception("Error Creating new cPropertyParse.cRise", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the named columns, trims and uppercases them, and tags the record "EXCISE"; a missing
    ''' column throws and is rethrown wrapped. Phones, TID and the sales tax number keep digits
    ''' only, cut to 9 digits for FEIN and 13 for the tax number. BusinessType fills both SICCode
    ''' (first 4 characters) and Kind (first 2), so "7011" gives "7011" and "70".
    ''' </summary>
    Public Sub New(ByRef pRow As DataRow, ByVal pGlobalParent As cRiseReport)
        Try
            Me.ActualAddress = pRow.Item("RentalPropertyAddress1").ToString.Trim.ToUpper
            If Me.ActualAddress <> "" Then aryAddr = Split(Me.ActualAddress, " ")

            Me.ContactName = pRow.Item("OwnerName").ToString.Trim.ToUpper
            ' Address1 is trimmed but not uppercased. When Address2 is empty the joining space
            ' stays at the end; InsertSQL trims it away and ReportLine pads over it.
            Me.ContactAddress = pRow.Item("OwnerAddress1").ToString.Trim & " " & pRow.Item("OwnerAddress2").ToString.Trim.ToUpper
            Me.ContactCity = pRow.Item("OwnerCity").ToString.Trim.ToUpper
            Me.ContactState = pRow.Item("OwnerState").ToString.Trim.ToUpper
            Me.ContactZip = pRow.Item("OwnerZip").ToString.Trim.ToUpper
            Me.ContactPhone = NumericOnly(pRow.Item("OwnerTelephone1").ToString.Trim.ToUpper)
            Me.PropertyName = pRow.Item("RentalPropertyName").ToString.Trim.ToUpper
            Me.PropertyAddress = Trim(pRow.Item("RentalPropertyAddress1").ToString.Trim.ToUpper & " " & pRow.Item("RentalPropertyAddress2").ToString.Trim.ToUpper)
            Me.PropertyCity = pRow.Item("RentalPropertyCity").ToString.Trim.ToUpper
            Me.PropertyState = pRow.Item("RentalPropertyState").ToString.Trim.ToUpper
            Me.PropertyZip = pRow.Item("RentalPropertyZip").ToString.Trim.ToUpper
            Me.PropertyPhone = NumericOnly(pRow.Item("RentalPropertyTelephone1").ToString.Trim.ToUpper)
            Me.FEIN = Left(NumericOnly(pRow.Item("TID").ToString.Trim.ToUpper), 9)
            Me.Indicator = "2"
            Me.SICCode = Left(pRow.Item("BusinessType").ToString.Trim.ToUpper, 4)
            Me.NAICSCode = ""
            Me.Kind = Left(pRow.Item("BusinessType").ToString.Trim.ToUpper, 2)
            Me.SalesTaxNumber = Left(NumericOnly(pRow.Item("SalesTaxNumber").ToString.Trim.ToUpper), 13)
            Me.OldSalesTaxNumber = ""
            If Not pRow.Item("CreateDate") Is DBNull.Value Then
                ' Formatting to MM/dd/yyyy and parsing back with CDate drops the time of day. That
                ' parse uses the current culture.
                Me.BusinessOpenDate = CDate(Format(pRow.Item("CreateDate"), "MM/dd/yyyy"))
            Else
                ' A null CreateDate keeps the default, DateTime.MinValue.
                Me.BusinessOpenDate = Me.BusinessOpenDate
            End If

            ' Without a parent the county code stays empty, which ReportLine writes as "00".
            If Not pGlobalParent Is Nothing Then
                Me.CountyCode = Left(pGlobalParent.CountyCode.Trim.ToUpper, 2)
            End If
            Me.Blank = Space(20)
            Me.EndOfFile = "0"
            Me.FromDorOrExcise = "EXCISE"
        Catch ex As Exception
            Throw New Exception("Error creating new cPropertyParse.DataRow", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The calls must stay in this order. GetStreetName needs StreetNumber to decide whether to
    ''' skip token 0, FindAptUnitSuiteUnclaimed needs indxOfLastStreetPart, GetBaseName reads
    ''' StreetName, and GetAdditional reads the unit fields. For "123 MAIN ST APT 4" the key is
    ''' "123" &amp; "MN" &amp; "4", giving "123MN4".
    ''' </summary>
    Public Sub Parse()
        Try
            Me.GetStreetNumber()
            Me.GetStreetName()
            Me.FindAptUnitSuiteUnclaimed()
            Me.GetBaseName()
            Me.GetAdditional()
            ' An empty address gives StreetNumber 0 and empty parts, so KEY is "0".
            KEY = CType(Me.StreetNumber, String).Trim & Me.BaseName.Trim & Me.NumericOnly(Me.Additional).Trim
        Catch ex As Exception
            Throw New Exception("Error parsing address in  cPropertyParse.Parse", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every street code from StreetName as a plain substring, so a code inside a longer
    ''' word goes too. It then keeps only consonants (Y included) and digits, dropping vowels,
    ''' spaces and punctuation. For example, "MAIN ST" loses "ST" to become "MAIN ", then "MN".
    ''' </summary>
    Private Sub GetBaseName()
        Try
            Dim aryCodes() As String = Split(Me.StreetCodes.Trim, " ")
            Dim lsTemp As String = Me.StreetName
            For lii As Integer = 0 To aryCodes.GetUpperBound(0)
                lsTemp = Replace(lsTemp, aryCodes(lii), "")
            Next

            While InStr(lsTemp, "  ") > 0
                lsTemp = Replace(lsTemp, "  ", " ")
            End While

            For lii As Integer = 1 To Len(lsTemp)
                ' Each character is uppercased for the test, so lowercase consonants also pass and
                ' are uppercased afterwards.
                If InStr("BCDFGHJKLMNPQRSTVWXYZ0123456789", UCase(Mid(lsTemp, lii, 1))) > 0 Then
                    BaseName &= Mid(lsTemp, lii, 1)
                End If
            Next
            Me.BaseName = BaseName.ToUpper
        Catch ex As Exception
            Throw New Exception("Error in parsing basename in cPropertyParse.GetBaseName", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads unit text only when tokens remain after indxOfLastStreetPart. Otherwise it clears
    ''' Apartment, Suite, Unit and UnclaimedNumber and leaves Lot as it is.
    ''' </summary>
    Private Sub FindAptUnitSuiteUnclaimed()
        Try
            If Not Me.aryAddr Is Nothing Then
                If Me.aryAddr.GetUpperBound(0) > Me.indxOfLastStreetPart Then
                    Me.GetApartmentUnitSuiteUnclaimed()
                Else
                    Me.Apartment = ""
                    Me.Suite = ""
                    Me.Unit = ""
                    Me.UnclaimedNumber = ""
                End If
            Else
                Me.Apartment = ""
                Me.Suite = ""
                Me.Unit = ""
                Me.UnclaimedNumber = ""
            End If
        Catch ex As Exception
            Throw New Exception("Error in parsing address in cPropertyParse.FindAptUnitSuiteUnclaimed", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the first token that is a whole-word street code, compared in upper case. The name
    ''' runs from token 1 when a street number was found (token 0 otherwise) through that code. For
    ''' HIGHWAY or HWY it also takes the next token, so "10 HWY 61 LOT 5" gives "HWY 61" ending at
    ''' index 2.
    ''' </summary>
    Private Sub GetStreetName()
        Try
            Dim lStart As Integer = 0
            Dim lEnd As Integer = 0

            If Not Me.aryAddr Is Nothing Then
                For lii As Integer = 0 To Me.aryAddr.GetUpperBound(0)
                    If InStr(Me.StreetCodes, " " & Me.aryAddr(lii).ToUpper & " ") > 0 Then
                        If Me.StreetNumber <> 0 Then
                            lStart = 1
                        End If

                        If Me.aryAddr(lii).ToUpper = "HIGHWAY" Or Me.aryAddr(lii).ToUpper = "HWY" Then
                            If Me.aryAddr.GetUpperBound(0) >= lii + 1 Then
                                lEnd = lii + 1
                            Else
                                lEnd = lii
                            End If
                        Else
                            lEnd = lii
                        End If
                        indxOfLastStreetPart = lEnd

                        For liStreetParts As Integer = lStart To lEnd
                            Me.StreetName &= " " & Me.aryAddr(liStreetParts)
                        Next
                        Me.StreetName = Me.StreetName.Trim
                        While InStr(Me.StreetName, "  ") > 0
                            Me.StreetName = Replace(Me.StreetName, "  ", " ")
                        End While
                        Me.StreetName = Me.StreetName.Trim
                        Exit Sub
                    End If
                Next

                ' No street code was found. The name becomes every token after the street number,
                ' or all tokens when there is none, so "45 ELM" gives "ELM". The end index becomes
                ' the last token, so no unit text is read.
                If Me.StreetNumber <> 0 Then
                    If Me.aryAddr.GetUpperBound(0) >= 1 Then
                        lStart = 1
                        lEnd = Me.aryAddr.GetUpperBound(0)
                    Else
                        Me.StreetName = ""
                        lEnd = 0
                    End If
                Else
                    lStart = 0
                    lEnd = Me.aryAddr.GetUpperBound(0)
                End If

                indxOfLastStreetPart = lEnd

                For liStreetParts As Integer = lStart To lEnd
                    Me.StreetName &= " " & Me.aryAddr(liStreetParts)
                Next
                Me.StreetName = Me.StreetName.Trim
                While InStr(Me.StreetName, "  ") > 0
                    Me.StreetName = Replace(Me.StreetName, "  ", " ")
                End While
            End If
        Catch ex As Exception
            Throw New Exception("Error in parsing address in cPropertyParse.GetStreetName", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Joins the tokens after the street part, then checks each one. An APT, LOT/LOTS, SUITE/STE or
    ''' UNIT/U token stores the whole joined text, not just its number, in the matching field. Any
    ''' token not found in Codes stores that text in UnclaimedNumber, so for "APT 4" both Apartment
    ''' and UnclaimedNumber become "APT 4".
    ''' </summary>
    Private Sub GetApartmentUnitSuiteUnclaimed()
        Try
            Dim lsTempPart1 As String = String.Empty
            If Me.aryAddr.GetUpperBound(0) >= Me.indxOfLastStreetPart + 1 Then
                For lii As Integer = Me.indxOfLastStreetPart + 1 To Me.aryAddr.GetUpperBound(0)
                    lsTempPart1 &= " " & Me.aryAddr(lii)
                Next
                lsTempPart1 = lsTempPart1.Trim
            Else
                lsTempPart1 = ""
            End If

            If lsTempPart1 <> "" Then
                Dim lsCodesOnly() As String = Split(lsTempPart1, " ")
                For lii As Integer = 0 To lsCodesOnly.GetUpperBound(0)
                    If InStr(Me.Codes, lsCodesOnly(lii).ToUpper.Trim) > 0 Then
                        Select Case lsCodesOnly(lii).ToUpper.Trim
                            Case "APT" : Me.Apartment = lsTempPart1
                            Case "LOT", "LOTS" : Me.Lot = lsTempPart1
                            Case "SUITE", "STE" : Me.Suite = lsTempPart1
                            Case "UNIT", "U" : Me.Unit = lsTempPart1
                        End Select
                    Else
                        Me.UnclaimedNumber = lsTempPart1
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception("Error in parsing address in cPropertyParse.GetApartmentUnitSuiteUnclaimed", ex)
        End Try
    End Sub

    ''' <summary>
    ''' TryParse sets StreetNumber to 0 when token 0 is not a plain integer, such as "12A". When
    ''' aryAddr is Nothing the index throws, and the inner Catch sets 0 as well.
    ''' </summary>
    Public Sub GetStreetNumber()
        Try
            Try
                Int32.TryParse(Me.aryAddr(0), Me.StreetNumber)
            Catch ex As Exception
                Me.StreetNumber = 0
            End Try
        Catch ex As Exception
            Throw New Exception("Error in parsing address in cPropertyParse.GetStreetNumber", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the first nonempty of Apartment, Lot, Unit and UnclaimedNumber; Suite is not among
    ''' them. A number after a suite code still lands in UnclaimedNumber, though. For "10 HWY 61 LOT
    ''' 5" it picks Lot "LOT 5", and Parse keeps only its digit, giving KEY "10615".
    ''' </summary>
    Public Sub GetAdditional()
        Try
            If Me.Apartment <> "" Then
                Me.Additional = Me.Apartment
            ElseIf Me.Lot <> "" Then
                Me.Additional = Me.Lot
            ElseIf Me.Unit <> "" Then
                Me.Additional = Me.Unit
            ElseIf Me.UnclaimedNumber <> "" Then
                Me.Additional = Me.UnclaimedNumber
            Else
                Me.Additional = ""
            End If
        Catch ex As Exception
            Throw New Exception("Error in parsing address in cPropertyParse.GetAdditional", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps ASCII digits in their order, so "(555) 123-4567" gives "5551234567". An empty or
    ''' Nothing input gives "" because Len returns 0.
    ''' </summary>
    Private Function NumericOnly(ByVal pString As String) As String
        Try
            NumericOnly = ""

            For liCtr As Integer = 1 To Len(pString)
                If InStr("0123456789", Mid(pString, liCtr, 1)) > 0 Then
                    NumericOnly &= Mid(pString, liCtr, 1)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Error returning numeric in cPropertyParse.NumericOnly", ex)
        End Try
    End Function

End Class
