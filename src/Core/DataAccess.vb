Namespace Cylaza.Mediware.CAS.Core
    ' Runs the data layer's SQL on the database of the "TVDisplay" connection string in Web.config;
    ' the values go in as the parameters @p0, @p1, ... in their order.
    Friend Module DataAccess
        Private Function OpenCommand(ByVal sql As String, ByVal values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, New NpgsqlConnection(ConfigurationManager.ConnectionStrings("TVDisplay").ConnectionString))
            For i As Integer = 0 To values.Length - 1
                ' Nothing goes in as DBNull.Value, so the parameter is sent as SQL NULL.
                cmd.Parameters.AddWithValue("p" & i, If(values(i), DBNull.Value))
            Next
            cmd.Connection.Open()
            Return cmd
        End Function

        Public Function GetTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' Using disposes the reader, then the connection, then the command. Load reads every
            ' row first, so the table stays usable once the connection is closed.
            Using cmd = OpenCommand(sql, values), cn = cmd.Connection, reader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
            Return dt
        End Function

        Public Function GetScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            Using cmd = OpenCommand(sql, values), cn = cmd.Connection
                ' Gives the first column of the first row, or Nothing when the query returns no
                ' rows.
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd = OpenCommand(sql, values), cn = cmd.Connection
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
    End Module
End Namespace
