' Test host: runs the program's own start.sh on a copy of the site, on free loopback ports, with the
' SQL Server stand-in's fresh sample data. One instance serves every test class (collection "Site").
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class Site
    Implements IDisposable

    Public ReadOnly BaseUrl As String
    Public ReadOnly SiteDir As String
    Public ReadOnly SqlPort As Integer
    Private ReadOnly mWorkDir As String
    Private ReadOnly mProcess As Process

    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>With unreachableDatabase, web.config points at a closed port instead of the stand-in.</summary>
    Protected Sub New(unreachableDatabase As Boolean)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        mWorkDir = Path.Combine(Path.GetTempPath(), "pagetests-" & Guid.NewGuid().ToString("N"))
        SiteDir = Path.Combine(mWorkDir, "site")
        Dim source As String = Path.Combine(root, "001_part", "src")
        Directory.CreateDirectory(Path.Combine(SiteDir, "bin"))
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(SiteDir, Path.GetFileName(f)))
        Next
        For Each f As String In Directory.GetFiles(Path.Combine(source, "bin"))
            File.Copy(f, Path.Combine(SiteDir, "bin", Path.GetFileName(f)))
        Next
        SqlPort = FreePort()
        Dim configPort As Integer = If(unreachableDatabase, FreePort(), SqlPort)
        Dim config As String = Path.Combine(SiteDir, "web.config")
        File.WriteAllText(config, EditConfig(Text.RegularExpressions.Regex.Replace(File.ReadAllText(config), "127\.0\.0\.1,\d+", "127.0.0.1," & configPort)))

        Dim info As New ProcessStartInfo("bash", Path.Combine(root, "start.sh")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("SITE_DIR") = SiteDir
        info.EnvironmentVariables("WEB_PORT") = FreePort().ToString
        info.EnvironmentVariables("FCGI_PORT") = FreePort().ToString
        info.EnvironmentVariables("SQL_PORT") = SqlPort.ToString
        info.EnvironmentVariables("NO_BUILD") = "1"
        mProcess = Process.Start(info)
        Dim line As String = mProcess.StandardOutput.ReadLine()
        Do Until line Is Nothing OrElse line.StartsWith("Started: ")
            line = mProcess.StandardOutput.ReadLine()
        Loop
        If line Is Nothing Then Throw New InvalidOperationException("start.sh did not start; see " & mWorkDir)
        BaseUrl = line.Substring("Started: ".Length).Replace("login.aspx", "")
    End Sub

    ''' <summary>A derived site may change web.config's text before the program starts.</summary>
    Protected Overridable Function EditConfig(config As String) As String
        Return config
    End Function

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Runs a query on one of the stand-in's databases and returns the first column of every row.</summary>
    Public Function Query(database As String, sql As String) As List(Of Object)
        Dim result As New List(Of Object)
        Using connection As New SqlClient.SqlConnection("Data Source=127.0.0.1," & SqlPort & ";User ID=sa;Password=sa;Initial Catalog=" & database & ";")
            connection.Open()
            Using command As New SqlClient.SqlCommand(sql, connection), reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    result.Add(reader.GetValue(0))
                Loop
            End Using
        End Using
        Return result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-TERM " & mProcess.Id).WaitForExit()
        mProcess.WaitForExit(20000)
    End Sub
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

''' <summary>The program with web.config pointing at a closed port: every database call fails.</summary>
Public Class UnreachableSite
    Inherits Site

    Public Sub New()
        MyBase.New(True)
    End Sub
End Class

''' <summary>The program with LimitRowCount 4: two people (two header rows each) per list page.</summary>
Public Class SmallPageSite
    Inherits Site

    Protected Overrides Function EditConfig(config As String) As String
        Return config.Replace("<appSettings>", "<appSettings><add key=""LimitRowCount"" value=""4"" />")
    End Function
End Class

<CollectionDefinition("SmallPages")>
Public Class SmallPagesCollection
    Implements ICollectionFixture(Of SmallPageSite)
End Class
