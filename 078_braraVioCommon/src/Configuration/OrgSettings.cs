using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;

using log4net;

using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Configuration;
using braraVio.Common.Diagnostics;

namespace braraVio.Common.Configuration;
/// <summary>
/// Provides the mechanism to manage settings for a particular type.
/// </summary>
/// <typeparam name="T"></typeparam>
public class OrgSettings<T> : OrgSettingsBase<T> where T : class
{
    private static readonly ILog _logger = typeof(OrgSettings<T>).Logger();
    /// <summary>
    /// Converts all registered values for the namespace to an XML document.
    /// </summary>
    /// <returns></returns>
    public static string AllSettingsToXmlString()
    {
        XDocument xdoc = new (new XElement(XName.Get("orgSettings")));
        XElement? root = xdoc.Root;
        // The root is created in the line above, so this branch only satisfies nullable analysis.
        if (root == null) return string.Empty;
        foreach (IOrgSetting setting in AllSettings)
        {
            // Every entry in AllSettings must be an OrgSetting. Any other IOrgSetting
            // implementation throws InvalidCastException here.
            XElement element = ((OrgSetting)setting).ToXmlNode();
            root.Add(element);
        }
        return xdoc.ToString();
    }
    /// <summary>
    /// T needs a public parameterless constructor, otherwise Activator throws
    /// MissingMethodException.
    /// </summary>
    public OrgSettings(Guid? userObjectId) : base(Activator.CreateInstance<T>())
    {
        UserObjectId = userObjectId;
    }
    public OrgSettings(T instance) : base(instance)
    {
    }
    public OrgSettings(T instance, Guid? userObjectId) : this(instance)
    {
        UserObjectId = userObjectId;
    }
    /// <inheritdoc />
    public override string? GetSettingsValue(Guid? userId, string nSpace, string name, OrgDataSettingsLevel fallbackLevel = OrgDataSettingsLevel.PrivateSystem, bool useEncryption = false)
    {
        return null;
    }
    /// <inheritdoc />
    public override IOrgSettings<T> Load()
    {
        return this;
    }
    /// <inheritdoc />
    public override async Task<IOrgSettings<T>> LoadAsync()
    {
        // Runs the synchronous Load on a thread-pool thread.
        return await Task.Run(() =>
        {
            return Load();
        });
    }
    /// <summary>
    /// This method can only be used by the application responsible of the settings.
    /// It retrieves the global settings for the provided application from the apps' private application directory.
    /// </summary>
    public static void LoadGlobalSettings()
    {
        // Throws when the "braraVio" section is missing or is handled by a different handler type.
        if (ConfigurationManager.GetSection("braraVio") is not OrgConfigurationHandler configHandler)
            throw new ConfigurationErrorsException("braraVio configuration is missing in app.config!");
        string? path = configHandler.ConfigSection?.SettingsConfig?.Location;
        XDocument xdoc;
        if (string.IsNullOrEmpty(path))
        {
            // Uses the parent of the ApplicationData folder. For example, ".../AppData/Roaming"
            // plus entry assembly "App.exe" gives ".../AppData/App.xml".
            path = Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))!;
            path = Path.Combine(path, $"{Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly()!.CodeBase)}.xml");
        }
        else
        {
            // A bare file name such as "s.xml" has no directory part, so it is placed in the
            // parent of ApplicationData. A path with a directory part keeps that directory,
            // because only its file name is joined to it.
            string? spath = Path.GetDirectoryName(path);
            if (string.IsNullOrEmpty(spath))
            {
                spath = Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))!;
            }
            path = Path.Combine(spath!, Path.GetFileName(path));
        }
        if (!File.Exists(path))
        {
            xdoc = new XDocument(new XElement(XName.Get("orgSettings")));
            using FileStream fStream = File.Create(path);
            xdoc.Save(fStream);
        }
        xdoc = XDocument.Load(path);
        LoadFromXmlDocument(xdoc);
    }
    /// <summary>
    /// Creates all settings from the setting's content provided in an Xml string.
    /// </summary>
    /// <remarks>Same as <see cref="AllSettingsToXmlString"/>, but obviously reverse.</remarks>
    /// <param name="settings"></param>
    /// <seealso cref="AllSettingsToXmlString"/>
    public static void LoadSettingFromXmlString(string settings)
    {
        // The shared list is emptied before parsing, so a failed parse leaves it empty.
        OrgSettingsBase.AllSettings.Clear();
        try
        {
            using MemoryStream stream = new (Encoding.UTF8.GetBytes(settings));
            LoadSettingsFromXmlStream(stream);
        }
        catch (Exception ex)
        {
            // Logs, then rethrows with the original stack trace.
            _logger.Error(ex, "FAILED loading settings from string!");
            throw;
        }
    }
    /// <summary>
    /// Creates all settings from the setting's content provided as stream.
    /// </summary>
    /// <param name="stream"></param>
    public static void LoadSettingsFromXmlStream(Stream stream)
    {
        try
        {
            LoadFromXmlDocument(XDocument.Load(stream));
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "FAILED loading settings from string!");
            throw;
        }
    }
    /// <inheritdoc />
    public override IOrgSettings<T> Save()
    {
        return this;
    }
    /// <inheritdoc />
    public override async Task<IOrgSettings<T>> SaveAsync()
    {
        return await Task.Run(() =>
        {
            return Save();
        });
    }

    /// <summary>
    /// Replaces the whole shared list. Every child of the root becomes one setting whatever its
    /// element name is. A document without a root leaves the list empty.
    /// </summary>
    private static void LoadFromXmlDocument(XDocument xdoc)
    {
        OrgSettingsBase.AllSettings.Clear();
        if (xdoc.Root == null)
        {
            return;
        }
        foreach (var node in xdoc.Root.Elements())
        {
            OrgSettingsBase.AllSettings.Add(new OrgSetting(node));
        }
    }
}
