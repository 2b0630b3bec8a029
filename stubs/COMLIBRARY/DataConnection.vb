' Stand-in for COMLIBRARY.DataConnection, the data connection of the programs' SQL Server. It runs
' the given SQL unchanged on the PostgreSQL database that stands in for it, through Npgsql.
Imports Npgsql

Namespace COMLIBRARY

    Public Class DataConnection

        Private ReadOnly m_strConnectionString As String

        Public Sub New(ByVal strConnectionString As String)
            m_strConnectionString = strConnectionString
        End Sub

        ''' <summary>Fills a DataTable from the SQL; with blnKeyInfo the primary keys come along.</summary>
        Public Function GetTableSchema(ByVal strSql As String, ByVal blnKeyInfo As Boolean) As DataTable
            Using conn As New NpgsqlConnection(m_strConnectionString), adapter As New NpgsqlDataAdapter(strSql, conn)
                If blnKeyInfo Then
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                End If
                Dim dtbResult As New DataTable
                adapter.Fill(dtbResult)
                Return dtbResult
            End Using
        End Function

        Public Function GetDataTable(ByVal strSql As String) As DataTable
            Return GetTableSchema(strSql, False)
        End Function

        ''' <summary>The first column of the first row, Nothing when there is no row.</summary>
        Public Function ExecuteScaler(ByVal strSql As String) As Object
            Using conn As New NpgsqlConnection(m_strConnectionString)
                conn.Open()
                Using cmd As New NpgsqlCommand(strSql, conn)
                    Return cmd.ExecuteScalar()
                End Using
            End Using
        End Function

    End Class

End Namespace
