/*
 * Reads and writes named settings on an ApplicationSettingsBase. When a name is not yet known, it
 * registers a user-scoped setting with the given default, and Set falls back to Get to do that
 * registration.
 */
using System.Configuration;
using braraVio.Common.ComponentModel;
using braraVio.Common.Extensions.Data;
using TB.ComponentModel;

namespace braraVio.Shared.Windows.Behaviors
{
	/// <summary>
	/// Controls user settings
	/// </summary>
	public static class UserSettingsBehaviors
	{
		#region Public Methods and Operators
		
		public static T Get<T>(this ApplicationSettingsBase settings, T value, string settingsName)
		{
			try {
				object val = settings[settingsName];
				// If the stored value cannot be converted to T, control falls through and the
				// caller's value is returned.
				if (val.IsConvertibleTo<T>()) return val.To<T>();
			}
			catch {
				// Reached when the lookup throws, for example for an unknown name. The property is
				// added and the store is reloaded so that a value saved earlier can be read.
				SettingsProperty prop = new SettingsProperty(settingsName);
				prop.DefaultValue = value;
				prop.Provider = settings.Providers[@"LocalFileSettingsProvider"];
				prop.PropertyType = typeof(T);
				prop.Attributes.Add(typeof(UserScopedSettingAttribute), new UserScopedSettingAttribute());
				settings.Properties.Add(prop);
				settings.Reload();
				object obj = settings[settingsName];
				if (obj == null) {
					settings[settingsName] = value;
					settings.Save();
				}
				else {
					return obj.To<T>();
				}
			}

			return value;
		}

		public static void Set<T>(this ApplicationSettingsBase settings, T value, string settingsName)
		{
			try {
				settings[settingsName] = value;
			}
			catch {
				// Registers the unknown setting on failure; the given value is then stored.
				settings.Get(value, settingsName);
				settings[settingsName] = value;
			}
		}

		#endregion
	}
}
