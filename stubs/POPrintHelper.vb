' Stand-in for the host web application's PO print helper, which can't be had here: runs a stored function
' of the local PostgreSQL that stands in for the host's database.
Imports Npgsql

Namespace Fennoren.Web.Util4POPrint
    Public Module POPrintHelper
        ''' <summary>Runs the named stored function with the values, as text, on its own connection; returns its XML text.</summary>
        Public Function GetResult4StoredProcedure(name As String, ParamArray values() As Object) As String
            Using con = CType(Help.Helper.GetConnection(), NpgsqlConnection)
                con.Open()
                Dim cmd = New NpgsqlCommand("select " & name & "(" & String.Join(", ", values.Select(Function(v, i) "@p" & i)) & ")", con)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, Convert.ToString(values(i)))
                Next
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Function
    End Module
End Namespace
