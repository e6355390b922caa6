using System;

namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// A browser's capabilities as the site keeps them (the DeviceCaps table, the cache and the
    /// braraVioAgentCaps cookie): the login picks the mobile or the web client licence from them.
    /// </summary>
    public interface IOrgDataDeviceCaps
    {
        bool IsTablet { get; set; }

        bool IsTouch { get; set; }

        Guid UniqueId { get; set; }
    }
}
