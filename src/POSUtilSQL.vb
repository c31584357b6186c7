Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront

    Public Module POSUtilSQL

        Public Function ListAllShopData(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
            ' Shops are ProductLevel rows, sorted by code, so S01 comes before S02.
            Return dbUtil.List("SELECT ProductLevelID, ProductLevelCode, ProductLevelName FROM ProductLevel ORDER BY ProductLevelCode", objCnn)
        End Function

        Public Function GetServerCurrentDateTime(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As Date
            ' The time comes from the database server's clock rather than the web server's. The
            ' single cell is converted to Date implicitly.
            Return dbUtil.List("SELECT NOW()", objCnn).Rows(0).Item(0)
        End Function

    End Module

End Namespace
