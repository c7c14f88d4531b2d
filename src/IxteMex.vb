' Builds a printable internal purchase order copy. CreatePrint reads the order header and line
' items as XML from IPOPrintHelper over one connection and loads each into a DataSet. It then
' fills an RCIxteMex report with the issuing store, the supplying warehouse, the order lines and
' the totals. The properties only store the values CreatePrint reads, so those it uses must be
' assigned before the call. The connection is held in a field, opened at the start of CreatePrint
' and closed in its Finally block, whether the report is built or an exception is rethrown.
Imports System.Data.Common
Imports Fennoren.Shopaid.Data4Sql
Imports System.Configuration
Imports System.Text
Imports System.Drawing

''' <summary>
''' Implements IPOPrint, so callers can set the transaction key through the interface and receive
''' the finished report as Object.
''' </summary>
Public Class IxteMex
    Implements Shopaid.Interfaces.IPOPrint
    Private m_FilePath As String
    Private m_ImagePath As String
    Private m_Mode As String
    Private m_IPOSeries As String
    Private m_Type As String
    Private m_IPODate As Date
    Private m_IPONumber As Integer
    Private m_TerminalNumber As Integer
    Private m_StoreCode As Integer
    Private m_isPending As Boolean
    ''' <summary>
    ''' Each CreatePrint call replaces this with a connection from GetConnection, shares it across
    ''' every lookup (header, detail, client name, store, currency, city), and closes it in Finally.
    ''' </summary>
    Private Con As DbConnection

    ''' <summary>
    ''' Mode, StoreCode, TransactionSeries, TransactionNumber, TransactionDate and ImagePath
    ''' must be set before calling. The result is an RCIxteMex report returned as Object.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Shopaid.Interfaces.IPOPrint.CreatePrint
        Dim baseCurrencyCode As Integer
        Dim strCur As String
        Dim objCity As City
        Dim strFINALHeader As StringBuilder
        Dim clientName As String
        Dim snoColumn As DataColumn
        Dim dsFinalHeader As DataSet
        Dim strXML As String
        Dim dsFinalDetail As DataSet
        Dim strDate As String
        Dim strHash As Hashtable
        Dim PONO As String
        Dim StrFinalDetail As String
        clientName = ""
        Dim strPrecision As String
        strPrecision = "#0.000"
        Try
            ' The same string is both the gDate query parameter and the printed PO date, so the
            ' two always agree; the format gives a two-digit day, an abbreviated month name and a
            ' four-digit year.
            strDate = m_IPODate.ToString("dd-MMM-yyyy")
            Con = Fennoren.Web.Help.Helper.GetConnection()
            Con.Open()
            ' Header query parameters. Mode must parse as an integer or CInt throws before any
            ' query runs, and the Finally block still closes the connection.
            strHash = New Hashtable
            strHash.Add("gDate", strDate)
            strHash.Add("gSeries", m_IPOSeries)
            strHash.Add("gNumber", m_IPONumber)
            strHash.Add("SCode", m_StoreCode)
            strHash.Add("RCode", CInt(m_Mode))
            strHash.Add("TransID", 61)
            strXML = Fennoren.Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyHeader4Print(Con, strHash, m_isPending)
            ' A fresh table is built for the detail call instead of reusing the header one, so
            ' TransID is not sent with the detail query.
            strHash = New Hashtable
            strHash.Add("gDate", strDate)
            strHash.Add("gSeries", m_IPOSeries)
            strHash.Add("gNumber", m_IPONumber)
            strHash.Add("SCode", m_StoreCode)
            strHash.Add("RCode", CInt(m_Mode))
            StrFinalDetail = Fennoren.Web.Util4IPOPrint.IPOPrintHelper.GetInternalPOCopyDetail4Print(Con, strHash, m_isPending, 0)
            ' The PO number is the series followed by the number with no separator; for example,
            ' series "IP" and number 42 give "IP42".
            PONO = m_IPOSeries & CStr(m_IPONumber)
            Dim rdHeader As New IO.StringReader(strXML), rdDetail As IO.StringReader
            dsFinalHeader = New DataSet
            dsFinalHeader.ReadXml(rdHeader)
            rdDetail = New IO.StringReader(StrFinalDetail)
            dsFinalDetail = New DataSet
            dsFinalDetail.ReadXml(rdDetail)
            ' Renaming the first detail table lets DataMember "Products" and every
            ' "Products.Column" binding below resolve; all bindings and row counts use this table.
            dsFinalDetail.Tables(0).TableName = "Products"
            strFINALHeader = New StringBuilder
            clientName = Fennoren.Shopaid.Data4Sql.Setup.GetClientName(Con)
            strFINALHeader.Append(clientName & ControlChars.CrLf)
            Dim Rcopy As New RCIxteMex()
            Dim objStore As New Store("StoreCode=" & m_StoreCode, Con)
            ' The BaseCurrency setting is converted with CInt, so a missing or non-numeric value
            ' throws; the code also decides below whether the amount in words is printed.
            baseCurrencyCode = CInt(System.Configuration.ConfigurationManager.AppSettings("BaseCurrency"))
            Dim objGenCur As Fennoren.Shopaid.GenericCurrency
            objGenCur = New Currency("CurrencyCode=" & baseCurrencyCode, Con)
            strCur = objGenCur.ShortDescription
            Rcopy.CellStoreBrandName.Text = objStore.StoreBrandName
            Rcopy.lblsName.Text = objStore.StoreBrandName
            ' Replaces the default "#0.000" with the store's precision pattern before the header
            ' totals are formatted; the rate column keeps its own fixed format.
            strPrecision = Fennoren.Web.Help.Helper.GetPrecision4Trans(objStore.Precision)
            ' The logo is optional: without IPOLogo.jpg in ImagePath, the image control is left as
            ' designed. Image.FromFile keeps the file open while the image is alive.
            If System.IO.File.Exists(m_ImagePath + IO.Path.DirectorySeparatorChar + "IPOLogo.jpg") Then
                Rcopy.xrImgLogo.Image = Image.FromFile(m_ImagePath + IO.Path.DirectorySeparatorChar + "IPOLogo.jpg")
                Rcopy.xrImgLogo.CanGrow = False
            End If
            If objStore.Address1 <> "" Then
                If objStore.Address2 <> "" Then
                    Rcopy.CellAddress1.Text = objStore.Address1
                End If
            Else
                Rcopy.CellAddress1.Text = ""
            End If
            If objStore.Address2 <> "" Then
                Rcopy.CellAddress2.Text = objStore.Address2 & ", " & objStore.Address3
            Else
                Rcopy.CellAddress2.Text = ""
            End If
            ' City code 0 means no city line; when a city is set, the pincode is appended after
            ' two spaces.
            If objStore.City <> 0 Then
                objCity = New City("CityCode=" & objStore.City, Con)
                Rcopy.CellAddress3.Text = objCity.CityName
                If objStore.Pincode <> "" Then
                    Rcopy.CellAddress3.Text = Rcopy.CellAddress3.Text & "  " & objStore.Pincode
                End If
            End If
            If objStore.LandLine <> "" Then
                Rcopy.lblPhoneNo.Text = "Phone No  " + objStore.LandLine
            End If
            If objStore.TINNumber <> "" Then
                Rcopy.lblTinNumber.Text = "TIN NO     " + objStore.TINNumber
            Else
                Rcopy.lblTinNumber.Text = ""
            End If
            If objStore.CSTNumber <> "" Then
                Rcopy.lblCstNo.Text = "CST NO  " + objStore.CSTNumber
            Else
                Rcopy.lblCstNo.Text = ""
            End If
            If objStore.DLNumber <> "" Then
                Rcopy.lblDLNUmber.Text = "DL No     " + objStore.DLNumber
            Else
                Rcopy.lblDLNUmber.Text = ""
            End If
            ' The supplying warehouse comes from the first header row. Single quotes in its code
            ' are doubled and the value is wrapped in quotes before it goes into the Store filter,
            ' for example A'B becomes 'A''B'. An empty header table makes Rows(0) throw.
            Dim objSupplier As New Store("StoreCode=" & "'" & Replace(dsFinalHeader.Tables(0).Rows(0)("WarehouseCode").ToString(), "'", "''") & "'", Con)
            Rcopy.cellSupName.Text = " " + objSupplier.StoreName
            If objSupplier.Address1 <> String.Empty Then
                Rcopy.cellSupAddress1.Text = " " + objSupplier.Address1
            End If
            If objSupplier.Address2 <> String.Empty Then
                Rcopy.cellAddress.Text = " " + objSupplier.Address2
            End If
            If objSupplier.Address3 <> String.Empty Then
                Rcopy.cellSupAddress3.Text = " " + objSupplier.Address3
            End If
            ' Val turns an empty or non-numeric city into 0, which skips the city line.
            If Val(objSupplier.City) <> 0 Then
                objCity = New City("CityCode=" & objSupplier.City, Con)
                Rcopy.cellsupcode.Text = objCity.CityName & "-" & objSupplier.Pincode
            End If
            Rcopy.Cellsup.Text = "  WareHouseCode: " & objSupplier.StoreCode
            If objSupplier.CSTNumber <> "" Then
                Rcopy.cellCSTNumber.Text = " CST No    " & objSupplier.CSTNumber
            Else
                Rcopy.cellCSTNumber.Text = ""
            End If
            If objSupplier.TINNumber <> "" Then
                Rcopy.cellTINNumber.Text = " TIN No       " & objSupplier.TINNumber
            Else
                Rcopy.cellTINNumber.Text = ""
            End If
            If objSupplier.DLNumber <> "" Then
                Rcopy.cellDLNumber.Text = " DL.No      " & objSupplier.DLNumber
            Else
                Rcopy.cellDLNumber.Text = ""
            End If
            ' The phone number falls back from the landline to the mobile, then to blank.
            If objSupplier.LandLine <> "" Then
                Rcopy.CellPNo.Text = " Phone No   " & objSupplier.LandLine
            Else
                If objSupplier.Mobile <> "" Then
                    Rcopy.CellPNo.Text = " Phone No   " & objSupplier.Mobile
                Else
                    Rcopy.CellPNo.Text = ""
                End If
            End If
            Rcopy.CellPONo.Text = PONO
            Rcopy.CellPodate.Text = strDate
            Rcopy.cellDeliverMode.Text = dsFinalHeader.Tables(0).Rows(0)("IndentTime")
            ' The serial number column exists only in this DataSet and is added after loading. It
            ' is filled 1-based in row order, so three rows get 1, 2 and 3.
            snoColumn = New DataColumn("SNo")
            snoColumn.DataType = System.Type.GetType("System.Int32")
            dsFinalDetail.Tables(0).Columns.Add(snoColumn)
            Dim rowIndex As Integer
            For rowIndex = 0 To (dsFinalDetail.Tables(0).Rows.Count) - 1
                dsFinalDetail.Tables(0).Rows(rowIndex)("SNo") = rowIndex + 1
            Next
            Rcopy.DetailReport.DataSource = dsFinalDetail
            Rcopy.DetailReport.DataMember = "Products"
            Rcopy.cellSNo.DataBindings.Add("Text", dsFinalDetail, "Products.SNo")
            Rcopy.cellPName.DataBindings.Add("Text", dsFinalDetail, "Products.ProductName")
            Rcopy.cellAltCode.DataBindings.Add("Text", dsFinalDetail, "Products.AlternateProductCodes")
            Rcopy.cellUnit.DataBindings.Add("Text", dsFinalDetail, "Products.PurchaseUnit")
            Rcopy.cellQty.DataBindings.Add("Text", dsFinalDetail, "Products.IndentQuantity")
            ' The rate uses a fixed three-decimal format regardless of store precision; for
            ' example, 7.5 shows as 7.500.
            Rcopy.cellRate.DataBindings.Add("Text", dsFinalDetail, "Products.PurchasePrice", "{0:#0.000}")
            Rcopy.lblTotItems.Text = dsFinalDetail.Tables(0).Rows.Count
            ' The product, unit and quantity columns get fixed widths, set the same on the caption
            ' and value cells so headings stay aligned with their data.
            Rcopy.cellPNameCaption.Size = New Size(238, 20)
            Rcopy.cellPName.Size = New Size(238, 20)
            Rcopy.cellUnitCaption.Size = New Size(40, 20)
            Rcopy.cellUnit.Size = New Size(40, 20)
            Rcopy.cellQtyCaption.Size = New Size(64, 20)
            Rcopy.cellQty.Size = New Size(64, 20)
            Rcopy.lblQuantity.Text = dsFinalDetail.Tables(0).Rows.Count
            Rcopy.cellTax.DataBindings.Add("Text", dsFinalDetail, "Products.TaxDescription")
            Rcopy.cellAmt.DataBindings.Add("Text", dsFinalDetail, "Products.Amount")
            ' Header totals are parsed with Val, which reads a leading number and gives 0 for text
            ' it cannot parse. They are then formatted with the store precision.
            Rcopy.lblQuantity.Text = Format(Val(dsFinalHeader.Tables(0).Rows(0)("NetQuantity")), strPrecision)
            Rcopy.CellsubTot.Text = Format(Val(dsFinalHeader.Tables(0).Rows(0)("SubTotal")), strPrecision)
            Rcopy.CellTotVAt.Text = Format(Val(dsFinalHeader.Tables(0).Rows(0)("TotalVat")), strPrecision)
            Rcopy.cellTotAmt.Text = Format(Val(dsFinalHeader.Tables(0).Rows(0)("TotalAmount")), strPrecision)
            Rcopy.lblPreparedBy.Text = dsFinalHeader.Tables(0).Rows(0)("UserName")
            ' The amount in words is printed only when the base currency code is 1, and it is
            ' built from the raw TotalAmount text rather than the formatted one.
            If baseCurrencyCode = 1 Then
                Dim strAmount As String = (dsFinalHeader.Tables(0).Rows(0)("TotalAmount")).ToString
                Rcopy.lblAmtInWords.Text = "Amount In Words: " & Fennoren.Web.Help.Helper.AmountInWords(strAmount)
            Else
                Rcopy.lblAmtInWords.Text = ""
            End If
            ' The amount column heading carries the base currency's short description in
            ' parentheses.
            Rcopy.XrAmttbl.Text = "Amount(" + strCur + ")"
            ' Returned as Object to satisfy the interface signature.
            Return Rcopy
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and failure alike. The Nothing check covers a first call where
            ' GetConnection failed before any connection was assigned.
            If Not Con Is Nothing Then Con.Close()
        End Try
    End Function

    Public Property FilePath() As String Implements Shopaid.Interfaces.IPOPrint.FilePath
        Get
            Return m_FilePath
        End Get
        Set(ByVal value As String)
            m_FilePath = value
        End Set
    End Property

    Public Property ImagePath() As String Implements Shopaid.Interfaces.IPOPrint.ImagePath
        Get
            Return m_ImagePath
        End Get
        Set(ByVal value As String)
            m_ImagePath = value
        End Set
    End Property

    ''' <summary>
    ''' Passed unchanged to both the header and detail helper queries.
    ''' </summary>
    Public Property IsPending() As Boolean Implements Shopaid.Interfaces.IPOPrint.IsPending
        Get
            Return m_isPending
        End Get
        Set(ByVal value As Boolean)
            m_isPending = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as text but converted with CInt when sent as RCode, so it must hold an integer.
    ''' </summary>
    Public Property Mode() As String Implements Shopaid.Interfaces.IPOPrint.Mode
        Get
            Return m_Mode
        End Get
        Set(ByVal value As String)
            m_Mode = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as SCode to both queries and used to load the issuing store's details.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Shopaid.Interfaces.IPOPrint.StoreCode
        Get
            Return m_StoreCode
        End Get
        Set(ByVal value As Integer)
            m_StoreCode = value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Shopaid.Interfaces.IPOPrint.TerminalNumber
        Get
            Return m_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            m_TerminalNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Formatted into both the query date and the printed PO date.
    ''' </summary>
    Public Property TransactionDate() As Date Implements Shopaid.Interfaces.IPOPrint.TransactionDate
        Get
            Return m_IPODate
        End Get
        Set(ByVal value As Date)
            m_IPODate = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as gNumber and appended to TransactionSeries to form the printed PO number.
    ''' </summary>
    Public Property TransactionNumber() As Integer Implements Shopaid.Interfaces.IPOPrint.TransactionNumber
        Get
            Return m_IPONumber
        End Get
        Set(ByVal value As Integer)
            m_IPONumber = value
        End Set
    End Property

    ''' <summary>
    ''' Sent as gSeries and used as the prefix of the printed PO number.
    ''' </summary>
    Public Property TransactionSeries() As String Implements Shopaid.Interfaces.IPOPrint.TransactionSeries
        Get
            Return m_IPOSeries
        End Get
        Set(ByVal value As String)
            m_IPOSeries = value
        End Set
    End Property

    Public Property Type() As String Implements Shopaid.Interfaces.IPOPrint.Type
        Get
            Return m_Type
        End Get
        Set(ByVal value As String)
            m_Type = value
        End Set
    End Property
End Class
