Namespace pRoMiSeUtil

    Public Module pRoMiSeUtil

        'Reads <Text RefNo TextID Lang1 Lang2 ...> elements of the language file and keeps those of refNo
        Public Function GetLanguageDataTable(ByVal strRootPath As String, ByVal strXMLFileName As String, ByVal intRefNo As Integer, ByVal intLangID As Integer) As DataTable
            Dim dsLang As New DataSet
            ' ReadXml infers tables from element names, so every <Text> element becomes a row of
            ' table "Text" with one column per attribute. A missing file throws here.
            dsLang.ReadXml(System.IO.Path.Combine(strRootPath, strXMLFileName))
            ' Inferred columns hold strings, so RefNo is compared as quoted text. ToTable copies
            ' the matching rows into a new, independent table.
            Return New DataView(dsLang.Tables("Text"), "RefNo = '" & intRefNo & "'", "", DataViewRowState.CurrentRows).ToTable
        End Function

        Public Function GetLanguageText(ByVal dtLang As DataTable, ByVal intTextID As Integer, ByVal strColumnName As String, ByVal strDefault As String) As String
            Dim rows() As DataRow = dtLang.Select("TextID = '" & intTextID & "'")
            ' The default is returned when no row matches, when the column is absent (for example
            ' Lang3 in a file with only Lang1 and Lang2), or when the cell is null. When TextID
            ' repeats, only the first match is used.
            If rows.Length = 0 OrElse Not dtLang.Columns.Contains(strColumnName) OrElse IsDBNull(rows(0).Item(strColumnName)) Then
                Return strDefault
            End If
            Return rows(0).Item(strColumnName)
        End Function

        Public Function FormatDateTimeForMySQL(ByVal dtDate As Date) As String
            ' The invariant culture keeps the separators and digits fixed whatever the server
            ' culture is. HH gives a zero-padded 24-hour time.
            Return dtDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
        End Function

    End Module

End Namespace
