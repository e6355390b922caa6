/*
 * Round-trips the process-wide settings list through an XML file and reads one section from the
 * test host's configuration. The first test clears the shared list before and after it runs, so no
 * entry leaks into other tests. Its write, clear and load order proves that the entry it finds
 * came from the file alone.
 */
using System;
using System.Configuration;
using System.IO;

using braraVio.Common.Configuration;

using Xunit;

namespace braraVio.Common.Tests;

public class SettingsTests
{
    [Fact]
    public void SettingsXml_IsSavedAndLoadedAgain()
    {
        Guid user = Guid.NewGuid();
        OrgSettingsBase.AllSettings.Clear();
        OrgSettingsBase.AllSettings.Add(new OrgSetting(user, "braraVio.Tests", "Color", typeof(string), "blue", "favourite"));
        string file = Path.Combine(Path.GetTempPath(), $"{Guid.NewGuid():N}.xml");
        try
        {
            File.WriteAllText(file, OrgSettings<object>.AllSettingsToXmlString());
            // Cleared so that Assert.Single below can only pass if loading the file adds the entry
            // back.
            OrgSettingsBase.AllSettings.Clear();

            using (FileStream stream = File.OpenRead(file))
            {
                OrgSettings<object>.LoadSettingsFromXmlStream(stream);
            }

            OrgSetting loaded = Assert.IsType<OrgSetting>(Assert.Single(OrgSettingsBase.AllSettings));
            Assert.Equal(user, loaded.UserObjectId);
            Assert.Equal("braraVio.Tests", loaded.NSpace);
            Assert.Equal("Color", loaded.Name);
            Assert.Equal(typeof(string), loaded.ValueType);
            Assert.Equal("blue", loaded.Value);
            Assert.Equal("favourite", loaded.Comment);
        }
        finally
        {
            File.Delete(file);
            OrgSettingsBase.AllSettings.Clear();
        }
    }

    [Fact]
    public void ConfigurationHandler_ReadsTheSettingsLocation()
    {
        var handler = (OrgConfigurationHandler)ConfigurationManager.GetSection("orgConfiguration");

        Assert.Equal("settings/app.xml", handler.ConfigSection.SettingsConfig.Location);
    }
}
