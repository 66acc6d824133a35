Imports System.Data.Common

Namespace Global.Fennoren.Web.Util4WSPrint

    ''' <summary>Reads a wholesale bill for its print, as XML text from the database's procedures.</summary>
    Public Class WSPrintHelper

        ''' <summary>The bill's header (Mode "Header") or its totals (Mode "HeaderTotal"); name labels the call.</summary>
        Public Shared Function GetWSHeader4PrintNew(ByVal Con As DbConnection, ByVal Values As Hashtable, ByVal Name As String) As String
            Return RunProcedure("ssp_GetWSHeader4PrintNew", Con, Values)
        End Function

        ''' <summary>The bill's lines.</summary>
        Public Shared Function GetWSalesDetail4Print(ByVal Con As DbConnection, ByVal Values As Hashtable) As String
            Return RunProcedure("ssp_GetWSalesDetail4Print", Con, Values)
        End Function

        ''' <summary>Runs the procedure with the entries as named parameters; "" where it returns nothing.</summary>
        Private Shared Function RunProcedure(ByVal ProcName As String, ByVal Con As DbConnection, ByVal Values As Hashtable) As String
            Using Cmd As DbCommand = Con.CreateCommand()
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandText = ProcName
                For Each Entry As DictionaryEntry In Values
                    Fennoren.Web.Help.Helper.AddParameter(Cmd, CStr(Entry.Key), Entry.Value)
                Next
                Return Convert.ToString(Cmd.ExecuteScalar())
            End Using
        End Function

    End Class

End Namespace
