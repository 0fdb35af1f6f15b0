''' <summary>
''' Tests the list page tAddRecord.aspx after logging in: row colours, paging, sorting, the
''' registered-only box, and the edit box with its detail view. The three constants are serials that
''' the shared database already holds in the states the colour checks expect. Each step is a
''' PostBack naming a control and the argument that clicking it would send. Each check reads the
''' grid again from the returned HTML.
''' </summary>
Public Class SerialListTests
    Private Const Registered As String = "K7QX2-M4RT9-B8NW3-H6JP5-C2VD1"
    Private Const Expired As String = "P3LZ8-W5KD2-T9FM6-R1GH4-N7YB3"
    Private Const Unregistered As String = "A1B2C-D3E4F-G5H6J-K7L8M-N9P02"

    <Fact>
    Public Sub WithoutLoginRedirectsToTheLoginPage()
        Dim browser As New Browser()
        browser.Open("tAddRecord.aspx")
        Assert.EndsWith("/demo/tManagedb.aspx", browser.Url)
    End Sub

    <Fact>
    Public Sub ListColoursRowsShowsTheServerTimeAndPagesAndSorts()
        Dim browser As New Browser()
        Assert.Matches("服务器当前时间：<span style=""color: red"">[^<]*\d:\d\d:\d\d", browser.LogIn())
        Assert.Equal(10, browser.Rows().Count)
        Assert.Equal("LightPink", browser.Row(Registered)(0))
        Assert.Equal("Red", browser.Row(Expired)(0))
        Assert.Equal("", browser.Row(Unregistered)(0))
        ' Pages hold ten rows, so page 2 shows only the rows numbered 11 and 12.
        browser.PostBack("GridView1", "Page$2")
        Assert.Equal({"11", "12"}, browser.Rows().Select(Function(r) r(1)))
        ' Sorting by SERIAL must order the shown serials by ordinal comparison, with N9P01 first.
        browser.PostBack("GridView1", "Sort$SERIAL")
        Dim serials = browser.Rows().Select(Function(r) r(5)).ToList()
        Assert.Equal(serials.OrderBy(Function(s) s, StringComparer.Ordinal), serials)
        Assert.Equal("A1B2C-D3E4F-G5H6J-K7L8M-N9P01", serials(0))
    End Sub

    <Fact>
    Public Sub RegisteredOnlyBoxHidesAndShowsUnregisteredRows()
        Dim browser As New Browser()
        browser.LogIn()
        ' Ticking an AutoPostBack box is sent as a postback targeting the box, with its field set
        ' to on. The expired serial stays listed because its count is not 0.
        browser.PostBack("CheckRegBox", "", "CheckRegBox", "on")
        Assert.All(browser.Rows(), Sub(r) Assert.NotEqual("0", r(2)))
        Assert.Contains(browser.Rows(), Function(r) r(5) = Expired)
        ' Sorting must keep the filter, so rows with a count of 0 stay hidden.
        browser.PostBack("GridView1", "Sort$SERIAL")
        Assert.All(browser.Rows(), Sub(r) Assert.NotEqual("0", r(2)))
        ' Passing Nothing drops the field, just as a browser sends no field for an unticked box.
        browser.PostBack("CheckRegBox", "", "CheckRegBox", Nothing)
        Assert.Contains(browser.Rows(), Function(r) r(5) = Unregistered)
    End Sub

    ' Ticks the edit box, selects the row of serial and opens it for editing; gives the form's names
    ' of the YUEFEN and SHULIANG boxes and of the Update link.
    Private Shared Function Edit(ByVal browser As Browser, ByVal serial As String) As String()
        browser.PostBack("ShowEditBox", "", "ShowEditBox", "on")
        ' The Select argument is the row's index on the page shown, not its number. FindIndex
        ' gives -1 when the serial is not on that page.
        browser.PostBack("GridView1", "Select$" & browser.Rows().FindIndex(Function(r) r(5) = serial))
        browser.PostBack("CustomerDetail", "Edit$0")
        ' An edit box is found by the title attribute just before its label. The Update link is
        ' found by the end of its __doPostBack call just before its text, where quotes are encoded
        ' as &#39;. A name not found comes out as an empty string.
        Return {"允许使用月数", "安装计算机数", "Update"}.Select(Function(label) _
            Regex.Match(browser.Html, "(CustomerDetail\$ctl\d+)(?:"" title=""|&#39;,&#39;&#39;\)"">)" & label).Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub EditBoxUpdatesMonthsAndComputersOfTheSelectedRow()
        Dim browser As New Browser()
        browser.LogIn()
        Dim names As String() = Edit(browser, "A1B2C-D3E4F-G5H6J-K7L8M-N9P08")
        Assert.Contains("<th scope=""col"" style=""width:45px;"">选择</th>", browser.Html)
        ' Using the Update link's name as the event target submits the edit. The row's indices 3
        ' and 4 must then hold the two values, in order.
        browser.PostBack(names(2), "", names(0), "18", names(1), "3")
        Assert.Equal({"18", "3"}, browser.Row("A1B2C-D3E4F-G5H6J-K7L8M-N9P08").Skip(3).Take(2))
        browser.PostBack("ShowEditBox", "", "ShowEditBox", Nothing)
        Assert.DoesNotContain("id=""CustomerDetail""", browser.Html)
        Assert.DoesNotContain(">选择</th>", browser.Html)
    End Sub

    <Fact>
    Public Sub EditBoxRefusesMarkupByRequestValidation()
        Dim browser As New Browser()
        browser.LogIn()
        Dim names As String() = Edit(browser, "A1B2C-D3E4F-G5H6J-K7L8M-N9P07")
        browser.PostBack(names(2), "", names(0), "<b>5</b>", names(1), "1")
        Assert.Equal(HttpStatusCode.InternalServerError, browser.Status)
        Assert.Contains("HttpRequestValidationException", browser.Html)
    End Sub

    ' With the registered-only box ticked the grid's rows are not those of the whole table: the row
    ' selected must be the one clicked, and showing it must not fail.
    <Fact>
    Public Sub SelectingARegisteredRowShowsThatRow()
        Dim browser As New Browser()
        browser.LogIn()
        browser.PostBack("CheckRegBox", "", "CheckRegBox", "on")
        browser.PostBack("ShowEditBox", "", "ShowEditBox", "on")
        ' The index counts only the filtered rows. The detail view must show the row that was
        ' clicked, with the grid's number for that serial in its 编号 cell.
        browser.PostBack("GridView1", "Select$" & browser.Rows().FindIndex(Function(r) r(5) = Expired))
        Assert.Equal(HttpStatusCode.OK, browser.Status)
        Assert.Contains("<td>编号</td><td>" & browser.Row(Expired)(1) & "</td>", browser.Html)
    End Sub
End Class
