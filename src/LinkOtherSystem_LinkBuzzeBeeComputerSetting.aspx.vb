Imports System.Data
Imports System.Web.UI.WebControls
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports BackOfficeSettingSQL.BackOfficeSettingSQL
Imports POSDBSQLFront.POSUtilSQL
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSBackOfficeReport.BackOfficeReport

''' <summary>
''' Shows a per-shop table of computers with an editable BuzzeBees terminal ID for each, and saves
''' the edited IDs back. Page_Load opens the MySQL connection held in objCnn and loads the language
''' table; on the first request it also fills the labels and the shop list, and renders the table
''' for shop 0. Each row's text box is named from its ComputerID, and cmdSubmit_Click builds the
''' same names again to read the posted values. It writes them in one transaction and then
''' re-renders the table. The connection is shared by every handler in the request and is closed in
''' Page_Unload.
''' </summary>
Public Class LinkOtherSystem_LinkBuzzeBeeComputerSetting
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead

    Protected WithEvents lblHeader As System.Web.UI.WebControls.Label
    Protected WithEvents cboShopName As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblGoBack As System.Web.UI.WebControls.Label
    Protected WithEvents dvUpdateText As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents lblComputerID As System.Web.UI.WebControls.Label
    Protected WithEvents thComputerID As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblShopName As System.Web.UI.WebControls.Label
    Protected WithEvents thShopName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblComputerName As System.Web.UI.WebControls.Label
    Protected WithEvents thComputerName As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblBuzzeBeeTerminalID As System.Web.UI.WebControls.Label
    Protected WithEvents thTerminalID As System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents dvComputerSetting As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.Button
    Protected WithEvents mainForm As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents dvErrorMsg As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents showContent As System.Web.UI.HtmlControls.HtmlGenericControl

    Dim dbUtil As New CDBUtil
    ''' <summary>
    ''' Replaced by the connection from EstablishConnection in Page_Load. The click and index-change
    ''' handlers run after Load in the same request, so they reuse it.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    Dim staffID As Integer = 1
    Dim dtLangData As DataTable
    ''' <summary>
    ''' Only a starting value; SetLanguageDataTable overwrites it with "lang" plus the session
    ''' LangID before any lookup.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Dim FormatObject As New FormatClass

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get

            Return _
                CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.GlobalParam
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.GlobalParam)
        End Get
    End Property

    ''' <summary>
    ''' The page works only for an authenticated user whose session carries the
    ''' LinkToBuzzeBeeSetting flag, or when the ForTestData app setting is "1". Otherwise nothing is
    ''' loaded or rendered.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'apply localization

        If ((User.Identity.IsAuthenticated And Session("LinkToBuzzeBeeSetting")) Or System.Configuration.ConfigurationManager.AppSettings("ForTestData") = "1") Then
            Try

                objCnn = dbUtil.EstablishConnection()

                SetLanguageDataTable()

                ' On postbacks the labels and shop list are not rebuilt. The table is re-rendered
                ' only by the submit and shop-change handlers.
                If Me.Page.IsPostBack = False Then
                    'set Label Text depend on current language
                    SetTextInLabel()
                    dvUpdateText.InnerHtml = ""
                    dvErrorMsg.InnerHtml = ""

                    Call LoadShopIntoCombo()
                    ' 0 is the value of the "All Shop" item that LoadShopIntoCombo selects, so the
                    ' first view matches the selected combo item.
                    Call LoadShopBuzzeBeeTerminalID(0)

                End If


            Catch ex As Exception
                ' The full exception text is encoded and shown, and saving is disabled for this
                ' response.
                dvErrorMsg.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.ToString)
                cmdSubmit.Enabled = False
            End Try
        End If

    End Sub

    Protected Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        objCnn.Close()
    End Sub


    ''' <summary>
    ''' Loads reference 9007 from Language09.xml under the application root. LangID defaults to 1
    ''' when the session lacks it, giving the column "lang1".
    ''' </summary>
    Private Sub SetLanguageDataTable()
        Dim intRefNo As Integer

        Dim strRootPath As String = Request.PhysicalApplicationPath

        Dim strXMLFileName As String = "Language09.xml"
        intRefNo = 9007

        'set language 
        If Session("LangID") Is Nothing Then
            Session("LangID") = 1
        End If
        'set text follow language file
        strLangColumnName = "lang" & Session("LangID").ToString

        dtLangData = GetLanguageDataTable(strRootPath, strXMLFileName, intRefNo, 1)

    End Sub

    ''' <summary>
    ''' Each lookup takes a row number in the language table and falls back to the given default
    ''' text.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "Link To BuzzeBees Terminal Setting")
        lblComputerID.Text = GetLanguageText(dtLangData, 5, strLangColumnName, "ID")
        lblShopName.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "Shop Name")
        lblComputerName.Text = GetLanguageText(dtLangData, 7, strLangColumnName, "Computer Name")
        lblBuzzeBeeTerminalID.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "BuzzeBees TerminalID")
        lblGoBack.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "Back to Config Setting")
        cmdSubmit.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "บันทึก")

    End Sub

    ''' <summary>
    ''' The list always starts with a value-0 "All Shop" entry. Shops follow, shown as "code : name"
    ''' with ProductLevelID as the value.
    ''' </summary>
    Private Sub LoadShopIntoCombo()
        Dim dtList As DataTable
        Dim objLstItem As ListItem
        Dim intI As Integer

        dtList = ListAllShopData(dbUtil, objCnn)
        cboShopName.Items.Clear()
        objLstItem = New ListItem
        objLstItem.Text = GetLanguageText(dtLangData, 8, strLangColumnName, "--- All Shop ---")
        objLstItem.Value = 0
        cboShopName.Items.Add(objLstItem)

        For intI = 0 To dtList.Rows.Count - 1
            objLstItem = New ListItem
            objLstItem.Text = dtList.Rows(intI).Item("ProductLevelCode") & " : " & dtList.Rows(intI).Item("ProductLevelName")
            objLstItem.Value = dtList.Rows(intI).Item("ProductLevelID")
            cboShopName.Items.Add(objLstItem)

        Next

        cboShopName.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Builds the table rows as raw HTML in dvComputerSetting, one row per computer returned for
    ''' shopID.
    ''' </summary>
    Private Sub LoadShopBuzzeBeeTerminalID(ByVal shopID As Integer)
        Dim dt As DataTable
        Dim strHTML As String
        Dim intI As Integer
        Dim strInputName As String
        Dim strBuilder As New System.Text.StringBuilder

        dt = ListBuzzeBeeComputerConfig(dbUtil, objCnn, shopID)

        For intI = 0 To dt.Rows.Count - 1
            ' A null terminal ID is replaced in the DataTable itself, so the text box renders
            ' empty rather than failing the conversion.
            If IsDBNull(dt.Rows(intI).Item("BuzzeBee_TerminalID")) Then
                dt.Rows(intI).Item("BuzzeBee_TerminalID") = ""
            End If

            strBuilder.Append("<tr>")

            'Create Dynamic HTML Text Box for input
            strInputName = "txtComputerTerminal_" & dt.Rows(intI).Item("ComputerID")

            strHTML = "<td class=""text"" align=""center"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(intI).Item("ComputerID"))) & "</td>"
            strBuilder.Append(strHTML)

            strHTML = "<td class=""text"" align=""left"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(intI).Item("ProductLevelCode"))) & " : " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(intI).Item("ProductLevelName"))) & "</td>"
            strBuilder.Append(strHTML)

            strHTML = "<td class=""text"" align=""left"">" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(intI).Item("ComputerName"))) & "</td>"
            strBuilder.Append(strHTML)

            strHTML = "<td class=""text""><input type=""text"" name=""" & System.Web.HttpUtility.HtmlEncode(strInputName) & """ value=""" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(intI).Item("BuzzeBee_TerminalID"))) & """></td>"

            strBuilder.Append(strHTML)

            strBuilder.Append("</tr>")

        Next

        dvComputerSetting.InnerHtml = strBuilder.ToString

        ' With no rows there is nothing to save, so the button is disabled.
        If dt.Rows.Count = 0 Then
            cmdSubmit.Enabled = False
        Else
            cmdSubmit.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Saves posted terminal IDs for the computers of the selected shop. Every update in one submit
    ''' gets the same staff ID and the same database-server timestamp.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        Dim dt As DataTable
        Dim intI As Integer
        Dim strInputName As String
        Dim strInputValue As String
        Dim tran As MySqlTransaction
        Dim dtServerDate As Date
        Dim strFDate As String
        Dim intStaffID As Integer
        Dim blnTextboxFound As Boolean

        dvUpdateText.InnerText = ""
        dvErrorMsg.InnerHtml = ""

        ' The computer list is queried again here rather than taken from the rendered table. Only
        ' computers whose text box came back in the post are updated.
        dt = ListAllComputerInShop(dbUtil, objCnn, cboShopName.SelectedValue)

        intStaffID = Session("StaffID")
        dtServerDate = GetServerCurrentDateTime(dbUtil, objCnn)
        strFDate = FormatDateTimeForMySQL(dtServerDate)

        ' All updates commit or roll back together. On any exception nothing is saved, the error
        ' is shown and the table is not re-rendered.
        tran = objCnn.BeginTransaction(IsolationLevel.Serializable)
        Try

            For intI = 0 To dt.Rows.Count - 1

                strInputName = "txtComputerTerminal_" & dt.Rows(intI).Item("ComputerID")
                ' A missing field means the box was not on the submitted page, so that computer is
                ' skipped. A box cleared by the user posts "" and is saved as empty.
                If Request.Form(strInputName) Is Nothing Then
                    strInputValue = ""
                    blnTextboxFound = False
                Else
                    strInputValue = Request.Form(strInputName)
                    blnTextboxFound = True
                End If

                If blnTextboxFound Then
                    UpdateBuzzeBeeComputerConfig(dbUtil, objCnn, tran, dt.Rows(intI).Item("ComputerID"), strInputValue, intStaffID, strFDate)
                End If

            Next


            tran.Commit()


        Catch ex As Exception
            tran.Rollback()
            dvErrorMsg.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.ToString)
            Exit Sub
        End Try

        ' The "F" pattern gives the full long date and time of the server timestamp used for the
        ' updates.
        dvUpdateText.InnerHtml = "Updated " & dtServerDate.ToString("F") & "<hr size=""0"">"
        ' Re-rendering shows the values as stored after the commit.
        Call LoadShopBuzzeBeeTerminalID(cboShopName.SelectedValue)

    End Sub

    Protected Sub cboShopName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboShopName.SelectedIndexChanged
        ' The selected value is the ProductLevelID string, or "0" for all shops, and is converted
        ' to the Integer parameter.
        Call LoadShopBuzzeBeeTerminalID(cboShopName.SelectedValue)
    End Sub
End Class
