/*
 * Builds the rows of module version information and offers commands to refresh them, save them and
 * close the application. A refresh reads a module list from orgVersion-Modules.json next to the
 * executable, or a built-in list if that fails. It turns each module into an Entry and replaces
 * EntryList. For each module, the ProgId is resolved through its COM class registration to a file
 * path, and the version and last write time are read from that file. Errors for a module become
 * rows holding resource text instead of exceptions. Saving writes EntryList as JSON to the
 * Documents folder and opens the file with its associated program.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows;

using Microsoft.Win32;

using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Serialization;

using braraVio.Common.Diagnostics;

using braraVio.Version.Information.Models;
using braraVio.Version.Information.Properties;

using Module = braraVio.Version.Information.Models.Module;

namespace braraVio.Version.Information.ViewModels;

internal class MainWindowViewModel : DependencyObject
{
    /// <summary>
    /// Registered as a dependency property because each refresh replaces the whole collection, and
    /// bindings must see that change.
    /// </summary>
    public static readonly DependencyProperty EntryListProperty = DependencyProperty.Register(nameof(EntryList), typeof(ObservableCollection<Entry>), typeof(MainWindowViewModel));

    /// <summary>
    /// Static, but assigned in the constructor; the static helpers log through it, so a view model
    /// must exist before any of them run.
    /// </summary>
    private static log4net.ILog _logger;

    public ObservableCollection<Entry> EntryList
    {
        get => (ObservableCollection<Entry>)GetValue(EntryListProperty);
        set => SetValue(EntryListProperty, value);
    }

    public IRelayCommand CloseCommand { get; }
    public IRelayCommand RefreshCommand { get; }
    public IRelayCommand SaveToFileCommand { get; }

    public MainWindowViewModel()
    {
        _logger = typeof(MainWindowViewModel).Logger();

        CloseCommand = new RelayCommand(CloseApplication);
        RefreshCommand = new RelayCommand(RefreshEntryList);
        // Save is enabled only when the list has rows. With a null EntryList, `null > 0` evaluates
        // to false.
        SaveToFileCommand = new RelayCommand(SaveToFileAndOpen, _ => EntryList?.Count > 0 );

        // This must come after the commands are created, because RefreshEntryList calls
        // SaveToFileCommand.UpdateCanExecuteState.
        RefreshEntryList(null);
    }

    private void SaveToFileAndOpen(object obj)
    {
        // If saving fails, null is passed and OpenFile returns without doing anything.
        OpenFile(SaveEntryListToFile());
    }

    private string SaveEntryListToFile()
    {
        try
        {
            // The file name is fixed, so each save overwrites the previous output.
            string jsonFileName = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\\orgVersion-Modules-output.json";
            using (StreamWriter sr = new StreamWriter(jsonFileName))
            using (JsonWriter writer = new JsonTextWriter(sr))
            {
                writer.Formatting = Formatting.Indented;
                JsonSerializer serializer = new JsonSerializer();
                serializer.Serialize(writer, EntryList);
                _logger.Info($"Saved version information of braraVio components into '{jsonFileName}'");
                // Returning inside the using blocks disposes and flushes both writers before the
                // path reaches OpenFile, so the file is complete when it opens.
                return jsonFileName;
            }
        }
        catch (Exception exception)
        {
            _logger.Error(exception);
            return null;
        }
    }

    private static void OpenFile(string path)
    {
        try
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path)) return;

            // UseShellExecute lets the operating system open the JSON file with its associated
            // program instead of trying to run it.
            Process.Start(new ProcessStartInfo
                              {
                                  FileName = path,
                                  UseShellExecute = true
                              });

        }
        catch (Exception exception)
        {
            _logger.Error(exception);
        }
    }

    private void RefreshEntryList(object obj)
    {
        EntryList = GetEntryList();
        // The new collection can change the row count, and CanExecute for Save depends on that
        // count.
        SaveToFileCommand.UpdateCanExecuteState();
    }

    private static void CloseApplication(object obj)
    {
        Application.Current.Shutdown();
    }

    private static ObservableCollection<Entry> GetEntryList()
    {
        ObservableCollection<Entry> result = new ObservableCollection<Entry>();
        IList<Module> modules = null;

        // The path is based on the application directory, not the working directory, so the list
        // is found however the program is started.
        string jsonFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "orgVersion-Modules.json");
        if (File.Exists(jsonFileName))
        {
            using (StreamReader sr = File.OpenText(jsonFileName))
            {
                try
                {
                    // A file whose content is empty or JSON null deserializes to null, and the
                    // check below handles that case like a parse error.
                    modules = (IList<Module>)new JsonSerializer().Deserialize(sr, typeof(IList<Module>));
                }
                catch (Exception exception)
                {
                    _logger.Error($"Cannot deserialize module list file '{jsonFileName}'");
                    _logger.Error(exception);
                }

                if (modules == null)
                {
                    modules = GetStaticModuleList();
                }
            }
        }
        else
        {
            _logger.Warn($"Module list file '{jsonFileName}' NOT FOUND!");
            modules = GetStaticModuleList();
        }

        // Each branch above leaves modules non-null, so rows always follow the order of the file
        // or the built-in list.
        foreach (Module module in modules)
        {
            result.Add(VersionInformationEntry(module));
        }

        return result;
    }

    private static IList<Module> GetStaticModuleList()
    {
        _logger.Warn("Loading static module list...");
        // The order of this list sets the order of the rows.
        return new List<Module>
                   {
                       new Module { Name = "braraVio Database Server", ProgId = "braraVio.Database.Server"},
                       new Module { Name = "braraVio Data", ProgId = "braraVio.Data.Application"},
                       new Module { Name = "braraVio Launch", ProgId = "braraVio.Launch.Application"},
                       new Module { Name = "braraVio Print", ProgId = "braraVio.Print.Application"},
                       new Module { Name = "braraVio Image", ProgId = "orgImage.Document"},
                       new Module { Name = "braraVio Import", ProgId = "braraVio.Import.Application"},
                       new Module { Name = "braraVio Export", ProgId = "braraVio.Export.Application"},
                       new Module { Name = "braraVio Expression Editor", ProgId = "braraVio.ExprEditor"},
                       new Module { Name = "braraVio Relation-Viewer", ProgId = "orgRelationView.Application"},
                       new Module { Name = Resources.Title_VersionInformation, ProgId = "braraVio.Version.Information"},
                       new Module { Name = "Windows", ProgId = "Windows.Version"}
                   };
    }

    /// <summary>
    /// Versions the information entry.
    /// </summary>
    /// <param name="module">The module.</param>
    /// <returns></returns>
    private static Entry VersionInformationEntry(Module module)
    {
        // The checks run in this order: no ProgId gives a blank row, the Windows entry uses the OS
        // version, this program reads its own assembly, and all others go through the registry.
        if (string.IsNullOrEmpty(module.ProgId))
        {
            return new Entry( module.Name, string.Empty, string.Empty, null, string.Empty);
        }

        if (string.Equals(module.ProgId, "Windows.Version", StringComparison.InvariantCultureIgnoreCase))
        {
            return GetWindowsVersionEntry();
        }

        // This program's own entry uses its assembly path directly, so it does not depend on a
        // registry entry.
        string exePath = string.Equals(module.ProgId, "braraVio.Version.Information", StringComparison.InvariantCultureIgnoreCase) ?
                             Assembly.GetExecutingAssembly().Location :
                             GetFilePathFromRegistry(module.ProgId);

        if (string.IsNullOrEmpty(exePath))
        {
            return new Entry(module.Name, module.ProgId, Resources.String_NotRegistered, null, string.Empty);
        }

        if (exePath.IndexOf("file:///", StringComparison.InvariantCultureIgnoreCase) > -1)
        {
            exePath = exePath.Replace("file:///", "");
        }

        // Registered server paths are often in quotes, which would make File.Exists fail.
        exePath = exePath.Replace("\"", "");

        if (!File.Exists(exePath))
        {
            return new Entry(module.Name, module.ProgId, Resources.String_FileNotFound, null, exePath);
        }

        try
        {
            FileVersionInfo exeVersionInfo = FileVersionInfo.GetVersionInfo(exePath);
            string entryVersion = $"{exeVersionInfo.FileMajorPart}.{exeVersionInfo.FileMinorPart}.{exeVersionInfo.FileBuildPart}.{exeVersionInfo.FilePrivatePart}";
            var fi = new FileInfo(exePath);
            var entryPath = fi.FullName;
            // The date is the file's last write time, not a value from the version resource.
            // FullName turns "C:/App/x.dll" into "C:\App\x.dll".
            return new Entry(module.Name, module.ProgId, entryVersion, File.GetLastWriteTime(exePath), entryPath);
        }
        catch (Exception exception)
        {
            _logger.Error(exception);
            return new Entry( module.Name, module.ProgId, Resources.String_ErrorGettingFileInformation, null, exePath);
        }
    }

    /// <summary>
    /// Maps a ProgId to its CLSID through the default value of HKCR\ProgId\CLSID. It then reads the
    /// server path under HKLM\SOFTWARE\Classes\CLSID, trying the 32-bit registry view before the
    /// 64-bit view. It returns an empty string, or null when no CodeBase value is found, if nothing
    /// resolves; errors are logged and swallowed.
    /// </summary>
    private static string GetFilePathFromRegistry(string progId)
    {
        string exePath = string.Empty;

        try
        {
            using (RegistryKey root = Registry.ClassesRoot.OpenSubKey(progId + "\\CLSID"))
            {
                string classRegId = root?.GetValue("")?.ToString(); // CLSID of REGISTRY-Key

                if ( ! string.IsNullOrEmpty(classRegId))
                {
                    using (RegistryKey localMachine32 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                    {
                        RegistryKey inProcServer32 = localMachine32.OpenSubKey("SOFTWARE\\Classes\\CLSID\\"+ classRegId + "\\InprocServer32");
                        RegistryKey localServer32 = localMachine32.OpenSubKey("SOFTWARE\\Classes\\CLSID\\" + classRegId + "\\LocalServer32");

                        // The InprocServer32 default value is taken first; LocalServer32 is used
                        // only when that value is null.
                        exePath = inProcServer32?.GetValue("")?.ToString() ?? localServer32?.GetValue("")?.ToString();

                        if (string.IsNullOrWhiteSpace(exePath))
                        {
                            _logger.Debug($"The 32-bit view for registry keys with ClassId '{classRegId}' is not available.");

                            using (RegistryKey localMachine64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                            {
                                inProcServer32 = localMachine64.OpenSubKey("SOFTWARE\\Classes\\CLSID\\" + classRegId + "\\InprocServer32");
                                localServer32 = localMachine64.OpenSubKey("SOFTWARE\\Classes\\CLSID\\" + classRegId + "\\LocalServer32");

                                exePath = inProcServer32?.GetValue("")?.ToString() ?? localServer32?.GetValue("")?.ToString();

                                if (string.IsNullOrWhiteSpace(exePath))
                                {
                                    _logger.Debug($"The 64-bit view for registry keys with ClassId '{classRegId}' is not available.");
                                }
                            }
                        }

                        // .NET COM classes register mscoree.dll as their server, and the real
                        // assembly location is in their CodeBase value. That value is read from
                        // whichever view was looked at last.
                        if (string.Equals(exePath, "mscoree.dll", StringComparison.InvariantCultureIgnoreCase))
                        {
                            exePath = inProcServer32?.GetValue("CodeBase")?.ToString() ?? localServer32?.GetValue("CodeBase")?.ToString();
                        }
                    }
                }

                else
                {
                    _logger.Warn($"ClassID for ProgID '{progId}' not found!");
                }
            }
        }
        catch (Exception e)
        {
            _logger.Error(e);
        }

        return exePath;
    }

    /// <summary>
    /// Gets the windows version entry.
    /// </summary>
    /// <returns></returns>
    /// <remarks>
    /// HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion
    /// </remarks>
    private static Entry GetWindowsVersionEntry()
    {
        // This OSVersion-based row is returned if the registry read throws.
        var result = new Entry("Microsoft Windows", string.Empty, System.Environment.OSVersion.ToString(), null, string.Empty);

        try
        {
            // Registry.GetValue returns null when the key is missing; ToString then throws, and
            // the catch returns the fallback row.
            string productName = Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "productName", "").ToString();
            string buildNumber = Microsoft.Win32.Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentBuildNumber", "").ToString();
            string productVersion = System.Environment.OSVersion.Version.ToString();
            string bitversion = System.Environment.Is64BitOperatingSystem ? "64-bit" : "32-bit";

            if (!string.IsNullOrEmpty(buildNumber))
            {
                // A build number that fails to parse leaves 0, so the name is not changed.
                int.TryParse(buildNumber, out var intBuildNumber);
                // WIN 11 ab build 22000
                if (intBuildNumber >= 22000)
                {
                    // Windows 11 still reports "Windows 10" as its product name. For example,
                    // "Windows 10 Pro" with build 22631 becomes "Windows 11 Pro".
                    productName = productName?.Replace("Windows 10", "Windows 11");
                }
            }

            // For example, the name becomes "Windows 11 Pro (64-bit)", with the version from
            // OSVersion.
            return new Entry( productName + " (" + bitversion + ")", string.Empty, productVersion, null, string.Empty);
        }
        catch (Exception e)
        {
            _logger.Error(e);
        }

        return result;
    }

}
