using System;
using braraVio.Data.Settings;
using braraVio.Metadata.Entity;
using Xunit;

namespace braraVio.Metadata.Tests
{
    /// <summary>A settings class of the program that stores it, as the callers of OrgSetting&lt;T&gt; have.</summary>
    public class GridLayout
    {
    }

    public class EntityTests
    {
        [Fact]
        public void OrgSetting_OfAProgramsOwnType_KeepsThatTypeAndItsSection()
        {
            var setting = new OrgSetting<GridLayout>("Columns", "Name;City");

            Assert.Equal(typeof(GridLayout), setting.ValueType);
            Assert.Equal(nameof(GridLayout), setting.NSpace);
            Assert.Equal("Name;City", setting.Value);
        }

        [Fact]
        public void OrgImage_Base64Data_FollowsANewImage()
        {
            var image = new OrgImage(Guid.NewGuid()) { ImageData = new byte[] { 1, 2, 3 } };
            Assert.Equal("AQID", image.Base64Data);

            image.ImageData = new byte[] { 4, 5, 6, 7 };

            Assert.Equal("BAUGBw==", image.Base64Data);
        }
    }
}
