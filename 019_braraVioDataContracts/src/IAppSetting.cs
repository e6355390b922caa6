/*
 * One stored setting: name, namespace, scope, comment, and a text value with its type name.
 */
namespace braraVio.Data.Contracts
{
    public interface IAppSetting
    {
        string Comment { get; set; }
        string NameSpace { get; set; }
        string Name { get; set; }
        AppSettingsScope Scope { get; set; }
        string ValueType { get; set; }
        string Value { get; set; }
    }
}
