Imports System.Net.Http

' The tests share one running site and its database.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A browser on the running site (SITE_URL): keeps its cookies, follows redirects, and posts the
' form of the page last shown with its fields as rendered, as the page's buttons and
' __doPostBack do.
Public Class Browser
    Public Shared ReadOnly Root As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080") & "/demo/"
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Url As String
    Public Status As HttpStatusCode
    Public Html As String

    Public Function Open(ByVal page As String) As String
        Return Take(Client.GetAsync(Root & page).Result)
    End Function

    ' fields: name, value pairs that change the form; a value of Nothing leaves the field out.
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim values As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim name As String = Attribute(input.Value, "name"), type As String = Attribute(input.Value, "type")
            If type = "submit" OrElse (type = "checkbox" AndAlso Not input.Value.Contains("checked=")) Then Continue For
            values(name) = If(type = "checkbox", "on", If(Attribute(input.Value, "value"), ""))
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            If fields(i + 1) Is Nothing Then values.Remove(fields(i)) Else values(fields(i)) = fields(i + 1)
        Next
        Return Take(Client.PostAsync(Url, New FormUrlEncodedContent(values)).Result)
    End Function

    ' What __doPostBack(target, argument) sends, as a link or an AutoPostBack box does.
    Public Function PostBack(ByVal target As String, ByVal argument As String, ByVal ParamArray fields() As String) As String
        Return Post({"__EVENTTARGET", target, "__EVENTARGUMENT", argument}.Concat(fields).ToArray())
    End Function

    Public Function LogIn() As String
        Open("tManagedb.aspx")
        Return Post("txtID", "user01", "txtName", "www.demo-vendor.example", "btnSubmit", "登录")
    End Function

    ' The rows of GridView1 shown: each as its background colour ("" for none), then its cells.
    Public Function Rows() As List(Of String())
        Dim grid As String = Html.Substring(Html.IndexOf("id=""GridView1"""))
        Dim result As New List(Of String())
        For Each row As Match In Regex.Matches(grid.Substring(0, grid.IndexOf("</table>")), "<tr( style=""background-color:(\w+);"")?>\s*(<td.*?)</tr>", RegexOptions.Singleline)
            Dim cells = Regex.Matches(row.Groups(3).Value, "<td[^>]*>(.*?)</td>").Select(Function(c) WebUtility.HtmlDecode(c.Groups(1).Value).Trim())
            If Regex.IsMatch(cells(0), "^\d+$") Then result.Add({row.Groups(2).Value}.Concat(cells).ToArray())
        Next
        Return result
    End Function

    Public Function Row(ByVal serial As String) As String()
        Return Rows().Single(Function(r) r(5) = serial)
    End Function

    Private Function Take(ByVal response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri.ToString()
        Status = response.StatusCode
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Public Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim found As Match = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function
End Class
