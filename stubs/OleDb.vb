' Stand-in for System.Data.OleDb, which Mono does not implement: the members that testreg.aspx
' calls, on SQLite (Mono.Data.Sqlite) in the file that the connection string's data source names.
' "?" parameters are bound by position, as OleDb binds them, and the SQL's Now() is an SQLite
' function giving the local time.

Namespace Global.System.Data.OleDb
Public Class OleDbConnection
    Friend ReadOnly Connection As SqliteConnection

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(NowFunction))
    End Sub

    Public Sub New(ByVal connectionString As String)
        Dim builder As New Common.DbConnectionStringBuilder()
        builder.ConnectionString = connectionString
        Connection = New SqliteConnection("Data Source=" & CStr(builder("data source")))
    End Sub

    Public Sub Open()
        Connection.Open()
    End Sub

    Public Sub Close()
        Connection.Close()
    End Sub
End Class

Public Class OleDbCommand
    Private ReadOnly Command As SqliteCommand
    Public ReadOnly Parameters As OleDbParameterCollection

    Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
        Command = New SqliteCommand(sql, connection.Connection)
        Parameters = New OleDbParameterCollection(Command.Parameters)
    End Sub

    Public Function ExecuteReader() As OleDbDataReader
        Return New OleDbDataReader(Command.ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Return Command.ExecuteNonQuery()
    End Function
End Class

Public Class OleDbParameterCollection
    Private ReadOnly Parameters As SqliteParameterCollection

    Friend Sub New(ByVal parameters As SqliteParameterCollection)
        Me.Parameters = parameters
    End Sub

    ' The name is not used: each value takes the next "?" of the SQL.
    Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
        Parameters.Add(New SqliteParameter() With {.Value = value})
    End Sub
End Class

Public Class OleDbDataReader
    Private ReadOnly Reader As SqliteDataReader

    Friend Sub New(ByVal reader As SqliteDataReader)
        Me.Reader = reader
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return Reader(name)
        End Get
    End Property

    Public Function Read() As Boolean
        Return Reader.Read()
    End Function

    Public Sub Close()
        Reader.Close()
    End Sub
End Class

<SqliteFunction(Name:="Now", Arguments:=0, FuncType:=FunctionType.Scalar)>
Friend Class NowFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(ByVal args() As Object) As Object
        Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function
End Class
End Namespace
