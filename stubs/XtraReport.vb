' Stand-in for DevExpress XtraReports, which no registry here serves: only the members this
' project calls. In place of the viewer a host shows the report in, ExportToText writes it as
' plain text.
Imports System.Drawing
Imports System.IO

Public Class XRControl
    Public Property Text As String = ""
    Public Property Size As Size
    Public ReadOnly Property DataBindings As New XRBindingCollection
    Public ReadOnly Property Controls As New List(Of XRControl)

    ''' <summary>What the control prints for a row of its bound table (-1 for none).</summary>
    Friend Overridable Function Shown(row As Integer) As String
        Dim binding = DataBindings.FirstOrDefault(Function(b) b.PropertyName = "Text")
        Return If(row >= 0 AndAlso binding IsNot Nothing, binding.Value(row), Text)
    End Function
End Class

Public Class XRLabel
    Inherits XRControl
End Class

Public Class XRTableCell
    Inherits XRControl
End Class

Public Class XRPictureBox
    Inherits XRControl
    Public Property Image As Image
    Public Property CanGrow As Boolean = True

    Friend Overrides Function Shown(row As Integer) As String
        Return If(Image Is Nothing, "", Image.Width & "x" & Image.Height)
    End Function
End Class

Public Class XRBinding
    Friend PropertyName, DataMember, FormatString As String
    Friend DataSource As Object

    ''' <summary>The "Table.Column" value of the given row, formatted; blank for a table the source does not hold.</summary>
    Friend Function Value(row As Integer) As String
        Dim dot = DataMember.LastIndexOf("."c)
        Dim table = CType(DataSource, DataSet).Tables(DataMember.Substring(0, dot))
        If table Is Nothing Then Return ""
        Return String.Format(If(FormatString, "{0}"), table.Rows(row)(DataMember.Substring(dot + 1)))
    End Function
End Class

Public Class XRBindingCollection
    Inherits List(Of XRBinding)

    Public Overloads Sub Add(propertyName As String, dataSource As Object, dataMember As String, Optional formatString As String = Nothing)
        Add(New XRBinding With {.PropertyName = propertyName, .DataSource = dataSource, .DataMember = dataMember, .FormatString = formatString})
    End Sub
End Class

Public Class Band
    Inherits XRControl
End Class

Public Class ReportHeaderBand
    Inherits Band
End Class

Public Class DetailBand
    Inherits Band
End Class

Public Class ReportFooterBand
    Inherits Band
End Class

Public Class DetailReportBand
    Inherits Band
    Public Property DataSource As Object
    Public Property DataMember As String
    Public ReadOnly Property Bands As New List(Of Band)
End Class

Public Class XtraReport
    Inherits XRControl
    Public ReadOnly Property Bands As New List(Of Band)

    ''' <summary>Each band's control texts line by line; a detail report band prints one line per row of its DataMember table.</summary>
    Public Sub ExportToText(stream As Stream)
        Dim writer As New StreamWriter(stream)
        For Each band In Bands
            Dim report = TryCast(band, DetailReportBand)
            If report Is Nothing Then
                For Each line In band.Controls.Select(Function(c) c.Shown(-1)).Where(Function(t) t <> "")
                    writer.WriteLine(line)
                Next
            Else
                For index = 0 To CType(report.DataSource, DataSet).Tables(report.DataMember).Rows.Count - 1
                    Dim row = index
                    For Each inner In report.Bands
                        writer.WriteLine(String.Join(" | ", inner.Controls.Select(Function(c) c.Shown(row))))
                    Next
                Next
            End If
        Next
        writer.Flush()
    End Sub
End Class
