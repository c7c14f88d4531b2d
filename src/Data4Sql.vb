Imports System.Data.Common

Namespace Global.Fennoren.Shopaid
    ''' <summary>A currency as the rest of the program sees it.</summary>
    Public Class GenericCurrency
        ''' <summary>
        ''' Set by Currency from the ShortDescription column of the row that its condition selects.
        ''' </summary>
        Public Property ShortDescription() As String
    End Class
End Namespace

Namespace Global.Fennoren.Shopaid.Data4Sql
    ''' <summary>
    ''' Shared by the constructors below, each of which reads one row and copies its columns into
    ''' read-only properties.
    ''' </summary>
    Friend Module Table
        ''' <summary>
        ''' The row of the table that the condition selects, read on the open connection. The
        ''' condition is SQL given by the caller.
        ''' </summary>
        Function ReadRow(ByVal table As String, ByVal condition As String, ByVal con As DbConnection) As DataRow
            ' The connection must already be open. The command is disposed on every path,
            ' including when the query fails.
            Using cmd = con.CreateCommand()
                cmd.CommandText = "SELECT * FROM " & table & " WHERE " & condition
                Dim rows As New DataTable
                Using reader = cmd.ExecuteReader()
                    ' Load reads every matching row into the table before the reader closes, so
                    ' the row returned below stays usable afterward.
                    rows.Load(reader)
                End Using
                ' If no row matches, Rows(0) throws IndexOutOfRangeException. If several match,
                ' the first in the order the database returned is kept.
                Return rows.Rows(0)
            End Using
        End Function
    End Module

    Public Class Currency
        Inherits GenericCurrency

        Public Sub New(ByVal condition As String, ByVal con As DbConnection)
            ' ToString turns a NULL column, read as DBNull, into an empty string.
            ShortDescription = ReadRow("Currency", condition, con)!ShortDescription.ToString()
        End Sub
    End Class

    Public Class City
        Public ReadOnly Property CityName() As String

        ''' <summary>
        ''' The condition is placed into the query exactly as given, so it must be a valid SQL
        ''' condition on the City table.
        ''' </summary>
        Public Sub New(ByVal condition As String, ByVal con As DbConnection)
            CityName = ReadRow("City", condition, con)!CityName.ToString()
        End Sub
    End Class

    Public Class Setup
        ''' <summary>The client name held in table Setup.</summary>
        Public Shared Function GetClientName(ByVal con As DbConnection) As String
            Using cmd = con.CreateCommand()
                cmd.CommandText = "SELECT ClientName FROM Setup"
                ' ExecuteScalar takes the first column of the first row. Convert.ToString gives an
                ' empty string both when the table is empty and when the value is NULL.
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Function
    End Class

    ''' <summary>A store or warehouse. A NULL text column reads as "".</summary>
    Public Class Store
        Public ReadOnly Property StoreCode() As Integer
        Public ReadOnly Property StoreName() As String
        Public ReadOnly Property StoreBrandName() As String
        Public ReadOnly Property Address1() As String
        Public ReadOnly Property Address2() As String
        Public ReadOnly Property Address3() As String
        ''' <summary>The city code, 0 for none.</summary>
        Public ReadOnly Property City() As Integer
        Public ReadOnly Property Pincode() As String
        Public ReadOnly Property LandLine() As String
        Public ReadOnly Property Mobile() As String
        Public ReadOnly Property TINNumber() As String
        Public ReadOnly Property CSTNumber() As String
        Public ReadOnly Property DLNumber() As String
        ''' <summary>Decimal places of the store's amounts.</summary>
        Public ReadOnly Property Precision() As Integer

        Public Sub New(ByVal condition As String, ByVal con As DbConnection)
            Dim row = ReadRow("Store", condition, con)
            ' The integer columns are assigned without ToString, so a NULL in StoreCode, City or
            ' Precision throws InvalidCastException rather than reading as zero.
            StoreCode = row!StoreCode
            StoreName = row!StoreName.ToString()
            StoreBrandName = row!StoreBrandName.ToString()
            Address1 = row!Address1.ToString()
            Address2 = row!Address2.ToString()
            Address3 = row!Address3.ToString()
            City = row!City
            Pincode = row!Pincode.ToString()
            LandLine = row!LandLine.ToString()
            Mobile = row!Mobile.ToString()
            TINNumber = row!TINNumber.ToString()
            CSTNumber = row!CSTNumber.ToString()
            DLNumber = row!DLNumber.ToString()
            Precision = row!Precision
        End Sub
    End Class
End Namespace
