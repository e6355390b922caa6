using System;
using System.Configuration;

using braraVio.Common.Configuration;
using braraVio.Common.Diagnostics;

namespace braraVio.Data.Configuration
{
  /// <summary>
  /// Section settings tag name
  /// </summary>
  public class SectionHandler : ConfigurationSection
  {
    /// <summary>
    /// Config section identifier
    /// </summary>
    public const string SectionNameTag = "data";


    /// <summary>
    /// Context element tag
    /// </summary>
    public const string ContextTag = "context";


    /// <summary>
    /// Context configuration section
    /// </summary>
    [ConfigurationProperty(ContextTag, IsRequired = false)]
    public ContextConfigElement ContextElement
    {
      get => (ContextConfigElement)this[ContextTag];
      set => this[ContextTag] = value;
    }

    /// <summary>
    /// Gets the current configuration section
    /// </summary>
    public static SectionHandler GetSection()
    {
      // Returns null when the "data" section is missing or is registered as another type.
      return OrgConfigSection.GetSection(SectionNameTag) as SectionHandler;
    }

    /// <summary>
    /// Given the initial catalog expand to the connection string.
    /// </summary>
    public static string ResolveConnectionString(string connectionString)
    {
      connectionString = connectionString.ArgumentNotNull("ConnectionString");

      // A string without "initial catalog" in any letter case is not used. The fixed
      // braraVioCRMContext entry is returned instead, and a missing entry throws a
      // NullReferenceException.
      if (connectionString.ToLowerInvariant().Contains("initial catalog"))
      {
        return connectionString;
      }

      return ConfigurationManager.ConnectionStrings["braraVioCRMContext"].ConnectionString;
    }
  }

  /// <summary>
  /// SQL Server configuration element
  /// </summary>
  public class ContextConfigElement : ConfigurationElement
  {
    /// <summary>
    /// Use lazy connect tag
    /// </summary>
    public const string UseLazyConnectTag = "useLazyConnect";


    /// <summary>
    /// Use favor simple queries over complicated one
    /// </summary>
    public const string FavorSimpleOverComplexQueries = "favorSimpleQueries";

    /// <summary>
    /// Both flags default to true when the context element or its attribute is absent.
    /// </summary>
    [ConfigurationProperty(UseLazyConnectTag, DefaultValue = true)]
    public bool UseLazyConnect
    {
      get => (bool)this[UseLazyConnectTag];
      set => this[UseLazyConnectTag] = value;
    }

    [ConfigurationProperty(FavorSimpleOverComplexQueries, DefaultValue = true)]
    public bool FavorSimpleQueries
    {
      get => (bool)this[FavorSimpleOverComplexQueries];
      set => this[FavorSimpleOverComplexQueries] = value;
    }
  }
}
