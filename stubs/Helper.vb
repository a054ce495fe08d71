' Stand-in for the host web application's helper, which can't be had here: connections and settings come
' from the host's config (web.config), store options from the local PostgreSQL that stands in for its database.
Imports System.Configuration
Imports Npgsql

Namespace Fennoren.Web.Help
    Public Module Helper
        Private ReadOnly Ones() As String = Split(" One Two Three Four Five Six Seven Eight Nine Ten Eleven Twelve Thirteen Fourteen Fifteen Sixteen Seventeen Eighteen Nineteen")
        Private ReadOnly Tens() As String = Split("  Twenty Thirty Forty Fifty Sixty Seventy Eighty Ninety")

        Public Function GetConnection() As Common.DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        Public Function GetCarryBagConnection() As Common.DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CarryBag").ConnectionString)
        End Function

        ''' <summary>The store's value of an option, "" when the store has none.</summary>
        Public Function GetOptionValue4ParamKey(key As String, storeCode As Integer, connection As Common.DbConnection, transaction As Common.DbTransaction) As String
            Dim cmd = New NpgsqlCommand("select option_value from store_options where param_key = @key and store_code = @store", connection, transaction)
            cmd.Parameters.AddWithValue("key", key)
            cmd.Parameters.AddWithValue("store", storeCode)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function

        ''' <summary>The binding format of amounts, with the Precision setting's number of decimals.</summary>
        Public Function GetPrecision4Trans() As String
            Return "{0:F" & ConfigurationManager.AppSettings("Precision") & "}"
        End Function

        Public Function GetPrecision4Reports() As String
            Return GetPrecision4Trans()
        End Function

        ''' <summary>The amount in English words, rupees and paise, counted in lakhs and crores.</summary>
        Public Function AmountInWords(amount As Double) As String
            Dim paise = CLng(Math.Round(amount * 100))
            Dim text = "Rupees " & If(paise < 100, "Zero", Words(paise \ 100)) & If(paise Mod 100 > 0, " and Paise " & Words(paise Mod 100), "") & " Only"
            Return Join(Split(text).Where(Function(w) w <> "").ToArray())
        End Function

        Private Function Words(n As Long) As String
            If n >= 10000000 Then Return Words(n \ 10000000) & " Crore " & Words(n Mod 10000000)
            If n >= 100000 Then Return Words(n \ 100000) & " Lakh " & Words(n Mod 100000)
            If n >= 1000 Then Return Words(n \ 1000) & " Thousand " & Words(n Mod 1000)
            If n >= 100 Then Return Words(n \ 100) & " Hundred " & Words(n Mod 100)
            If n >= 20 Then Return Tens(n \ 10) & " " & Ones(n Mod 10)
            Return Ones(n)
        End Function
    End Module
End Namespace
