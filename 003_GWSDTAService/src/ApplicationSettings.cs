/*
 * Holds the service's runtime settings and the configuration classes that read per-catalog log
 * filters from the application config file. ApplicationSettings is filled once through its
 * constructor and is read-only afterwards. LogSettingsSection exposes a "filters" collection. Each
 * "filter" element in it has optional catalog, partner and services attributes and a required log
 * level. The collection is keyed by the catalog attribute.
 */
namespace GWSDTAService {
  using System;
  using System.Collections.Generic;
  using System.Configuration;

  public class ApplicationSettings {
    /// <summary>
    /// Every property has a private setter, so the values set here stay fixed for the object's
    /// lifetime.
    /// </summary>
    public ApplicationSettings(string logPath, int logArchives, LogLevel logLevel, bool logFlow, string dsn, bool useSqlTransaction, IEnumerable<LogFilter> filters) {
      LogPath = logPath;
      LogArchives = logArchives;
      LogLevel = logLevel;
      LogFlow = logFlow;
      Dsn = dsn;
      UseSqlTransaction = useSqlTransaction;
      Filters = filters;
    }

    public string LogPath { get; private set; }
    public int LogArchives { get; private set; }
    public LogLevel LogLevel { get; private set; }
    public bool LogFlow { get; private set; }
    public string Dsn { get; private set; }
    public bool UseSqlTransaction { get; private set; }
    public IEnumerable<LogFilter> Filters { get; private set; }
  }

  public class LogFilterElement : ConfigurationElement {
    [ConfigurationProperty("catalog", IsRequired = false)]
    public string Catalog {
      get { return Convert.ToString(this["catalog"]); }
      set { this["catalog"] = value; }
    }

    [ConfigurationProperty("partner", IsRequired = false)]
    public string Partner {
      get { return Convert.ToString(this["partner"]); }
      set { this["partner"] = value; }
    }

    [ConfigurationProperty("services", IsRequired = false)]
    public string Services {
      get { return Convert.ToString(this["services"]); }
      set { this["services"] = value; }
    }

    /// <summary>
    /// Required, so loading a filter element without a logLevel attribute fails while the section
    /// is read.
    /// </summary>
    [ConfigurationProperty("logLevel", IsRequired = true)]
    public LogLevel LogLevel {
      get { return (LogLevel) this["logLevel"]; }
      set { this["logLevel"] = value; }
    }
  }

  public class LogFilterElementCollection : ConfigurationElementCollection {
    public LogFilterElement this[int index] {
      get { return (LogFilterElement) BaseGet(index); }
      // Removes any element already at the index before inserting, so assigning replaces the entry
      // instead of shifting the rest down.
      set {
        if (BaseGet(index) != null) {
          BaseRemoveAt(index);
        }

        BaseAdd(index, value);
      }
    }
    /// <summary>
    /// Finds the first filter whose catalog equals name, ignoring case by lower-casing both sides,
    /// and returns -1 when none matches; name must not be null, since ToLower is called on it
    /// directly.
    /// </summary>
    public int IndexOf(string name) {
      name = name.ToLower();
      for (int idx = 0; idx <= Count - 1; idx++) {
        if (this[idx].Catalog.ToLower() == name) {
          return idx;
        }
      }

      return -1;
    }
    
    public override ConfigurationElementCollectionType CollectionType {
      get { return ConfigurationElementCollectionType.BasicMap; }
    }
    
    protected override ConfigurationElement CreateNewElement() {
      return new LogFilterElement();
    }

    /// <summary>
    /// The catalog value is the key the base collection uses to identify and look up elements.
    /// </summary>
    protected override object GetElementKey(ConfigurationElement element) {
      return ((LogFilterElement) element).Catalog;
    }

    /// <summary>
    /// With the BasicMap type, each entry is written as a plain &lt;filter .../&gt; child of the
    /// collection.
    /// </summary>
    protected override string ElementName {
      get { return "filter"; }
    }
  }

  public class LogSettingsSection : ConfigurationSection {
    [ConfigurationProperty("filters")]
    public LogFilterElementCollection Filters {
      get { return (LogFilterElementCollection) this["filters"]; }
    }
  }
}
