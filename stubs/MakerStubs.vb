' Stand-in for the maker's database helper libraries (POSMySQL and DbUtilsModule), which can't be
' had: only the members that ClsCashInOut calls, doing the work through MySql.Data.

Namespace POSMySQL.POSControl

    Public Class CDBUtil

        ' Runs a query on the connection handed in and returns all its rows.
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection) As DataTable
            Dim dt As New DataTable
            Using adapter As New MySqlDataAdapter(strSQL, objCnn)
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        ' Runs a statement on the connection handed in; an error throws to the caller.
        Public Sub sqlExecute(ByVal strSQL As String, ByVal objCnn As MySqlConnection)
            Using cmd As New MySqlCommand(strSQL, objCnn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace

Namespace DbUtilsModule

    Public Class DbUtils

        ' A quoted MySQL datetime literal, the same in every culture.
        Public Shared Function FormatDateTime(ByVal value As Date) As String
            Return value.ToString("\'yyyy-MM-dd HH:mm:ss\'", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
