Imports MySql.Data.MySqlClient

Namespace POSMySQL
    Public Class CDBUtil
        ''เปิดการเชื่อมต่อฐานข้อมูลจาก Web.config
        Public Function EstablishConnection() As MySqlConnection
            ' Reads the "POSMySQL" connection string and returns the connection already open; the
            ' caller must close it.
            Dim cnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POSMySQL").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''ค่าในคำสั่ง SQL ส่งเป็น @p0, @p1, ...
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' The connection is already open, so Fill leaves it open for further calls.
            Using adapter As New MySqlDataAdapter(NewCommand(sql, cnn, values))
                adapter.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function Execute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As Integer
            Using cmd As MySqlCommand = NewCommand(sql, cnn, values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Function NewCommand(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            ' A value's position alone sets its name, so an SQL text that uses the same
            ' placeholder twice, as InsertDocument does with @p0, binds it once.
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Class
End Namespace
