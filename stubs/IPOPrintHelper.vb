' Stand-in for the host web application's IPO print helper, which can't be had here: reads the IPO from the
' local PostgreSQL that stands in for the host's database, as XML like the host's FOR XML queries.
Imports Npgsql

Namespace Fennoren.Web.Util4IPOPrint
    Public Module IPOPrintHelper
        Private Const IPOFilter = " from ipo_headers h where h.ipo_date = cast(@date as date) and h.series = @series and h.number = @number and h.store_code = @store and h.pending = @pending"

        ''' <summary>The IPO header as DataSet XML, or "No Record Found" when no IPO matches.</summary>
        Public Function GetInternalPOCopyHeader4Print(connection As Common.DbConnection, hsh As Hashtable, isPending As Boolean) As String
            Dim xml = Convert.ToString(IPOCommand("select xmlelement(name ""IPO"", xmlelement(name ""Header"", xmlattributes(h.warehouse_code as ""WarehouseCode"", to_char(h.ipo_date, 'DD/MM/YYYY') as ""IPoDateNew"", h.total_amount as ""TotalAmount"", h.total_vat as ""TotalVat"", h.remarks as ""Remarks"")))" & IPOFilter, connection, hsh, isPending).ExecuteScalar())
            Return If(xml = "", "No Record Found", xml)
        End Function

        ''' <summary>The IPO's lines as DataSet XML, one Product element a line.</summary>
        Public Function GetInternalPOCopyDetail4Print(connection As Common.DbConnection, hsh As Hashtable, isPending As Boolean, n As Integer) As String
            Return Convert.ToString(IPOCommand("select xmlelement(name ""IPO"", (select xmlagg(xmlelement(name ""Product"", xmlattributes(l.sno as ""Sno"", l.product_code as ""ProductCode"", l.product_name as ""ProductName"", l.quantity as ""QuantityWithSaleUnit"", l.uom_unit as ""UOMUnit"", l.tax_description as ""TaxDescription"", l.purchase_price as ""PurchasePrice"", l.total_price as ""TotalPrice"")) order by l.sno) from ipo_lines l where l.ipo_id = h.ipo_id))" & IPOFilter, connection, hsh, isPending).ExecuteScalar())
        End Function

        Private Function IPOCommand(sql As String, connection As Common.DbConnection, hsh As Hashtable, isPending As Boolean) As NpgsqlCommand
            Dim cmd = New NpgsqlCommand(sql, connection)
            cmd.Parameters.AddWithValue("date", hsh("gDate"))
            cmd.Parameters.AddWithValue("series", hsh("gSeries"))
            cmd.Parameters.AddWithValue("number", hsh("gNumber"))
            cmd.Parameters.AddWithValue("store", hsh("SCode"))
            cmd.Parameters.AddWithValue("pending", isPending)
            Return cmd
        End Function
    End Module
End Namespace
