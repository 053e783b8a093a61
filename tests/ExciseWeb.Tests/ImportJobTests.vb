Imports System.IO
Imports System.IO.Compression
Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting

' The property import as ImportProperties1.aspx (and ImportSuspectAccounts.aspx) joins it: the
' uploaded sheet is read with the page's own query and connection string, then the account's rental properties
' import it. On an account the test makes.
<Collection("Database")>
Public Class ImportJobTests

    ''' <summary>
    ''' One data layer per test instance, shared by NewAccount, the import and the read-back.
    ''' </summary>
    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    ' A one-sheet workbook: a header row, then the rows given (24 columns, values as text).
    Private Shared Function WriteSheet(rows As String()()) As String
        ' A fresh temp name for each call keeps runs from colliding; the test deletes the file
        ' when it finishes.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
        ' Only column 2 (B) is named "Property Name", the column the page's query orders by and
        ' the error message names; the other headers are placeholders.
        Dim header As String() = Enumerable.Range(1, 24).Select(Function(i) If(i = 2, "Property Name", "Column" & i)).ToArray()
        Dim all As New List(Of String()) From {header}
        all.AddRange(rows)
        Dim sheet As New Text.StringBuilder("<?xml version=""1.0""?><worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>")
        For r As Integer = 0 To all.Count - 1
            ' Row numbers are 1-based, so the header is sheet row 1 and the first data row is row
            ' 2.
            sheet.Append($"<row r=""{r + 1}"">")
            For c As Integer = 0 To all(r).Length - 1
                ' Blank cells are left out of the XML entirely. ChrW(65 + c) gives the letters A
                ' through X for the 24 columns, e.g. index 1 gives B. Escape keeps characters such
                ' as & from breaking the XML.
                If all(r)(c) <> "" Then sheet.Append($"<c r=""{ChrW(65 + c)}{r + 1}"" t=""inlineStr""><is><t>{Security.SecurityElement.Escape(all(r)(c))}</t></is></c>")
            Next
            sheet.Append("</row>")
        Next
        sheet.Append("</sheetData></worksheet>")
        ' These are the minimal package parts: content types, the root relationship to the
        ' workbook, a workbook with one sheet named Sheet1 (which the query's [sheet1$] reads),
        ' and that sheet's relationship to sheet1.xml.
        Dim parts As New Dictionary(Of String, String) From {
            {"[Content_Types].xml", "<?xml version=""1.0""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>"},
            {"_rels/.rels", "<?xml version=""1.0""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""xl/workbook.xml""/></Relationships>"},
            {"xl/workbook.xml", "<?xml version=""1.0""?><workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""http://schemas.openxmlformats.org/officeDocument/2006/relationships""><sheets><sheet name=""Sheet1"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>"},
            {"xl/_rels/workbook.xml.rels", "<?xml version=""1.0""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>"},
            {"xl/worksheets/sheet1.xml", sheet.ToString()}}
        ' The archive must be disposed before the OLE DB read, so that the file is complete on
        ' disk.
        Using zip As ZipArchive = ZipFile.Open(path, ZipArchiveMode.Create)
            For Each part In parts
                Using w As New StreamWriter(zip.CreateEntry(part.Key).Open())
                    w.Write(part.Value)
                End Using
            Next
        End Using
        Return path
    End Function

    ''' <summary>
    ''' Row fills name into B, address into C, city into E, state into F and "2" into index 22;
    ''' every other cell stays "" and is omitted by WriteSheet.
    ''' </summary>
    Private Shared Function Row(name As String, address As String) As String()
        Dim cells(23) As String
        For i As Integer = 0 To 23 : cells(i) = "" : Next
        cells(1) = name : cells(2) = address : cells(4) = "Example City" : cells(5) = "FL" : cells(22) = "2"
        Return cells
    End Function

    ' Rows come in property-name order (the page's "order by [property name]"); a row with the required name left
    ' blank stops the whole import with the row named.
    <Theory>
    <InlineData("Zeta Cottage|Alpha Bungalow", "", "Alpha Bungalow|Zeta Cottage")>
    <InlineData("Gamma House|", "On/Near Row# 2 Column Property Name (B) is blank.", "")>
    Public Sub PropertySheet_ImportsIntoTheAccount(names As String, expectedError As String, expectedSaved As String)
        ' A new account means the read-back sees only properties imported from this sheet.
        Dim acct As cAccount = NewAccount(_dl, "import")

        ' Splitting "Gamma House|" gives a second, empty name, so that row has no Property Name
        ' cell. Addresses are numbered from 1, e.g. "1 Palm Ave".
        Dim file As String = WriteSheet(names.Split("|"c).Select(Function(n, i) Row(n, (i + 1) & " Palm Ave")).ToArray())
        ' HDR=YES makes the first row the column names, so [property name] resolves to header B.
        Dim cn As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & file & """;Extended Properties=""Excel 8.0;HDR=YES"";"
        Dim ds As New DataSet
        ' This is the page's own query, so rows reach the import sorted by name: Alpha Bungalow
        ' before Zeta Cottage, whatever the sheet order.
        Using dal As New ExcelSheetAdapter("select * from [sheet1$] order by [property name] ", cn)
            dal.Fill(ds)
        End Using
        Dim errors As New Text.StringBuilder
        acct.RentalProperties.ExcelDatasetImport24(ds, errors, False)

        Assert.StartsWith(expectedError, errors.ToString())
        ' A fresh collection loaded from the database checks what was stored, not the account's
        ' in-memory list.
        Dim saved As New cRentalProperties(_dl.DataBase, _dl.Globals)
        saved.LoadByAccountIDCustom(acct.AccountID)
        ' Ordering by RentalPropertyID gives save order, so "Alpha Bungalow|Zeta Cottage" shows
        ' the import followed the query's sort. An expected "" means no property was saved, not
        ' even Gamma House.
        Assert.Equal(expectedSaved, String.Join("|", saved.Cast(Of cRentalProperty)().OrderBy(Function(p) p.RentalPropertyID).Select(Function(p) p.RentalPropertyName)))
        IO.File.Delete(file)
    End Sub

    ' The payment import (ImportPaymentsConduct, ImportPayments.aspx) dates a payment as of the current accounting
    ' day, DataLayerHelper.GetCurrentAccountingDate: the day started last. Two days of their own years ahead.
    <Fact>
    Public Sub CurrentAccountingDay_IsTheOneStartedLast()
        Dim days As New cAccountingDates(_dl.DataBase, _dl.Globals)
        Dim made As New List(Of cAccountingDate)
        Try
            For i As Integer = 0 To 1
                Dim d As Date
                Do
                    ' Candidate days fall in the 7300 days from 2040-01-01, and the loop retries
                    ' until a day with no accounting date is found.
                    d = New Date(2040, 1, 1).AddDays(New Random().Next(0, 7300))
                Loop While days.DoesAccountingDateExist(d)
                Dim day As cAccountingDate = days.CreateNewAccountingDate(d)
                ' i = 0 adds nothing and i = 1 adds one minute, so made(1) is the day started
                ' last.
                day.StartTime = day.StartTime.AddMinutes(i)
                day.Save()
                made.Add(day)
            Next
            ' GetCurrentAccountingDate takes no data layer; it works through this request context,
            ' which carries _dl.
            SiteRequest.NewContext("ImportPayments.aspx", _dl)
            Assert.Equal(made(1).ID, DataLayerHelper.GetCurrentAccountingDate().ID)
        Finally
            ' Clearing the shared HttpContext.Current keeps later tests from seeing this request.
            System.Web.HttpContext.Current = Nothing
            For Each day As cAccountingDate In made
                day.Delete(True)
            Next
        End Try
    End Sub

    ' The cashier screen (AcctDirectPaymentBTR) keeps a manual card payment's number and CVV in its session list for
    ' the charge at submit; the page it shows after Update Payment Type holds neither.
    <Fact>
    Public Sub CashierCardPayment_NumberAndCvvNotWrittenBackIntoThePage()
        Dim ctx = SiteRequest.NewContext("AcctDirectPaymentBTR.aspx", _dl)
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Try
            Dim page As New AcctDirectPaymentBTR()
            ' Page.SetContext is non-public; calling it ties the page's Session to ctx.
            GetType(System.Web.UI.Page).GetMethod("SetContext", flags).Invoke(page, {ctx})
            ' Every control property declared on the page class itself gets a new instance,
            ' standing in for the markup's controls.
            For Each p In GetType(AcctDirectPaymentBTR).GetProperties(flags Or Reflection.BindingFlags.DeclaredOnly).Where(Function(x) GetType(System.Web.UI.Control).IsAssignableFrom(x.PropertyType))
                p.SetValue(page, Activator.CreateInstance(p.PropertyType))
            Next
            Dim card As New CashierPaymentType With {.Index = 1, .Selected = True, .PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD, .CreditCard = "4111111111111111", .CVV = "123", .Expiration = "12/2030", .AmountOfCash = 25D}
            ' The selected payment is the same instance as the list entry, as the page holds it
            ' after a selection.
            GetType(AcctDirectPaymentBTR).GetField("_CashierPaymentTypes", flags).SetValue(page, New List(Of CashierPaymentType) From {card})
            GetType(AcctDirectPaymentBTR).GetField("_CashierItemTypes", flags).SetValue(page, New List(Of CashierItemType))
            GetType(AcctDirectPaymentBTR).GetField("_SelectedPaymentType", flags).SetValue(page, card)
            ' This runs the Update Payment Type step that rebuilds the page and stores the list in
            ' session.
            GetType(AcctDirectPaymentBTR).GetMethod("SaveAndRefreshCashierPayments", flags).Invoke(page, Nothing)
            Dim shown = Function(name As String) DirectCast(GetType(AcctDirectPaymentBTR).GetProperty(name, flags).GetValue(page), System.Web.UI.WebControls.TextBox).Text
            ' The concatenation is empty only when both the number box and the CVV box are empty.
            Assert.Equal("", shown("txtCreditCardNumber") & shown("txtCVV"))
            ' The session list still holds the full number, which the charge at submit reads.
            Assert.Equal("4111111111111111", DirectCast(ctx.Session("CashierPaymentTypes"), List(Of CashierPaymentType))(0).CreditCard)
        Finally
            System.Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
