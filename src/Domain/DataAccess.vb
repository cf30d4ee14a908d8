Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The one way the business classes reach the database. The SQL is Oracle's, so every
    ''' connection first switches the server to its Oracle mode.
    ''' </summary>
    Public Class DataAccess

        ''' <summary>
        ''' Runs a query whose values are given as @p0, @p1, ... in the order of values.
        ''' </summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As New MySqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                con.Open()
                Using cmd As New MySqlCommand("SET sql_mode=ORACLE", con)
                    cmd.ExecuteNonQuery()
                    cmd.CommandText = sql
                    For i As Integer = 0 To values.Length - 1
                        cmd.Parameters.AddWithValue("@p" & i, values(i))
                    Next
                    Using da As New MySqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' ANDs a condition that the page built into the query, as it is.
        ''' </summary>
        Public Shared Function AndWhere(ByVal sql As String, ByVal condition As String) As String
            If Trim(condition) = "" Then Return sql
            Return sql & " AND (" & condition & ")"
        End Function

    End Class

End Namespace
