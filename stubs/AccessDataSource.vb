' Stand-in for ASP.NET's AccessDataSource, which Mono leaves unimplemented: the same control as a
' SqlDataSource on SQLite (Mono.Data.Sqlite), whose database is the file that DataFile names,
' resolved against the page's folder as Access resolves it.
' One difference of Mono's controls is met here. Mono's DetailsView keeps the columns of the first
' table that it binds in a request: when a select finds its parameters changed (GridView1 rebound
' with another SelectedValue), the view's changed event makes the DetailsView bind a second table
' inside the first binding, which then fails ("Column 'xlhID' does not belong to table
' DefaultView"). The select reads the new values already, so that event is not raised while it runs.

Namespace Global.System.Web.UI.WebControls
Public Class AccessDataSource
    Inherits SqlDataSource

    Public Property DataFile As String

    ' DataFile names the database; a connection string set directly is ignored.
    Public Overrides Property ConnectionString As String
        Get
            Return "Data Source=" & MapPathSecure(DataFile)
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Protected Overrides Function CreateDataSourceView(ByVal viewName As String) As SqlDataSourceView
        Return New SelectingView(Me, viewName, Context)
    End Function

    Private Class SelectingView
        Inherits SqlDataSourceView
        Private InSelect As Boolean

        Public Sub New(ByVal owner As SqlDataSource, ByVal name As String, ByVal context As HttpContext)
            MyBase.New(owner, name, context)
        End Sub

        Protected Overrides Function ExecuteSelect(ByVal arguments As DataSourceSelectArguments) As Collections.IEnumerable
            InSelect = True
            Try
                Return MyBase.ExecuteSelect(arguments)
            Finally
                InSelect = False
            End Try
        End Function

        Protected Overrides Sub OnDataSourceViewChanged(ByVal e As EventArgs)
            If Not InSelect Then MyBase.OnDataSourceViewChanged(e)
        End Sub
    End Class

    Protected Overrides Function GetDbProviderFactory() As Data.Common.DbProviderFactory
        Return SqliteFactory.Instance
    End Function
End Class
End Namespace
