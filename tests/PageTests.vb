Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

'Drives the site that ./start.sh serves, on the shops and computers of tests/data.sql
Public Class PageTests
    Const PageUrl As String = "http://127.0.0.1:8080/LinkOtherSystem_LinkBuzzeBeeComputerSetting.aspx"
    ''' <summary>
    ''' xUnit creates a new class instance for each test, so each test gets its own client.
    ''' </summary>
    Private ReadOnly client As New HttpClient

    Private Function Open() As String
        Return client.GetStringAsync(PageUrl).Result
    End Function

    'Posts the page back as a browser does: its hidden fields, the chosen shop, then the given names and values
    Private Function Post(ByVal html As String, ByVal shopID As String, ByVal ParamArray fields() As String) As String
        ' The shop goes in first, so a later field of the same name overrides it.
        Dim form As New Dictionary(Of String, String) From {{"cboShopName", shopID}}
        ' Only fields whose names start with __ are captured, such as __VIEWSTATE and
        ' __EVENTVALIDATION, and only when the attributes appear in the order name, id, value.
        For Each m As Match In Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = m.Groups(2).Value
        Next
        ' Fields come as name/value pairs: ("a","1","b","2") posts a=1 and b=2. An odd count fails
        ' on fields(intI + 1).
        For intI = 0 To fields.Length - 1 Step 2
            form(fields(intI)) = fields(intI + 1)
        Next
        Return client.PostAsync(PageUrl, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Function PickShop(ByVal shopID As String) As String
        ' Setting __EVENTTARGET to the dropdown mimics its auto-postback, so the page rebuilds its
        ' table for that shop.
        Return Post(Open(), shopID, "__EVENTTARGET", "cboShopName")
    End Function

    Private Function Save(ByVal shopID As String, ByVal ParamArray boxes() As String) As String
        ' Posting from the shop's own page sends that page's hidden state, and cmdSubmit=Save acts
        ' as the button click. Only the given boxes are posted.
        Return Post(PickShop(shopID), shopID, boxes.Concat({"cmdSubmit", "Save"}).ToArray)
    End Function

    'The terminal ID in each text box of the table, by computer ID
    Private Function Terminals(ByVal html As String) As Dictionary(Of String, String)
        ' Keys follow page order, and a repeated computer ID would make ToDictionary throw.
        Return Regex.Matches(html, "name=""txtComputerTerminal_(\d+)"" value=""([^""]*)""").ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
    End Function

    <Fact>
    Public Sub OpenListsLabelsShopsAndEveryComputer()
        Dim html = Open()
        Assert.Contains("<span id=""lblHeader"">Link To BuzzeBees Terminal Setting</span>", html)
        Assert.Matches("value=""0"">--- All Shop ---</option>\s*<option value=""1"">S01 : Shop One</option>", html)
        Assert.Contains(">3</td><td class=""text"" align=""left"">S02 : Shop Two</td><td class=""text"" align=""left"">POS-3</td>", html)
        Assert.Equal({"1", "2", "3", "4"}, Terminals(html).Keys)
        ' Computer 2 has no saved terminal, so its box is expected to be empty.
        Assert.Equal("", Terminals(html)("2"))
        Assert.Equal("T-3", Terminals(html)("3"))
    End Sub

    <Fact>
    Public Sub OpenShowsWhyItCouldNotLoadAndOffersNoSave()
        Dim file = IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/Language09.xml")
        ' Renaming the language file makes loading fail. Finally restores it even when an
        ' assertion fails.
        IO.File.Move(file, file & ".off")
        Try
            Dim html = Open()
            Assert.Matches("<div id=""dvErrorMsg"">[^<]*Language09.xml", html)
            Assert.Contains("disabled=""disabled"" id=""cmdSubmit""", html)
        Finally
            IO.File.Move(file & ".off", file)
        End Try
    End Sub

    <Fact>
    Public Sub PickingAShopNarrowsTheTable()
        Assert.Equal({"3", "4"}, Terminals(PickShop("2")).Keys)
        ' Shop 3 is expected to leave Save disabled.
        Assert.Contains("disabled=""disabled"" id=""cmdSubmit""", PickShop("3"))
    End Sub

    <Fact>
    Public Sub SaveStoresTheTerminalIDAndReloads()
        ' The random suffix makes the value differ from every earlier run, so a match proves this
        ' save wrote it.
        Dim terminalID = "T-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim html = Save("0", "txtComputerTerminal_1", terminalID)
        Assert.Contains("Updated ", html)
        Assert.Equal(terminalID, Terminals(html)("1"))
        ' A fresh GET shows the value was stored, not just echoed back by the postback.
        Assert.Equal(terminalID, Terminals(Open())("1"))
    End Sub

    <Fact>
    Public Sub FailedSaveRollsBackWholeAndShowsTheError()
        Dim before = Terminals(Open())("1")
        ' 51 characters make MySQL reject box 2 with "Data too long". Box 1 must still hold its
        ' old value, which shows the whole save rolled back and not only the failing row.
        Dim html = Save("1", "txtComputerTerminal_1", "T-NEW", "txtComputerTerminal_2", New String("x"c, 51))
        Assert.Contains("Data too long", html)
        Assert.DoesNotContain("Updated ", html)
        Assert.Equal(before, Terminals(Open())("1"))
    End Sub

    <Fact>
    Public Sub SaveKeepsToThePostedBoxesOfTheChosenShop()
        Dim before = Terminals(Open())
        ' Box 1 belongs to shop 1, so it must be ignored. Box 3 is not posted, so it must keep
        ' T-3.
        Save("2", "txtComputerTerminal_4", "T-FOUR", "txtComputerTerminal_1", "T-OTHER")
        Dim after = Terminals(Open())
        Assert.Equal("T-FOUR", after("4"))
        Assert.Equal("T-3", after("3"))
        Assert.Equal(before("1"), after("1"))
    End Sub

    <Fact>
    Public Sub SecondSaveReplacesTheFirst()
        ' The second save hits a computer that already has a row, so the existing value must be
        ' replaced rather than added.
        Save("2", "txtComputerTerminal_4", "T-FIRST")
        Dim html = Save("2", "txtComputerTerminal_4", "T-SECOND")
        Assert.Contains("Updated ", html)
        Assert.Equal("T-SECOND", Terminals(html)("4"))
    End Sub
End Class
