' Stand-in for the maker's data access (INFisi_21_bd), which can't be had: it runs the SQL it is given
' on MariaDB through MySqlConnector.
Imports MySqlConnector

Namespace INFisi_21_bd
    Public Class AcessoDados
        Public Property ConectionString As String

        Public Function DataTable_Get(ByVal sSql As String) As DataTable
            Dim dt As New DataTable
            Using con As New MySqlConnection(ConectionString)
                Using da As New MySqlDataAdapter(sSql, con)
                    da.Fill(dt)
                End Using
            End Using
            Return dt
        End Function
    End Class
End Namespace
