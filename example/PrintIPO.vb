Imports System.Web
Imports System.Web.Hosting
Imports DevExpress.XtraReports.UI
Imports Fennoren.PO.Transaction
Imports Fennoren.Shopaid.Interfaces

''' <summary>The host's part: runs a print inside an ASP.NET request of an application host over a folder.</summary>
Public Class PrintHost
    Inherits MarshalByRefObject

    ''' <summary>The application host over the folder; the folder's bin must hold this assembly.</summary>
    Public Shared Function Start(folder As String) As PrintHost
        Return CType(ApplicationHost.CreateApplicationHost(GetType(PrintHost), "/", folder), PrintHost)
    End Function

    ''' <summary>Prints the IPO as the host does and returns the report as text.</summary>
    Public Function Print(ipoDate As Date, series As String, number As Integer, storeCode As Integer, mode As String) As String
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("print", "", IO.TextWriter.Null))
        Dim ipo As IPOPrint = New BrasaRo()
        ipo.TransactionDate = ipoDate
        ipo.TransactionSeries = series
        ipo.TransactionNumber = number
        ipo.StoreCode = storeCode
        ipo.Mode = mode
        Dim text As New IO.StringWriter
        CType(ipo.CreatePrint(), XtraReport).ExportToText(text)
        Return text.ToString()
    End Function
End Class

Module Program
    ''' <summary>PrintIPO date series number store mode: writes the IPO's report to standard output.</summary>
    Sub Main(args As String())
        Dim folder = IO.Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        Console.Write(PrintHost.Start(folder).Print(Date.Parse(args(0)), args(1), CInt(args(2)), CInt(args(3)), args(4)))
    End Sub
End Module
