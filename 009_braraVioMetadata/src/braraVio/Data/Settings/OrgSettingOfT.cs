/*
 * Generic setting stored in the same Settings table as OrgSetting. Its value type and namespace
 * come from the type argument T, and every constructor chains to the parameterless one so that
 * these are set first.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Settings
{
    /// <summary>
    /// Параметр настроек
    /// </summary>
    /// <typeparam name="T">Тип параметра</typeparam>
    [Table("Settings")]
    public class OrgSetting<T> : OrgSetting,
        braraVio.Common.Contracts.Configuration.IOrgSetting<T>
    where T : class
    {
        /// <summary>
        /// Настройки приложения
        /// </summary>
        public OrgSetting()
        {
            CreatedOn = System.DateTime.UtcNow;
            // Reads T from the runtime type, so OrgSetting<Foo> stores Foo's FullName through the
            // ValueType setter.
            ValueType = GetType().GenericTypeArguments[0];
            // The namespace is the short name of the type read back through the ValueType getter;
            // for T = System.Text.StringBuilder it is "StringBuilder".
            NSpace = ValueType.Name;
        }

        /// <summary>
        /// Настройки для пользователя
        /// </summary>
        /// <param name="user"></param>
        public OrgSetting(IUser user)
            : this()
        {
            UserObjectId = user?.ObjectId;
        }

        public OrgSetting(string property)
            : this()
        {
            Name = property;
        }

        public OrgSetting(string property, string value)
            : this(property)
        {
            Value = value;
        }

        public OrgSetting(IUser user, string property)
            : this(property)
        {
            UserObjectId = user?.ObjectId;
        }

        public OrgSetting(IUser user, string property, string value)
            : this(user, property)
        {
            Value = value;
        }
    }
}
