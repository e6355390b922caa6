/*
 * Marks a property as a managed setting; OrgSettingsBase collects the marked properties together
 * with these values.
 */
using System;

namespace braraVio.Common.ComponentModel;

[AttributeUsage(AttributeTargets.Property)]
public class OrgDataSettingAttribute : Attribute
{
    public OrgDataSettingsLevel FallbackLevel { get; set; }
    public bool UseEncryption { get; set; }
}
