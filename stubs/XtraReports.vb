' Plain stand-in for the DevExpress report engine, which no registry serves here: a report is bands of
' controls, and ExportToText writes their texts, the detail band once for each row of DataMember's table
' (once, with the controls' own texts, when the report has no data source).
Namespace DevExpress.XtraReports.UI
    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Bands As New List(Of Band)

        Public Sub ExportToText(writer As IO.TextWriter)
            For Each band In Bands
                If TypeOf band Is DetailBand AndAlso DataSource IsNot Nothing Then
                    For Each row As DataRow In CType(DataSource, DataSet).Tables(DataMember).Rows
                        writer.WriteLine(String.Join(" | ", band.Controls.Select(Function(c) If(c.DataBindings.TextFor(row), c.Text))))
                    Next
                Else
                    For Each control In band.Controls
                        writer.WriteLine(control.Text)
                    Next
                End If
            Next
        End Sub
    End Class

    Public MustInherit Class Band
        Public ReadOnly Property Controls As New List(Of XRControl)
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

    Public Class XRControl
        Public Property Text As String = ""
        Public ReadOnly Property DataBindings As New XRBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRRichText
        Inherits XRControl

        Public Sub LoadFile(path As String)
            Text = IO.File.ReadAllText(path)
        End Sub
    End Class

    ''' <summary>Binds a property to "Table.Column" of a DataSet, shown through a format string.</summary>
    Public Class XRBindingCollection
        Private ReadOnly bindings As New List(Of Tuple(Of String, DataSet, String, String))

        Public Sub Add(propertyName As String, dataSource As Object, dataMember As String, Optional formatString As String = "{0}")
            bindings.Add(Tuple.Create(propertyName, CType(dataSource, DataSet), dataMember, formatString))
        End Sub

        ''' <summary>The bound Text shown for a row of the report's table, Nothing when Text is not bound.</summary>
        Friend Function TextFor(row As DataRow) As String
            For Each b In bindings.Where(Function(x) x.Item1 = "Text")
                Dim member = b.Item3.Split("."c)
                Return String.Format(b.Item4, b.Item2.Tables(member(0)).Rows(row.Table.Rows.IndexOf(row))(member(1)))
            Next
            Return Nothing
        End Function
    End Class
End Namespace
