' Stands in for SQL Server (the ERP's database server) on this machine: listens on
' 127.0.0.1, speaks TDS to System.Data.SqlClient and keeps each database in a SQLite file.
'
' Settings (command line first, then environment, then default):
'   --port N         STANDIN_SQL_PORT      14330
'   --data DIR       STANDIN_SQL_DATA      <temp>/sqlserver-standin   (one <database>.sqlite per Initial Catalog)
'   --schema FILE    STANDIN_SQL_SCHEMA    schema.sql beside SqlServer.vbproj (makes a database not seen before)
'   --user NAME      STANDIN_SQL_USER      sa
'   --password PW    STANDIN_SQL_PASSWORD  demo
'   --debug          STANDIN_SQL_DEBUG=1   hex dump of every packet and the SQL to stderr

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class Settings
    Public Port As Integer = 14330
    Public DataDir As String = Path.Combine(Path.GetTempPath(), "sqlserver-standin")
    Public SchemaFile As String
    Public User As String = "sa"
    Public Password As String = "demo"
    Public Debug As Boolean
End Class

Module Program

    Private Function FindSchema() As String
        Dim d = AppContext.BaseDirectory
        While d IsNot Nothing
            If File.Exists(Path.Combine(d, "SqlServer.vbproj")) Then Return Path.Combine(d, "schema.sql")
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Return Path.Combine(AppContext.BaseDirectory, "schema.sql")
    End Function

    Function Main(args As String()) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim s As New Settings
        Dim env = Function(n As String) Environment.GetEnvironmentVariable(n)
        If env("STANDIN_SQL_PORT") <> "" Then s.Port = CInt(env("STANDIN_SQL_PORT"))
        If env("STANDIN_SQL_DATA") <> "" Then s.DataDir = env("STANDIN_SQL_DATA")
        If env("STANDIN_SQL_SCHEMA") <> "" Then s.SchemaFile = env("STANDIN_SQL_SCHEMA")
        If env("STANDIN_SQL_USER") <> "" Then s.User = env("STANDIN_SQL_USER")
        If env("STANDIN_SQL_PASSWORD") IsNot Nothing Then s.Password = env("STANDIN_SQL_PASSWORD")
        s.Debug = env("STANDIN_SQL_DEBUG") = "1"
        Dim i = 0
        While i < args.Length
            Dim a = args(i)
            Dim v = If(i + 1 < args.Length, args(i + 1), "")
            Select Case a
                Case "--port" : s.Port = CInt(v) : i += 1
                Case "--data" : s.DataDir = v : i += 1
                Case "--schema" : s.SchemaFile = v : i += 1
                Case "--user" : s.User = v : i += 1
                Case "--password" : s.Password = v : i += 1
                Case "--debug" : s.Debug = True
                Case Else
                    Console.Error.WriteLine("usage: SqlServer [--port N] [--data DIR] [--schema FILE] [--user NAME] [--password PW] [--debug]")
                    Return 2
            End Select
            i += 1
        End While
        If s.SchemaFile Is Nothing Then s.SchemaFile = FindSchema()
        Directory.CreateDirectory(s.DataDir)

        Dim listener As New TcpListener(IPAddress.Loopback, s.Port)
        listener.Start()
        Console.Error.WriteLine("[sqlserver] SQL Server stand-in listening on 127.0.0.1," & s.Port & ", data " & s.DataDir & ", schema " & s.SchemaFile)
        While True
            Dim c = listener.AcceptTcpClient()
            c.NoDelay = True
            Dim sesja As New Sesja(c, s)
            Dim t As New Thread(AddressOf sesja.Run) With {.IsBackground = True}
            t.Start()
        End While
        Return 0
    End Function
End Module
