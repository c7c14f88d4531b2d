Imports System.Drawing
Imports System.IO
Imports System.Text
Imports Fennoren.PO.Transaction
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Imports Xunit

Public Class IxteMexTests
    ''' <summary>Each test starts on the schema and the sample's store, warehouse and orders 42 and 43.</summary>
    Public Sub New()
        ' Uses the same appSettings connection string as the code under test, so the test host's
        ' configuration must name a reachable PostgreSQL database.
        Using con = Helper.GetConnection()
            con.Open()
            Dim cmd = con.CreateCommand()
            ' Both scripts are joined and sent as one multi-statement command on the open
            ' connection.
            cmd.CommandText = File.ReadAllText("Schema.sql") & File.ReadAllText("Sample.sql")
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Store, series, date and mode are fixed to the sample's values. The Object that CreatePrint
    ''' returns is converted to RCIxteMex on return.
    ''' </summary>
    Private Shared Function Print(ByVal number As Integer, ByVal pending As Boolean, Optional ByVal logoFolder As String = "") As RCIxteMex
        Dim host As IPOPrint = New IxteMex With {.StoreCode = 1, .TransactionSeries = "IPO", .TransactionNumber = number,
            .TransactionDate = #12/16/2026#, .Mode = "1", .IsPending = pending, .ImagePath = logoFolder}
        Return host.CreatePrint()
    End Function

    Private Shared Function Rows(ByVal report As RCIxteMex) As String()
        Dim output As New MemoryStream
        report.ExportToText(output)
        ' Only detail rows contain the " | " separator, because each header and footer line holds
        ' a single control's text, so this keeps just the product lines.
        Return Split(Encoding.UTF8.GetString(output.ToArray()), vbLf).Where(Function(line) line.Contains(" | ")).ToArray()
    End Function

    <Fact>
    Public Sub CreatePrint_BuildsTheInternalPOCopyOfTheOrder()
        Dim logoFolder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "fennoren-logo")).FullName
        Using logo As New Bitmap(4, 3)
            ' The width of 4 asserted below shows that the print loaded this file into the logo
            ' picture.
            logo.Save(Path.Combine(logoFolder, "IPOLogo.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        Dim report = Print(42, False, logoFolder)
        Assert.Equal("IPO42", report.CellPONo.Text)
        Assert.Equal(" Central Warehouse", report.cellSupName.Text)
        Assert.Equal("Madurai-625008", report.cellsupcode.Text)
        Assert.Equal(" Phone No   9840012345", report.CellPNo.Text)
        ' Each amount includes tax: 10 × 52.500 = 525.00 plus 5% is 551.25, 8 × 78.125 = 625.00
        ' plus 4% is 650.00, and exempt salt stays at 31.25.
        Assert.Equal({"1 | Ponni Rice 5kg | R5 | Bag | 10 | 52.500 | VAT 5% | 551.25",
                      "2 | Toor Dal 1kg | TD1 | Pkt | 8 | 78.125 | VAT 4% | 650.00",
                      "3 | Salt 1kg |  | Pkt | 5 | 6.250 | Exempt | 31.25"}, Rows(report))
        ' The totals follow from the rows: quantity 10+8+5 = 23, subtotal 1181.25, tax 26.25+25 =
        ' 51.25, and 1181.25 + 51.25 = 1232.50.
        Assert.Equal({"23.00", "1181.25", "51.25", "1232.50"}, {report.lblQuantity.Text, report.CellsubTot.Text, report.CellTotVAt.Text, report.cellTotAmt.Text})
        Assert.Equal("Amount In Words: Rupees One Thousand Two Hundred Thirty Two and Fifty Paise Only", report.lblAmtInWords.Text)
        Assert.Equal("Amount(INR)", report.XrAmttbl.Text)
        Assert.Equal(4, report.xrImgLogo.Image.Width)
        Assert.False(report.xrImgLogo.CanGrow)
    End Sub

    <Fact>
    Public Sub CreatePrint_ReadsOnlyTheOrderWithTheGivenPendingFlag()
        ' 5 × 47.620 = 238.10 plus 5% is 250.005, printed as 250.00. With the flag false no order
        ' 43 matches, so the print fails with IndexOutOfRangeException.
        Assert.Equal({"1 | Sugar 1kg | S1 | Pkt | 5 | 47.620 | VAT 5% | 250.00"}, Rows(Print(43, True)))
        Assert.Throws(Of IndexOutOfRangeException)(Function() Print(43, False))
    End Sub

    <Fact>
    Public Sub Helper_WritesAmountsInWordsAndFormatsThePrecision()
        ' Words splits 123456789 into 12 crore, 34 lakh, 56 thousand and 789. For 250000 the paise
        ' are zero, so the paise part is left out. Zero rupees print "Zero" explicitly because
        ' Words(0) is empty.
        Assert.Equal("Rupees Twelve Crore Thirty Four Lakh Fifty Six Thousand Seven Hundred Eighty Nine and Five Paise Only", Helper.AmountInWords("123456789.05"))
        Assert.Equal("Rupees Two Lakh Fifty Thousand Only", Helper.AmountInWords("250000"))
        Assert.Equal("Rupees Zero and Nineteen Paise Only", Helper.AmountInWords("0.19"))
        Assert.Equal({"#0", "#0.000"}, {Helper.GetPrecision4Trans(0), Helper.GetPrecision4Trans(3)})
    End Sub
End Class
