Imports System.IO
Imports Npgsql
Imports PrintIPO
Imports Xunit

''' <summary>
''' Prints IPOs through the example's host, over a folder of the tests' own with their terms files, on rows
''' that the tests put into the database.
''' </summary>
Public Class PrintTests
    ''' <summary>
    ''' Seeds a temporary site folder and the PostgreSQL test rows, starts one print host over them,
    ''' and checks the text each IPO prints to. Host is built by StartHost when the class is first
    ''' used, so every fact shares the same host and the same seeded rows. Each fact calls Print
    ''' across the host's application domain, and that print reads the rows inserted here.
    ''' </summary>
    Private Shared ReadOnly Host As PrintHost = StartHost()
    Private Shared ReadOnly IPODate As New Date(2026, 11, 15)

    Private Shared Function StartHost() As PrintHost
        ' The folder is reused between runs, so CreateDirectory and File.Copy with overwrite set
        ' to True let a second run succeed over the leftovers.
        Dim folder = Path.Combine(Path.GetTempPath(), "ipo-print-tests")
        ' Two terms files sit here: the shared Terms.rtf, and 9003.rtf, which
        ' HeaderMessageOptionAndTheStoresOwnTermsWin expects to be used for store 9003.
        Dim terms = Path.Combine(folder, "shopaid/internalpopages/ClientOne/Terms")
        Directory.CreateDirectory(terms)
        Directory.CreateDirectory(Path.Combine(folder, "bin"))
        ' Start needs this assembly in the folder's bin, so every file of the test output is
        ' copied there.
        For Each file In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            IO.File.Copy(file, Path.Combine(folder, "bin", Path.GetFileName(file)), True)
        Next
        IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "web.config"), Path.Combine(folder, "web.config"), True)
        IO.File.WriteAllText(Path.Combine(terms, "Terms.rtf"), "{\rtf1 Shared terms.}")
        IO.File.WriteAllText(Path.Combine(terms, "9003.rtf"), "{\rtf1 Terms of store 9003.}")

        ' The connection string comes from the first add element of the copied web.config, so the
        ' seed rows go to the database named there.
        Using con As New NpgsqlConnection(XDocument.Load(Path.Combine(folder, "web.config")).Descendants("add").First().@connectionString)
            con.Open()
            ' The deletes run first so that a rerun does not insert duplicates. Store 9004 gets no
            ' stores row, and IPO T4 uses codes 0; these feed the failure fact and the
            ' unfilled-block fact. lastval() takes the sequence value the T1 insert just drew, so
            ' both lines belong to T1.
            Call New NpgsqlCommand("
                delete from ipo_headers where series = 'T';
                delete from store_options where store_code between 9001 and 9004;
                delete from stores where store_code between 9001 and 9004;
                insert into stores (store_code, store_name, store_brand_name, address1, city_name, pincode, mobile, fax, email, tin_number) values
                    (9001, 'Test Depot', 'Test Brand', 'Depot Lane', 'Madurai', '625001', '9000000001', '0452-100', 'depot@test', 'TIN-9001'),
                    (9002, 'Test Store', '', 'Store Street', 'Salem', '', '', '', '', ''),
                    (9003, 'Titled Store', '', '', 'Erode', '', '', '', '', '');
                insert into store_options values (9003, 'IPOHeaderMessage', 'STOCK TRANSFER');
                insert into ipo_headers (ipo_date, series, number, store_code, warehouse_code, total_amount, total_vat, remarks)
                    values ('2026-11-15', 'T', 1, 9002, 9001, 1234.50, 58.79, 'Urgent');
                insert into ipo_lines values (lastval(), 1, 'X1', 'Tea 250g', 3, 'Pack', 'VAT 5%', 100, 300),
                    (lastval(), 2, 'X2', 'Coffee 200g', 1.5, 'Tin', 'VAT 12%', 200, 300);
                insert into ipo_headers (ipo_date, series, number, store_code, warehouse_code, total_amount, total_vat)
                    values ('2026-11-15', 'T', 2, 9003, 9001, 10, 0), ('2026-11-15', 'T', 3, 9004, 9001, 10, 0),
                        ('2026-11-15', 'T', 4, 0, 0, 10, 0);
                insert into ipo_lines select ipo_id, 1, 'X1', 'Tea 250g', 1, 'Pack', 'VAT 5%', 10, 10 from ipo_headers where series = 'T' and number > 1;", con).ExecuteNonQuery()
        End Using
        Return PrintHost.Start(folder)
    End Function

    <Fact>
    Public Sub PrintsTheIPO()
        ' Each expected figure follows from the seed rows. 600.00 sums the two 300 line totals, 2
        ' counts the lines, and 4.50 is the quantities 3 + 1.5. 1234.50 becomes 123450 paise, read
        ' as One Thousand Two Hundred Thirty Four rupees and Fifty paise. Carriage returns are
        ' stripped so only line feeds are compared.
        Assert.Equal("Test Brand
Depot Lane,
Madurai - 625001.
Mobile : 9000000001 
Fax : 0452-100 , Email : depot@test
TIN : TIN-9001

TAX / CST INVOICE
Test Store
Store Street,
Salem.



IPO NO : T1
IPO Date : 15/11/2026
1 | X1 | Tea 250g | 3.000 | Pack | VAT 5% | 100.00 | 300.00
2 | X2 | Coffee 200g | 1.500 | Tin | VAT 12% | 200.00 | 300.00
 |  |  |  |  |  |  | 
 |  |  |  |  |  |  | 
 |  |  |  |  |  |  | 
600.00
2
4.50
0.00
1234.50
58.79
Rupees One Thousand Two Hundred Thirty Four and Paise Fifty Only
{\rtf1 Shared terms.}
Remarks : Urgent
For Test Brand
", Host.Print(IPODate, "T", 1, 9002, "1").Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub NoRecordFoundGivesTheReportUnfilled()
        ' Number 99 matches no header, so the header query gives No Record Found and the IPO cells
        ' stay empty.
        Assert.DoesNotContain("IPO NO", Host.Print(IPODate, "T", 99, 9002, "1"))
    End Sub

    <Fact>
    Public Sub StoreDetailsMissingStopThePrint()
        ' Store 9004 has no stores row, and the exception's message must end with the stored
        ' function's name.
        Dim e = Assert.Throws(Of ApplicationException)(Function() Host.Print(IPODate, "T", 3, 9004, "1"))
        Assert.EndsWith(" - ssp_GetStoreDetails4PrintOut", e.Message)
    End Sub

    <Fact>
    Public Sub ZeroWarehouseAndStoreCodesLeaveTheirBlocksUnfilled()
        Dim text = Host.Print(IPODate, "T", 4, 0, "1").Replace(vbCr, "")
        Assert.StartsWith("

TAX / CST INVOICE


IPO NO : T4", text)
        ' Store 0 has no brand name, so the closing line is "For " followed by an empty name.
        Assert.EndsWith("For " & vbLf, text)
    End Sub

    <Fact>
    Public Sub HeaderMessageOptionAndTheStoresOwnTermsWin()
        ' Store 9003's IPOHeaderMessage option replaces the default header text.
        Dim text = Host.Print(IPODate, "T", 2, 9003, "1")
        Assert.Contains("STOCK TRANSFER", text)
        Assert.DoesNotContain("TAX / CST INVOICE", text)
        Assert.Contains("{\rtf1 Terms of store 9003.}", text)
        Assert.DoesNotContain("Shared terms", text)
    End Sub
End Class
