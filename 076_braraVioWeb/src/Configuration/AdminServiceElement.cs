/*
 * Exposes a required boolean "enabled" attribute of a configuration section, kept in the base
 * element's property bag.
 */
using System.Configuration;

namespace braraVio.Web.Configuration {
 public class AdminServiceElement : ConfigurationElement {

  private const string EnabledTag = "enabled";

  [ConfigurationProperty(EnabledTag, IsRequired = true)]
  public bool IsEnabled {

   get { return (bool)base[EnabledTag]; }

   set { base[EnabledTag] = value; }

  }

 }

}
