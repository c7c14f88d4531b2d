''' <summary>
''' Does the host's part: sets the order on a new IxteMex, calls CreatePrint and writes the
''' internal PO copy to standard output.
''' Arguments: store code, series, number, date, mode, and optionally pending and the logo folder.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim print As Fennoren.Shopaid.Interfaces.IPOPrint = New Fennoren.PO.Transaction.IxteMex
        print.StoreCode = CInt(args(0))
        print.TransactionSeries = args(1)
        print.TransactionNumber = CInt(args(2))
        print.TransactionDate = CDate(args(3))
        print.Mode = args(4)
        If args.Length > 5 Then print.IsPending = CBool(args(5))
        If args.Length > 6 Then print.ImagePath = args(6)
        CType(print.CreatePrint(), Fennoren.PO.Transaction.RCIxteMex).ExportToText(Console.OpenStandardOutput())
    End Sub
End Module
