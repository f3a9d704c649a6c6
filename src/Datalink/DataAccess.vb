Namespace Cylaza.Datalink
    ''' <summary>
    ''' Runs the business classes' SQL against the database named by the "CAS" connection string in
    ''' web.config. Each connection runs in Oracle mode, the dialect the SQL is written in, where a
    ''' backslash in a literal is plain text.
    ''' </summary>
    Public Class DataAccess

        ''' <summary>
        ''' Runs a query and returns its rows. Values go in as parameters, given as name and value
        ''' pairs: GetDataTable("select ... where MH_CODE = @mhCode", "@mhCode", mhCode).
        ''' </summary>
        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray nameValues() As Object) As DataTable
            Using con As New MySqlConnector.MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                con.Open()
                Using mode As New MySqlConnector.MySqlCommand("SET SESSION sql_mode='ORACLE,NO_BACKSLASH_ESCAPES'", con)
                    mode.ExecuteNonQuery()
                End Using
                Using cmd As New MySqlConnector.MySqlCommand(sql, con)
                    For i As Integer = 0 To nameValues.Length - 2 Step 2
                        cmd.Parameters.AddWithValue(CStr(nameValues(i)), If(nameValues(i + 1), DBNull.Value))
                    Next
                    Dim dt As New DataTable
                    Using da As New MySqlConnector.MySqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                    Return dt
                End Using
            End Using
        End Function
    End Class
End Namespace
