''' <summary>
''' Tests the login page through Browser. Each test opens tManagedb.aspx with a fresh cookie jar and
''' posts its form with chosen field values plus the name and caption of the button being clicked.
''' It then checks the returned HTML, the status, or the URL reached after redirects.
''' </summary>
Public Class LoginTests
    Private Shared Function Value(ByVal html As String, ByVal name As String) As String
        ' Gives Nothing when the named input is absent or has no value attribute, which is how a
        ' cleared box renders.
        Return Browser.Attribute(Regex.Match(html, "<input [^>]*name=""" & name & """[^>]*>").Value, "value")
    End Function

    <Fact>
    Public Sub PageShowsTheServerTime()
        Assert.Matches("模拟登录验证</font><br />\s*[^<]*\d{4}[^<]*\d:\d\d:\d\d", New Browser().Open("tManagedb.aspx"))
    End Sub

    <Fact>
    Public Sub LogInChecksTheTrimmedNameAndPassword()
        Dim browser As New Browser()
        browser.Open("tManagedb.aspx")
        Assert.Contains("用户名和密码不能为空", browser.Post("txtID", "", "txtName", "", "btnSubmit", "登录"))
        Assert.Contains("用户名和密码不能为空", browser.Post("txtID", "   ", "txtName", "x", "btnSubmit", "登录"))
        Assert.Contains("对不起！您输入的用户名或密码不正确", browser.Post("txtID", "user01", "txtName", "www.demo-vendor", "btnSubmit", "登录"))
        ' The correct pair surrounded by spaces must still log in. Success shows only as the
        ' redirect to tAddRecord.aspx.
        browser.Post("txtID", "  user01 ", "txtName", "www.demo-vendor.example ", "btnSubmit", "登录")
        Assert.EndsWith("/demo/tAddRecord.aspx", browser.Url)
    End Sub

    <Fact>
    Public Sub ResetButtonsClearTheirFields()
        Dim browser As New Browser()
        browser.Open("tManagedb.aspx")
        Assert.Null(Value(browser.Post("txtID", "user01", "txtName", "secret", "btnReset", "重写"), "txtID"))
        Dim page As String = browser.Post("txtOldPassW", "a", "txtNewPassW1", "b", "txtNewPassW2", "b", "chPassWReset", "重写")
        Assert.Equal(HttpStatusCode.OK, browser.Status)
        For Each name As String In {"txtOldPassW", "txtNewPassW1", "txtNewPassW2"}
            Assert.Null(Value(page, name))
        Next
        ' Besides clearing the three boxes, this reset must render chPassWSubmit with a disabled
        ' attribute.
        Assert.Matches("<input [^>]*name=""chPassWSubmit""[^>]*disabled=", page)
    End Sub
End Class
