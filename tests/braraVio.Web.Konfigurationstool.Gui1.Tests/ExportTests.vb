Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports braraVio.Web.Konfigurationstool.Gui1
Imports Xunit

''' <summary>
''' The export of Form1 on a stand-in database. The export that the button starts stops at the add-on
''' licence, which the OrgDb stand-in never grants; the writing of config.xml behind that check is
''' called as StartImport calls it.
''' </summary>
Public Class ExportTests
    Implements IClassFixture(Of Display), IDisposable

    ''' <summary>
    ''' Each test gets its own folder for the database copy, the template output and the logs, so
    ''' one recursive delete in Dispose removes them all.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "web-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _database As String

    ''' <summary>
    ''' xUnit builds the Display class fixture once for this class and passes it in before any test
    ''' constructs a Form1.
    ''' </summary>
    Public Sub New(display As Display)
        Directory.CreateDirectory(_folder)
        _database = Path.Combine(_folder, "web.odb")
        ' Each test works on its own copy, so the textual edit made by one test never reaches
        ' another.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "web.odb"), _database)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
        ' btnGo_Click keeps the inputs in the user's registry (Mono's, under ~/.mono/registry).
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\braraVio Software\braraVio WEB 2010 Konfigurationstool", False)
    End Sub

    ''' <summary>
    ''' Fills in Form1's fields as a user would before starting an export.
    ''' </summary>
    Private Function Form() As Form1
        Dim form1 As New Form1()
        form1.txtDatenbank.Text = _database
        form1.txtBenutzer.Text = "ADMIN"
        form1.txtKennwort.Text = "secret"
        form1.txtOutput.Text = Path.Combine(_folder, "Vorlagen")
        ' The folder name comes from this name and the language passed to CreateOutputDirectories:
        ' Web and Deutsch give "Web (Deutsch)".
        form1.txtDatabaseName.Text = "Web"
        Return form1
    End Function

    ''' <summary>
    ''' Calls a non-public instance method by name, with positional arguments; an exception thrown
    ''' inside it arrives wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Function [Call](form1 As Form1, name As String, ParamArray args As Object()) As Object
        Return GetType(Form1).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form1, args)
    End Function

    <Fact>
    Public Sub ReadODB_WritesTheWorkspacesWithTheirColumnsAndFrames()
        Dim form1 As Form1 = Form()
        Dim app As New braraVio.Interop.Data.ApplicationClass()
        app.OpenDatabase(_database, "ADMIN", "secret")
        ' Setting _data directly gives ReadODB the open database it reads, without going through
        ' btnGo_Click.
        GetType(Form1).GetField("_data", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form1, app)
        ' ReadODB writes config.xml into the folder that this call creates, so the call must
        ' succeed first.
        Assert.True(CBool([Call](form1, "CreateOutputDirectories", "Deutsch")))

        [Call](form1, "ReadODB", True)

        Dim output As String = Path.Combine(_folder, "Vorlagen", "Web (Deutsch)")
        Dim config As XElement = XDocument.Load(Path.Combine(output, "config.xml")).Root
        Assert.Equal("300", config.Element("Config").Element("SelectViewWidth").Value)
        Assert.Equal("Arial", config.Element("UserFonts").Element("Hinweis").Element("Family").Value)
        Assert.Equal("Blau", config.Element("OSWEBCL").Element("Theme").Value)
        Dim workspace As XElement = config.Element("WorkSpaceGroups").Element("WorkSpaceGroup").Element("WorkSpaces").Element("WorkSpace")
        ' The four attributes are compared as one array, so a failure shows all of them at once.
        Assert.Equal({"Kunden", "Vertrieb", "Start=ja;", "Workspace_Kunden.png"}, {workspace.@Name, workspace.@Permission, workspace.@CustomOptions, workspace.@Icon})
        Dim column As XElement = workspace.Element("WorkSpaceColumns").Element("WorkSpaceColumn")
        Assert.Equal("200px", column.@Width)
        Dim frames As XElement() = column.Element("WorkSpaceColumnFrames").Elements().ToArray()
        Assert.Equal({"Adressliste", "Adressen", "101px", "200px"}, {frames(0).@TableLayout, frames(0).@Table, frames(0).@Height, frames(0).@FormDefaultHeight})
        ' The second frame holds a nested column rather than a table layout; the nested column's
        ' only frame fills it at 100%.
        Dim nested As XElement = frames(1).Element("WorkSpaceColumn")
        Assert.Equal({"100px", "Kontaktliste", "100%"}, {nested.@Width, nested.Element("WorkSpaceColumnFrames").Element("WorkSpaceColumnFrame").@TableLayout, nested.Element("WorkSpaceColumnFrames").Element("WorkSpaceColumnFrame").@Height})
        ' System.Drawing saves the PNGs; under Mono it takes the "Icons\" of their paths as part of the name.
        For Each png As String In {"Workspace_Kunden.png", "Workspace_Kunden_small.png", "Status_1.png", "Status_offen.png"}
            ' The pattern matches any file name ending in the PNG's name, in any subfolder, so it
            ' holds with or without the prefix, while Single still demands exactly one match.
            Assert.Single(Directory.GetFiles(output, "*" & png, SearchOption.AllDirectories))
        Next
    End Sub

    <Fact>
    Public Sub ReadODB_WritesTheWholeConfigWhenAFramesLayoutIsGone()
        ' A frame with an unknown layout is inserted before the Adressliste frame; the edit is
        ' textual, so it relies on that element being in the file exactly as written.
        File.WriteAllText(_database, File.ReadAllText(_database).Replace("<frame layout=""Adressliste"" height=""1515""/>", "<frame layout=""Entfernt""/><frame layout=""Adressliste"" height=""1515""/>"))
        Dim form1 As Form1 = Form()
        Dim app As New braraVio.Interop.Data.ApplicationClass()
        app.OpenDatabase(_database, "ADMIN", "secret")
        GetType(Form1).GetField("_data", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(form1, app)
        Assert.True(CBool([Call](form1, "CreateOutputDirectories", "Deutsch")))

        [Call](form1, "ReadODB", True)

        Dim config As XElement = XDocument.Load(Path.Combine(_folder, "Vorlagen", "Web (Deutsch)", "config.xml")).Root
        Dim frames As XElement() = config.Descendants("WorkSpaceColumnFrame").ToArray()
        ' Descendants collects frames at every depth, so the nested Kontaktliste frame comes
        ' third, and the frame with the missing layout is still written, with an empty
        ' TableLayout.
        Assert.Equal({"", "Adressliste", "Kontaktliste"}, frames.Select(Function(f) f.@TableLayout).ToArray())
    End Sub

    <Fact>
    Public Sub Export_StopsAtTheRefusedWebLicence()
        Dim form1 As Form1 = Form()
        ' The click runs on a background thread so the test can poll while the export stays
        ' blocked; a background thread does not keep the process alive.
        Dim export As New Thread(Sub() [Call](form1, "btnGo_Click", form1.btnGo, EventArgs.Empty)) With {.IsBackground = True}
        export.Start()

        Dim logs As String = Path.Combine(_folder, "Logs", "braraVioWeb")
        ' Polls at most 300 times every 100 ms, 30 seconds in all, until the log folder holds a
        ' file.
        For i As Integer = 1 To 300
            If Directory.Exists(logs) AndAlso Directory.GetFiles(logs).Length > 0 Then Exit For
            Thread.Sleep(100)
        Next
        ' The extra half second gives the log time to receive the licence lines after the file
        ' first appears.
        Thread.Sleep(500)
        ' Exactly one log file is expected; if none appeared in time, GetFiles or Single throws
        ' and the test fails.
        Dim log As String = File.ReadAllText(Directory.GetFiles(logs).Single())
        Assert.Contains("Prüfe braraVio Web-Lizenz => OSWEBCL", log)
        Assert.Contains("Die AddOn-Lizenz ""OSWEBCL"" ist nicht vorhanden!", log)
        ' No template folder exists, so nothing was written before the refusal.
        Assert.False(Directory.Exists(Path.Combine(_folder, "Vorlagen")))
        ' The other open forms, such as the refusal's message window, are closed through Invoke on
        ' the thread that owns them; ToArray copies the list first because closing a form changes
        ' OpenForms.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form1).ToArray()
            box.Invoke(Sub() box.Close())
        Next
    End Sub
End Class
