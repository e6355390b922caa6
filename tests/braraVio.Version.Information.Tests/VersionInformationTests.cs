/*
 * Tests the view model that lists program modules with their path, file date and version. It reads
 * the JSON module list beside the program and resolves each ProgId through HKCR's ProgId\CLSID to
 * that class's LocalServer32 entry in the 32-bit HKLM view. Without a list, it shows a built-in
 * set of components. Dispose removes the list, the saved output and the registry entries after
 * each test, so neither test sees the other's setup.
 */
using System;
using System.IO;
using System.Linq;
using braraVio.Version.Information.ViewModels;
using Microsoft.Win32;
using Newtonsoft.Json.Linq;
using Xunit;

// The window's view model, as its XAML creates it, on Mono's registry (HKCR and HKLM in
// /etc/mono/registry) and the module list beside the program.
public class VersionInformationTests : IDisposable
{
    private const string ProgId = "braraVio.Tests.VersionInformation";
    private const string ClassId = "{6D3A1E0C-4B2F-4E8A-9C51-0A7D2E3F4B61}";
    private static readonly string ModuleList = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "orgVersion-Modules.json");
    /// <summary>
    /// The path is joined with a backslash, matching the file the save command writes.
    /// </summary>
    private static readonly string Output = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\\orgVersion-Modules-output.json";

    public void Dispose()
    {
        File.Delete(ModuleList);
        File.Delete(Output);
        // The false argument means no exception when the key is absent, as it is after the second
        // test.
        Registry.ClassesRoot.DeleteSubKeyTree(ProgId, false);
        using (var localMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
            localMachine.DeleteSubKeyTree(@"SOFTWARE\Classes\CLSID\" + ClassId, false);
    }

    [Fact]
    public void EntryList_ResolvesTheListedProgIdsToTheirFilesAndSavesThem()
    {
        string server = typeof(MainWindowViewModel).Assembly.Location;
        File.WriteAllText(ModuleList, "[{\"Name\":\"Test server\",\"ProgId\":\"" + ProgId + "\"},{\"Name\":\"Missing\",\"ProgId\":\"braraVio.Tests.NotRegistered\"}]");
        // The ProgId's CLSID default value points to the class id registered below.
        using (var key = Registry.ClassesRoot.CreateSubKey(ProgId + @"\CLSID")) key.SetValue("", ClassId);
        // The entry goes into the 32-bit view of HKLM\SOFTWARE\Classes\CLSID, with the path in
        // quotes. The entry's Path comes back without those quotes.
        using (var localMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
        using (var key = localMachine.CreateSubKey(@"SOFTWARE\Classes\CLSID\" + ClassId + @"\LocalServer32"))
            key.SetValue("", "\"" + server + "\"");

        var viewModel = new MainWindowViewModel();

        // The entries keep the order of the list, and an unregistered ProgId is still listed.
        Assert.Equal(new[] { "Test server", "Missing" }, viewModel.EntryList.Select(e => e.Name));
        var entry = viewModel.EntryList[0];
        Assert.Equal(server, entry.Path);
        Assert.Equal(File.GetLastWriteTime(server), entry.DateTime);
        // The version must be four dot-separated numbers.
        Assert.Matches(@"^\d+\.\d+\.\d+\.\d+$", entry.Version);
        Assert.Equal("not registered", viewModel.EntryList[1].Version);

        Assert.True(viewModel.SaveToFileCommand.CanExecute(null));
        viewModel.SaveToFileCommand.Execute(null);
        var saved = JArray.Parse(File.ReadAllText(Output));
        Assert.Equal(server, (string)saved[0]["Path"]);
    }

    [Fact]
    public void EntryList_WithoutAModuleListShowsTheBuiltInComponents()
    {
        // The list is deleted first so the built-in fallback is used even if a file was left
        // behind.
        File.Delete(ModuleList);

        var viewModel = new MainWindowViewModel();

        // The built-in list has 11 entries, and its last entry has an empty ProgId.
        Assert.Equal(11, viewModel.EntryList.Count);
        Assert.Equal("not registered", viewModel.EntryList.First(e => e.ProgId == "braraVio.Database.Server").Version);
        Assert.Equal(typeof(MainWindowViewModel).Assembly.Location, viewModel.EntryList.First(e => e.ProgId == "braraVio.Version.Information").Path);
        Assert.Equal("", viewModel.EntryList.Last().ProgId);
    }
}
