Imports System.Configuration
Imports System.Data.Common
Imports Npgsql

Namespace Global.Fennoren.Web.Help
    Public Class Helper
        Private Shared ReadOnly Ones() As String = Split(" One Two Three Four Five Six Seven Eight Nine Ten Eleven Twelve Thirteen Fourteen Fifteen Sixteen Seventeen Eighteen Nineteen")
        Private Shared ReadOnly Tens() As String = Split("  Twenty Thirty Forty Fifty Sixty Seventy Eighty Ninety")

        ''' <summary>A new, unopened connection on the host's appSettings key "ConnectionString".</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.AppSettings("ConnectionString"))
        End Function

        ''' <summary>The number format for that many decimal places: 2 gives "#0.00".</summary>
        Public Shared Function GetPrecision4Trans(ByVal precision As Integer) As String
            Return If(precision > 0, "#0." & New String("0"c, precision), "#0")
        End Function

        ''' <summary>
        ''' The amount in English words, whole rupees with Indian grouping, then the paise when
        ''' there are any: "1234.50" gives "Rupees One Thousand Two Hundred Thirty Four and
        ''' Fifty Paise Only".
        ''' </summary>
        Public Shared Function AmountInWords(ByVal amount As String) As String
            Dim value As Decimal = Math.Round(CDec(amount), 2)
            Dim rupees As Long = Math.Truncate(value)
            Dim paise As Long = (value - rupees) * 100
            Return "Rupees" & If(rupees = 0, " Zero", Words(rupees)) & If(paise = 0, "", " and" & Words(paise) & " Paise") & " Only"
        End Function

        Private Shared Function Words(ByVal number As Long) As String
            If number >= 10000000 Then Return Words(number \ 10000000) & " Crore" & Words(number Mod 10000000)
            If number >= 100000 Then Return Words(number \ 100000) & " Lakh" & Words(number Mod 100000)
            If number >= 1000 Then Return Words(number \ 1000) & " Thousand" & Words(number Mod 1000)
            If number >= 100 Then Return Words(number \ 100) & " Hundred" & Words(number Mod 100)
            If number >= 20 Then Return " " & Tens(number \ 10) & Words(number Mod 10)
            Return If(number > 0, " " & Ones(number), "")
        End Function
    End Class
End Namespace
