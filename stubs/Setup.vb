' Stand-in for the host's data layer, which can't be had here: reads the local PostgreSQL's setup table.
Imports Npgsql

Namespace Fennoren.Shopaid.Data4Sql
    Public Module Setup
        Public Function GetClientName(connection As Common.DbConnection) As String
            Return Convert.ToString(New NpgsqlCommand("select client_name from setup", connection).ExecuteScalar())
        End Function
    End Module
End Namespace
