Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace BackOfficeSettingSQL

    ''' <summary>
    ''' Each member takes the caller's CDBUtil and open connection, so the caller decides when the
    ''' connection opens and closes.
    ''' </summary>
    Public Module BackOfficeSettingSQL

        'Computers of the shop (all shops for 0) with their shop and saved BuzzeBees terminal ID
        Public Function ListBuzzeBeeComputerConfig(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
            ' The one value fills both @p0 slots: shopID 0 makes the first test true and keeps
            ' every computer, while shopID 2 keeps only computers whose ProductLevelID is 2. The
            ' INNER JOIN drops computers whose shop row is missing, and the LEFT JOIN keeps
            ' computers with no saved config, giving a DBNull terminal ID.
            Return dbUtil.List("SELECT c.ComputerID, c.ComputerName, p.ProductLevelCode, p.ProductLevelName, b.BuzzeBee_TerminalID " &
                "FROM ComputerName c INNER JOIN ProductLevel p ON p.ProductLevelID = c.ProductLevelID " &
                "LEFT JOIN BuzzeBeeComputerConfig b ON b.ComputerID = c.ComputerID " &
                "WHERE @p0 = 0 OR c.ProductLevelID = @p0 ORDER BY c.ComputerID", objCnn, shopID)
        End Function

        Public Function ListAllComputerInShop(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal shopID As Integer) As DataTable
            ' Returns the same rows as ListBuzzeBeeComputerConfig, terminal column included.
            Return ListBuzzeBeeComputerConfig(dbUtil, objCnn, shopID)
        End Function

        Public Sub UpdateBuzzeBeeComputerConfig(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction,
                                                ByVal computerID As Integer, ByVal terminalID As String, ByVal staffID As Integer, ByVal strFDate As String)
            ' When the insert would duplicate an existing key, that row's terminal, staff and date
            ' are overwritten instead. The statement runs on objTrans, so the caller's commit or
            ' rollback decides whether it sticks.
            dbUtil.SqlExecute("INSERT INTO BuzzeBeeComputerConfig (ComputerID, BuzzeBee_TerminalID, UpdateStaffID, UpdateDate) VALUES (@p0, @p1, @p2, @p3) " &
                "ON DUPLICATE KEY UPDATE BuzzeBee_TerminalID = @p1, UpdateStaffID = @p2, UpdateDate = @p3", objCnn, objTrans, computerID, terminalID, staffID, strFDate)
        End Sub

    End Module

End Namespace
