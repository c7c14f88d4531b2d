Imports DevExpress.XtraReports.UI

''' <summary>
''' The internal purchase-order copy: the store, supplier and order in the header, one row a
''' product in DetailReport, and the totals in the footer. IxteMex fills it.
''' </summary>
Public Class RCIxteMex
    Inherits XtraReport
    ''' <summary>
    ''' The fields are public and read-only, so the controls themselves cannot be replaced, but the
    ''' code that fills the report sets their Text, Image and bindings directly.
    ''' </summary>
    Public ReadOnly xrImgLogo As New XRPictureBox
    ''' <summary>
    ''' Holds the per-product band. Its DataSource and DataMember are left unset here and must be
    ''' set before ExportToText, which reads them to count the rows.
    ''' </summary>
    Public ReadOnly DetailReport As New DetailReportBand
    Public ReadOnly lblsName, lblPhoneNo, lblTinNumber, lblCstNo, lblDLNUmber, lblTotItems, lblQuantity, lblPreparedBy, lblAmtInWords As New XRLabel
    Public ReadOnly CellStoreBrandName, CellAddress1, CellAddress2, CellAddress3, cellSupName, cellSupAddress1, cellAddress, cellSupAddress3,
        cellsupcode, Cellsup, cellCSTNumber, cellTINNumber, cellDLNumber, CellPNo, CellPONo, CellPodate, cellDeliverMode,
        cellPNameCaption, cellUnitCaption, cellQtyCaption, XrAmttbl,
        cellSNo, cellPName, cellAltCode, cellUnit, cellQty, cellRate, cellTax, cellAmt,
        CellsubTot, CellTotVAt, cellTotAmt As New XRTableCell

    Public Sub New()
        ' Only the three column captions get fixed text here, and every other label and cell stays
        ' blank until it is filled.
        cellPNameCaption.Text = "Product"
        cellUnitCaption.Text = "Unit"
        cellQtyCaption.Text = "Quantity"
        Dim header As New ReportHeaderBand, rows As New DetailBand, footer As New ReportFooterBand
        header.Controls.AddRange({xrImgLogo, CellStoreBrandName, lblsName, CellAddress1, CellAddress2, CellAddress3, lblPhoneNo, lblTinNumber, lblCstNo, lblDLNUmber,
            cellSupName, cellSupAddress1, cellAddress, cellSupAddress3, cellsupcode, Cellsup, cellCSTNumber, cellTINNumber, cellDLNumber, CellPNo,
            CellPONo, CellPodate, cellDeliverMode, cellPNameCaption, cellUnitCaption, cellQtyCaption, XrAmttbl})
        ' The order of these cells is the column order of each exported line: serial, product,
        ' alternate code, unit, quantity, rate, tax, amount.
        rows.Controls.AddRange({cellSNo, cellPName, cellAltCode, cellUnit, cellQty, cellRate, cellTax, cellAmt})
        DetailReport.Bands.Add(rows)
        footer.Controls.AddRange({lblTotItems, lblQuantity, CellsubTot, CellTotVAt, cellTotAmt, lblAmtInWords, lblPreparedBy})
        Bands.AddRange({header, DetailReport, footer})
    End Sub
End Class
