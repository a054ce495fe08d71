Imports DevExpress.XtraReports.UI

''' <summary>
''' The internal purchase order report that BrasaRo fills: the warehouse, store and IPO cells in the
''' report header, one product line a detail row, and the totals, terms and remarks in the report footer.
''' </summary>
Public Class RIPO4IxviBex
    Inherits XtraReport

    Friend lblHeaderMsg, lblForStoreBrand, lblRemarks As New XRLabel
    Friend cellStoreBrandName, CellStoreAddress, cellCustomerName, cellCusAddress, CellIPONo, CellDate As New XRTableCell
    Friend cellSno, CellPCode, cellProductName, cellQty, cellUnit, celltax, cellRate, cellAmount As New XRTableCell
    Friend cellrod, cellTotal, CellTaxAmt1, CellAmountInWords, CellTotalAmount, celltotItems, cellTotalQty As New XRTableCell
    Friend XrRTFTerms As New XRRichText

    Public Sub New()
        Dim header As New ReportHeaderBand, detail As New DetailBand, footer As New ReportFooterBand
        header.Controls.AddRange(New XRControl() {cellStoreBrandName, CellStoreAddress, lblHeaderMsg, cellCustomerName, cellCusAddress, CellIPONo, CellDate})
        detail.Controls.AddRange(New XRControl() {cellSno, CellPCode, cellProductName, cellQty, cellUnit, celltax, cellRate, cellAmount})
        footer.Controls.AddRange(New XRControl() {CellTotalAmount, celltotItems, cellTotalQty, cellrod, cellTotal, CellTaxAmt1, CellAmountInWords, XrRTFTerms, lblRemarks, lblForStoreBrand})
        Bands.AddRange(New Band() {header, detail, footer})
    End Sub
End Class
