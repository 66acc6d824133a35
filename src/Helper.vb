Imports System.Configuration
Imports System.Data.Common
Imports Npgsql

Namespace Global.Fennoren.Web.Help

    ''' <summary>The data helpers of the bill print: the connection, the store's options and the text procedures.</summary>
    Public Class Helper

        ''' <summary>A new, closed connection to the database that Web.config names.</summary>
        Public Shared Function GetConnection() As DbConnection
            Return New NpgsqlConnection(ConfigurationManager.ConnectionStrings("FennorenBill").ConnectionString)
        End Function

        ''' <summary>The store's value of an option, found by its group and id; Nothing where the store has none.</summary>
        Public Shared Function GetOptionValue(ByVal OptionGroup As Integer, ByVal OptionId As Integer, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Trans As DbTransaction) As String
            Return ReadOption("option_group = @p1 AND option_id = @p2", Con, Trans, StoreCode, OptionGroup, OptionId)
        End Function

        ''' <summary>The store's value of an option, found by its key; Nothing where the store has none.</summary>
        Public Shared Function GetOptionValue4ParamKey(ByVal ParamKey As String, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Trans As DbTransaction) As String
            Return ReadOption("param_key = @p1", Con, Trans, StoreCode, ParamKey)
        End Function

        Private Shared Function ReadOption(ByVal Condition As String, ByVal Con As DbConnection, ByVal Trans As DbTransaction, ByVal ParamArray Values() As Object) As String
            Using Cmd As DbCommand = Con.CreateCommand()
                Cmd.Transaction = Trans
                Cmd.CommandText = "SELECT option_value FROM store_options WHERE store_code = @p0 AND " & Condition
                For i = 0 To Values.Length - 1
                    AddParameter(Cmd, "p" & i, Values(i))
                Next
                Return CStr(Cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>Adds a parameter to the command; one with no name is positional.</summary>
        Friend Shared Sub AddParameter(ByVal Cmd As DbCommand, ByVal Name As String, ByVal Value As Object)
            Dim Param As DbParameter = Cmd.CreateParameter()
            Param.ParameterName = Name
            Param.Value = Value
            Cmd.Parameters.Add(Param)
        End Sub

        ''' <summary>The Format pattern for a number with that many decimals.</summary>
        Public Shared Function GetPrecision4FormatFnc(ByVal Precision As Integer) As String
            If Precision <= 0 Then Return "0"
            Return "0." & New String("0"c, Precision)
        End Function

        ''' <summary>Runs the procedure with the one value on a connection of its own and returns its text;
        ''' where it finds nothing or fails, a text that says so.</summary>
        Public Shared Function GetResult4StoredProcedure(ByVal ProcName As String, ByVal Value As Object) As String
            Try
                Using Con As DbConnection = GetConnection(), Cmd As DbCommand = Con.CreateCommand()
                    Con.Open()
                    Cmd.CommandType = CommandType.StoredProcedure
                    Cmd.CommandText = ProcName
                    AddParameter(Cmd, "", Value)
                    Dim Result = Convert.ToString(Cmd.ExecuteScalar())
                    If Result = "" Then Return "Nothing found for " & Convert.ToString(Value)
                    Return Result
                End Using
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        Private Shared ReadOnly Ones() As String = {"", "One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten",
            "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
        Private Shared ReadOnly Tens() As String = {"", "", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}

        ''' <summary>The amount in words, in rupees, grouped in crores, lakhs, thousands and hundreds.</summary>
        Public Shared Function AmountInWords(ByVal Amount As Integer) As String
            Return "Rupees " & If(Amount = 0, "Zero", NumberInWords(Amount)) & " Only"
        End Function

        Private Shared Function NumberInWords(ByVal Number As Integer) As String
            If Number >= 10000000 Then Return Group(Number, 10000000, " Crore")
            If Number >= 100000 Then Return Group(Number, 100000, " Lakh")
            If Number >= 1000 Then Return Group(Number, 1000, " Thousand")
            If Number >= 100 Then Return Group(Number, 100, " Hundred")
            If Number >= 20 Then Return Trim(Tens(Number \ 10) & " " & Ones(Number Mod 10))
            Return Ones(Number)
        End Function

        Private Shared Function Group(ByVal Number As Integer, ByVal Unit As Integer, ByVal Name As String) As String
            Return Trim(NumberInWords(Number \ Unit) & Name & " " & NumberInWords(Number Mod Unit))
        End Function

    End Class

End Namespace
