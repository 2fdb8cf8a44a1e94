' Stands in for SQL Server: a console program that listens on 127.0.0.1, speaks the TDS that
' System.Data.SqlClient sends, and executes the T-SQL on SQLite (one file per catalog).
'   dotnet SqlServer.dll [--port N] [--data DIR] [--script FILE] [--verbose]
'   or SQLSTUB_PORT, SQLSTUB_DATA, SQLSTUB_SCRIPT
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Settings
    Public Port As Integer = 14330
    Public DataDir As String
    Public Script As String
    Public Verbose As Boolean
End Module

Module Program
    Function Main(args As String()) As Integer
        Dim projectDir = FindProjectDir()
        Settings.Port = CInt(If(Arg(args, "--port"), If(Environment.GetEnvironmentVariable("SQLSTUB_PORT"), "14330")))
        Settings.DataDir = Path.GetFullPath(If(Arg(args, "--data"), If(Environment.GetEnvironmentVariable("SQLSTUB_DATA"), Path.Combine(AppContext.BaseDirectory, "data"))))
        Settings.Script = Path.GetFullPath(If(Arg(args, "--script"), If(Environment.GetEnvironmentVariable("SQLSTUB_SCRIPT"), Path.Combine(projectDir, "..", "..", "src", "database.sql"))))
        Settings.Verbose = args.Contains("--verbose")
        Dim listener As New TcpListener(IPAddress.Loopback, Settings.Port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & Settings.Port)
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim t As New Thread(AddressOf New TdsSession(client).Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function

    Private Function Arg(args As String(), name As String) As String
        Dim i = Array.IndexOf(args, name)
        Return If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), Nothing)
    End Function

    ''' <summary>stubs/SqlServer: the folder of SqlServer.vbproj above the built program.</summary>
    Private Function FindProjectDir() As String
        Dim d = New DirectoryInfo(AppContext.BaseDirectory)
        While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, "SqlServer.vbproj")) Then Return d.FullName
            d = d.Parent
        End While
        Return Directory.GetCurrentDirectory()
    End Function
End Module
