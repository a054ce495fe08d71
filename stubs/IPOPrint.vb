' Stand-in for the host web application's print contract, which can't be had here.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface IPOPrint
        Function CreatePrint() As Object
        Property FilePath As String
        Property ImagePath As String
        Property IsPending As Boolean
        Property Mode As String
        Property StoreCode As Integer
        Property TerminalNumber As Integer
        Property TransactionDate As Date
        Property TransactionNumber As Integer
        Property TransactionSeries As String
        Property Type As String
    End Interface
End Namespace
