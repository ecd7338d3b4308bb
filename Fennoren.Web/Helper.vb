Imports System.Data.Common
Imports Npgsql

Namespace Help

    ''' <summary>
    ''' Database access and text formatting shared by the bill prints. The database is the one
    ''' that the connection string in the environment variable FENNOREN_CONNECTION names.
    ''' </summary>
    Public Class Helper

        Private Shared ReadOnly Units() As String = {"Zero", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
        ' The Indian grouping: crore (1,00,00,000), lakh (1,00,000), thousand and hundred.
        Private Shared ReadOnly GroupSizes() As Long = {10000000, 100000, 1000, 100}
        Private Shared ReadOnly GroupNames() As String = {"Crore", "Lakh", "Thousand", "Hundred"}

        ''' <summary>
        ''' A new connection, not yet opened, on the connection string in FENNOREN_CONNECTION.
        ''' </summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(Environment.GetEnvironmentVariable("FENNOREN_CONNECTION"))
        End Function

        ''' <summary>
        ''' Calls the database function of that name with the one value, on a connection of its
        ''' own, and returns the text that it gives back.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal procedureName As String, ByVal value As Object) As String
            Using con As DbConnection = GetConnection()
                con.Open()
                Return ExecuteScalar(con, Nothing, "SELECT " & procedureName & "(@p0)", value)
            End Using
        End Function

        ''' <summary>
        ''' The store's value of the option key, read on the connection handed in, or Nothing
        ''' when the store has no such option.
        ''' </summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal paramKey As String, ByVal storeCode As Integer, ByVal con As DbConnection, ByVal trans As DbTransaction) As String
            Return ExecuteScalar(con, trans, "SELECT option_value FROM store_options WHERE param_key = @p0 AND store_code = @p1", paramKey, storeCode)
        End Function

        ''' <summary>
        ''' The Format pattern for that many decimal places: "0.00" for 2, "0" for 0.
        ''' </summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal places As Integer) As String
            If places <= 0 Then Return "0"
            Return "0." & New String("0"c, places)
        End Function

        ''' <summary>
        ''' The amount in English words, in rupees and paise rounded to the nearest paisa, e.g.
        ''' "Rupees One Lakh Five Thousand and Fifty Paise Only".
        ''' </summary>
        Public Shared Function AmountInWords(ByVal amount As Double) As String
            ' Decimal keeps 2.675 from rounding down as its nearest Double would.
            Dim paise As Long = Math.Round(CDec(amount) * 100, MidpointRounding.AwayFromZero)
            Dim words As String = "Rupees " & NumberInWords(paise \ 100)
            If paise Mod 100 > 0 Then words &= " and " & NumberInWords(paise Mod 100) & " Paise"
            Return words & " Only"
        End Function

        Private Shared Function NumberInWords(ByVal number As Long) As String
            For i As Integer = 0 To GroupSizes.Length - 1
                If number >= GroupSizes(i) Then
                    Dim words As String = NumberInWords(number \ GroupSizes(i)) & " " & GroupNames(i)
                    If number Mod GroupSizes(i) > 0 Then words &= " " & NumberInWords(number Mod GroupSizes(i))
                    Return words
                End If
            Next
            If number < 20 Then Return Units(number)
            Return Tens(number \ 10) & If(number Mod 10 > 0, " " & Units(number Mod 10), "")
        End Function

        ''' <summary>
        ''' Runs the SQL on the connection, with the values as its parameters @p0, @p1 and so on,
        ''' and returns the first column of the first row as text.
        ''' </summary>
        Friend Shared Function ExecuteScalar(ByVal con As DbConnection, ByVal trans As DbTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As String
            Using cmd As DbCommand = con.CreateCommand()
                cmd.Transaction = trans
                cmd.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    Dim param As DbParameter = cmd.CreateParameter()
                    param.ParameterName = "p" & i
                    param.Value = values(i)
                    cmd.Parameters.Add(param)
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Function

    End Class

End Namespace
