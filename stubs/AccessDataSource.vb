' Stand-in for ASP.NET's AccessDataSource, which Mono leaves unimplemented: the same control as a
' SqlDataSource on SQLite (Mono.Data.Sqlite), whose database is the file that DataFile names,
' resolved against the page's folder as Access resolves it.
Imports Mono.Data.Sqlite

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

    Protected Overrides Function GetDbProviderFactory() As Data.Common.DbProviderFactory
        Return SqliteFactory.Instance
    End Function
End Class
End Namespace
