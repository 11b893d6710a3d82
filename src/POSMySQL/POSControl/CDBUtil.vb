Namespace POSMySQL.POSControl

    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            ' Opens a connection from the POSDB connection string; the caller owns it and must
            ' close it.
            Dim conn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POSDB").ConnectionString)
            conn.Open()
            Return conn
        End Function

        ' The values are the parameters @p0, @p1, ... of the SQL.
        Private Function Command(ByVal sql As String, ByVal conn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                ' Parameters are positional, with @p0 first; one value may be referenced more than
                ' once in the SQL, and every @pN used needs a value at index N.
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function

        Public Function List(ByVal sql As String, ByVal conn As MySqlConnection, ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' Fill opens and closes the connection itself if it is closed.
            Call New MySqlDataAdapter(Command(sql, conn, values)).Fill(dt)
            Return dt
        End Function

        Public Function Execute(ByVal sql As String, ByVal conn As MySqlConnection, ParamArray values() As Object) As Integer
            ' Returns the affected row count, which
            ' RequestPrepareBatch_RemoveDocumentDataFromToBatch uses to tell whether a document
            ' was in the batch.
            Return Command(sql, conn, values).ExecuteNonQuery()
        End Function

    End Class

    Public Class FormatClass
        Public MaterialQtyFormat As String = "#,##0.00"
    End Class

    Public Class UtilityFunction

        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal conn As MySqlConnection)
            Dim dt As DataTable = New CDBUtil().List("SELECT MaterialAmountDecimal FROM property", conn)
            If dt.Rows.Count > 0 Then
                Dim decimals As Integer = CInt(dt.Rows(0)("MaterialAmountDecimal"))
                ' MaterialAmountDecimal 3 gives #,##0.000, 0 or less gives #,##0, and no property
                ' row keeps #,##0.00.
                formatObject.MaterialQtyFormat = "#,##0" & If(decimals > 0, "." & New String("0"c, decimals), "")
            End If
        End Sub

    End Class

End Namespace
