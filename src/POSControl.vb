Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Every query goes through MakeCommand, so values are always sent as parameters and never
    ''' pasted into the SQL text.
    ''' </summary>
    Public Class CDBUtil

        'Opens the connection named POS in Web.config
        Public Function EstablishConnection() As MySqlConnection
            ' The caller owns the opened connection and must close it. A missing "POS" entry makes
            ' ConnectionStrings return Nothing, which fails here.
            Dim objCnn As New MySqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            objCnn.Open()
            Return objCnn
        End Function

        'Runs a query whose values are given in order as @p0, @p1, ...
        Public Function List(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' No transaction is given, so reads do not see uncommitted writes of a transaction
            ' held elsewhere.
            Dim objDA As New MySqlDataAdapter(MakeCommand(strSQL, objCnn, Nothing, values))
            ' Fill opens a closed connection itself and puts it back to its earlier state.
            objDA.Fill(dt)
            Return dt
        End Function

        Public Sub SqlExecute(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal ParamArray values() As Object)
            ' The write joins objTrans, so a later rollback by the caller undoes it.
            MakeCommand(strSQL, objCnn, objTrans, values).ExecuteNonQuery()
        End Sub

        Private Function MakeCommand(ByVal strSQL As String, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal values() As Object) As MySqlCommand
            Dim objCmd As New MySqlCommand(strSQL, objCnn, objTrans)
            Dim intI As Integer
            ' Names come from position: values(0) becomes @p0, values(1) becomes @p1. An empty
            ' ParamArray adds nothing.
            For intI = 0 To values.Length - 1
                ' AddWithValue picks the MySQL type from the .NET type of each value.
                objCmd.Parameters.AddWithValue("@p" & intI, values(intI))
            Next
            Return objCmd
        End Function
    End Class

    Public Class FormatClass
    End Class

End Namespace
