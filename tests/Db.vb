Imports System.Configuration

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs SQL on the database stand-in, for the tests' own customer data; values go in as @p0, @p1, …</summary>
Public Module Db

    ''' <summary>
    ''' Exec returns the count of rows the statement affected, and the tests use it for setup and
    ''' cleanup statements whose result they ignore.
    ''' </summary>
    Public Function Exec(sql As String, ParamArray values As Object()) As Integer
        Return Run(sql, values, Function(cmd) cmd.ExecuteNonQuery())
    End Function

    Public Function Scalar(sql As String, ParamArray values As Object()) As Object
        Return Run(sql, values, Function(cmd) cmd.ExecuteScalar())
    End Function

    Public Function Rows(sql As String, ParamArray values As Object()) As DataTable
        ' The reader is drained into a DataTable inside the callback, so the rows are loaded
        ' before Run disposes the connection.
        Return Run(sql, values, Function(cmd)
                                    Dim table As New DataTable
                                    Using reader = cmd.ExecuteReader()
                                        table.Load(reader)
                                    End Using
                                    Return table
                                End Function)
    End Function

    Private Function Run(Of T)(sql As String, values As Object(), work As Func(Of MySqlConnector.MySqlCommand, T)) As T
        Using connection As New MySqlConnector.MySqlConnection(ConfigurationManager.ConnectionStrings("BankHoConnectionString").ConnectionString)
            connection.Open()
            Using cmd As New MySqlConnector.MySqlCommand(sql, connection)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Return work(cmd)
            End Using
        End Using
    End Function

End Module
