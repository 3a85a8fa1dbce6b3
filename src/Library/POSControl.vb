Imports System.Configuration

Namespace POSMySQL.POSControl

    ''' <summary>Opens MySQL/MariaDB connections from Web.config's settings and runs SQL on them.</summary>
    Public Class CDBUtil

        ''' <summary>
        ''' Reads DBServer and DBName from appSettings and hands them to the two-argument overload.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("DBServer"), ConfigurationManager.AppSettings("DBName"))
        End Function

        ''' <summary>The same credentials on another server and database.</summary>
        Public Function EstablishConnection(ByVal server As String, ByVal database As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder()
            builder.Server = server
            builder.Database = database
            builder.UserID = ConfigurationManager.AppSettings("DBUser")
            builder.Password = ConfigurationManager.AppSettings("DBPassword")
            builder.CharacterSet = "utf8mb4"
            builder.SslMode = MySqlSslMode.None
            Dim cnn As New MySqlConnection(builder.ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>
        ''' This method and sqlExecute are instance wrappers with the arguments reversed; they pass
        ''' no parameter values, so the SQL must be complete as given.
        ''' </summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection) As DataTable
            Return Query(cnn, sql)
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection) As Integer
            Return Execute(cnn, sql)
        End Function

        ''' <summary>Runs a query whose values are passed as @p0, @p1, ... parameters.</summary>
        Friend Shared Function Query(ByVal cnn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable()
            Using cmd As MySqlCommand = Command(cnn, sql, values), adapter As New MySqlDataAdapter(cmd)
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Returns the count of affected rows, which is 0 when nothing matched; ExecuteNonQuery
        ''' needs the connection to be open.
        ''' </summary>
        Friend Shared Function Execute(ByVal cnn As MySqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using cmd As MySqlCommand = Command(cnn, sql, values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Function Command(ByVal cnn As MySqlConnection, ByVal sql As String, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Class

    Public Class FormatClass
        ''' <summary>
        ''' Defaults that stay in place when FormatParam finds no globalproperty row.
        ''' </summary>
        Public CurrencyFormat As String = "#,##0.00"
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction
        ''' <summary>Reads the number formats from the program's settings.</summary>
        Public Sub FormatParam(ByVal format As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            ' Writes into the caller's instance instead of returning one, using only the first
            ' globalproperty row.
            Dim dt As DataTable = CDBUtil.Query(cnn, "SELECT CurrencyFormat, MaterialQtyFormat FROM globalproperty")
            If dt.Rows.Count > 0 Then
                format.CurrencyFormat = dt.Rows(0)("CurrencyFormat")
                format.MaterialQtyFormat = dt.Rows(0)("MaterialQtyFormat")
            End If
        End Sub
    End Class

End Namespace
