Imports System.Data.Common

Namespace Global.Fennoren.Web.Util4IPOPrint
    ''' <summary>
    ''' Reads an internal purchase order for printing. Each Hashtable entry is bound as the
    ''' parameter its key names, and the result is DataSet XML with its schema, so that numbers
    ''' stay numbers when it is read back.
    ''' </summary>
    Public Class IPOPrintHelper
        ''' <summary>The order's header: gDate is text such as 16-Dec-2026.</summary>
        Public Shared Function GetInternalPOCopyHeader4Print(ByVal con As DbConnection, ByVal hash As Hashtable, ByVal isPending As Boolean) As String
            Return Query(con, "SELECT WarehouseCode, IndentTime, NetQuantity, SubTotal, TotalVat, TotalAmount, UserName FROM InternalPO" &
                " WHERE TransID = @TransID AND RCode = @RCode AND StoreCode = @SCode AND Series = @gSeries AND Number = @gNumber" &
                " AND IPODate = CAST(@gDate AS date) AND Pending = @Pending", hash, isPending)
        End Function

        ''' <summary>The order's lines in line order. The last argument changes nothing.</summary>
        Public Shared Function GetInternalPOCopyDetail4Print(ByVal con As DbConnection, ByVal hash As Hashtable, ByVal isPending As Boolean, ByVal n As Integer) As String
            Return Query(con, "SELECT d.ProductName, d.AlternateProductCodes, d.PurchaseUnit, d.IndentQuantity, d.PurchasePrice, d.TaxDescription, d.Amount" &
                " FROM InternalPODetail d JOIN InternalPO p ON p.ID = d.POID WHERE p.RCode = @RCode AND p.StoreCode = @SCode" &
                " AND p.Series = @gSeries AND p.Number = @gNumber AND p.IPODate = CAST(@gDate AS date) AND p.Pending = @Pending ORDER BY d.LineNo", hash, isPending)
        End Function

        Private Shared Function Query(ByVal con As DbConnection, ByVal sql As String, ByVal hash As Hashtable, ByVal isPending As Boolean) As String
            Dim cmd = con.CreateCommand()
            cmd.CommandText = sql
            hash = New Hashtable(hash) From {{"Pending", isPending}}
            For Each entry As DictionaryEntry In hash
                Dim parameter = cmd.CreateParameter()
                parameter.ParameterName = entry.Key
                parameter.Value = entry.Value
                cmd.Parameters.Add(parameter)
            Next
            Dim adapter = DbProviderFactories.GetFactory(con).CreateDataAdapter()
            adapter.SelectCommand = cmd
            Dim result As New DataSet
            adapter.Fill(result)
            Dim writer As New IO.StringWriter
            result.WriteXml(writer, XmlWriteMode.WriteSchema)
            Return writer.ToString()
        End Function
    End Class
End Namespace
