Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' A copy of the VB site (markup, bin, web.config, global resources, Cache) with its template CRM and
''' stand-in database, served by the xsp4 stand-in (stubs/WebHost) on a free port of 127.0.0.1; SendSms
''' reaches the Confidence Center stand-in, which runs on another free port. Each client holds its
''' own session.
''' </summary>
Public Class TestSite
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "webclient-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly SmsFolder As String = Path.Combine(Root, "sms")
    Private ReadOnly _processes As New List(Of Process)
    Private ReadOnly _port As Integer

    Public Sub New()
        Me.New(True)
    End Sub

    Friend Sub New(withTemplates As Boolean)
        Dim repo As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(repo, "braraVio.sln"))
            repo = Path.GetDirectoryName(repo.TrimEnd(Path.DirectorySeparatorChar))
        End While
        Dim site As String = Path.Combine(repo, "076_braraVioWeb", "src")
        Directory.CreateDirectory(Root)
        For Each pattern As String In {"*.aspx", "*.ascx", "Global.asax", "web.config"}
            For Each file As String In Directory.GetFiles(site, pattern)
                IO.File.Copy(file, Path.Combine(Root, Path.GetFileName(file)))
            Next
        Next
        Dim folders As New List(Of String) From {"bin", "App_GlobalResources", "App_Data", "Library", "Cache"}
        If withTemplates Then folders.Add("Templates")
        For Each folder As String In folders
            CopyFolder(Path.Combine(site, folder), Path.Combine(Root, folder))
        Next
        ' The test assembly holds begin.aspx's page; the site's runtime reflects over every assembly it loads (WCF's configuration does), so xunit comes along.
        For Each assembly As String In {"xunit.core.dll", "xunit.assert.dll", "xunit.abstractions.dll", Path.GetFileName(GetType(TestSite).Assembly.Location)}
            IO.File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, assembly), Path.Combine(Root, "bin", assembly))
        Next
        IO.File.WriteAllText(Path.Combine(Root, "begin.aspx"), "<%@ Page Language=""C#"" Inherits=""braraVio.WebClient.Tests.BeginSession"" %>")

        ' The calendar shows the current week: the first appointment and activity move to today.
        Dim database As XDocument = XDocument.Load(Path.Combine(Root, "App_Data", "crm.odb"))
        For Each record As XElement In database.Descendants("table").Where(Function(t) {"calA_Termine", "Aktivitaeten"}.Contains(CStr(t.Attribute("name")))).Select(Function(t) t.Elements("record").First())
            For Each value As XElement In record.Elements("value").Where(Function(v) {"Datum", "DatumBis"}.Contains(CStr(v.Attribute("field"))))
                value.Value = Date.Today.ToString("yyyy-MM-dd") & value.Value.Substring(10)
            Next
        Next
        database.Save(Path.Combine(Root, "App_Data", "crm.odb"))

        Dim smsPort As Integer = FreePort()
        Dim config As XDocument = XDocument.Load(Path.Combine(Root, "web.config"))
        config.Descendants("endpoint").Single().SetAttributeValue("address", "http://127.0.0.1:" & smsPort & "/BriefManager")
        config.Save(Path.Combine(Root, "web.config"))
        Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfidenceCenter.exe"), "--port " & smsPort & " --messages """ & SmsFolder & """", smsPort)

        _port = FreePort()
        Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WebHost.exe"), "--root """ & Root & """ --port " & _port, _port)
    End Sub

    Public Function NewClient() As HttpClient
        Dim handler As New HttpClientHandler() With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}
        Return New HttpClient(handler) With {.BaseAddress = New Uri("http://127.0.0.1:" & _port & "/"), .Timeout = TimeSpan.FromMinutes(3)}
    End Function

    ''' <summary>A client whose session starts behind the licence check (BeginSession).</summary>
    Public Function LoggedInClient() As HttpClient
        Dim client As HttpClient = NewClient()
        Assert.Equal("begun", GetPage(client, "begin.aspx"))
        Return client
    End Function

    Public Shared Function GetPage(client As HttpClient, url As String) As String
        Return client.GetStringAsync(url).Result
    End Function

    ''' <summary>Follows the navigation bar's entry (its onclick opens the frameset with a plug-in frame) to the plug-in page.</summary>
    Public Shared Function OpenFromNavibar(client As HttpClient, entry As String) As String
        Dim navibar As String = Net.WebUtility.HtmlDecode(GetPage(client, "navibar.aspx"))
        Dim frameset As String = GetPage(client, Regex.Match(navibar, "<li onclick=""top.location.href='([^']+)';""[^>]*><a href=""#"">" & entry & "<").Groups(1).Value)
        Return GetPage(client, Regex.Match(frameset, "<frame src=""([^""]+)"" name=""__OSWEBCL_Plugin""").Groups(1).Value)
    End Function

    ''' <summary>The records of a table of the site's database, as stored now.</summary>
    Public Function Records(table As String) As IEnumerable(Of XElement)
        Return XDocument.Load(Path.Combine(Root, "App_Data", "crm.odb"))...<table>.Single(Function(t) t.@name = table).<record>
    End Function

    ''' <summary>A stored record's value of the field (Nothing when it holds none).</summary>
    Public Shared Function Value(record As XElement, field As String) As String
        Return record.<value>.Where(Function(v) v.@field = field).Select(Function(v) v.Value).SingleOrDefault()
    End Function

    ''' <summary>Posts the page back with its hidden fields and the given fields (a button's name and text among them).</summary>
    Public Shared Function PostBack(client As HttpClient, url As String, page As String, fields As IDictionary(Of String, String)) As String
        Dim form As New Dictionary(Of String, String)
        For Each hidden As Match In Regex.Matches(page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = Net.WebUtility.HtmlDecode(hidden.Groups(2).Value)
        Next
        For Each field As KeyValuePair(Of String, String) In fields
            form(field.Key) = field.Value
        Next
        Dim response As HttpResponseMessage = client.PostAsync(url, New FormUrlEncodedContent(form)).Result
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Private Sub Start(program As String, arguments As String, port As Integer)
        Dim info As New ProcessStartInfo("mono", """" & program & """ " & arguments)
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Start(info, port)
    End Sub

    ''' <summary>Starts a server that ends with the site and waits until it listens on the port.</summary>
    Friend Function Start(info As ProcessStartInfo, port As Integer) As Process
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        Dim started As Process = Process.Start(info)
        started.BeginOutputReadLine()
        started.BeginErrorReadLine()
        _processes.Add(started)
        For attempt As Integer = 1 To 200
            Try
                Using connection As New TcpClient("127.0.0.1", port)
                    Return started
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException(info.FileName & " " & info.Arguments & " does not listen on " & port)
    End Function

    Friend Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Shared Sub CopyFolder(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder As String In Directory.GetDirectories(source)
            CopyFolder(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each started As Process In _processes
            If Not started.HasExited Then started.Kill()
            started.WaitForExit()
        Next
        Directory.Delete(Root, True)
    End Sub

End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of TestSite)
End Class
