namespace GWSDTAService {
  using System;
  using System.Collections.Generic;
  using System.Linq;

  using GDta.GDeclaration;
  using GDta.GDTAPersist;

  /// <summary>
  /// A log level for the sessions of one catalog, read from a filter of the log settings. The
  /// catalog is matched against the contract code, the partner against the partner code, and
  /// services is a list of service names (as LogHelper.GetServiceName gives them); what is empty
  /// matches anything. A session whose catalog is not known yet matches only filters without
  /// catalog and partner.
  /// </summary>
  public class LogFilter {
    private readonly string _catalog;
    private readonly string _partner;
    private readonly string[] _services;
    private readonly LogLevel _level;

    public LogFilter(LogFilterElement element) {
      _catalog = element.Catalog;
      _partner = element.Partner;
      _services = element.Services.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries);
      _level = element.LogLevel;
    }

    public static List<LogFilter> FromSection(LogSettingsSection section) {
      return section == null ? new List<LogFilter>() : section.Filters.Cast<LogFilterElement>().Select(e => new LogFilter(e)).ToList();
    }

    public bool IsMatch(CatalogDefinition catalog, EContractorService service) {
      return IsMatch(_catalog, catalog?.ContractCode) && IsMatch(_partner, catalog?.PartnerCode)
        && (_services.Length == 0 || _services.Contains(LogHelper.GetServiceName(service), StringComparer.OrdinalIgnoreCase));
    }

    public bool IsValidLevel(LogLevel level) {
      return level >= _level;
    }

    private static bool IsMatch(string wanted, string value) {
      return string.IsNullOrEmpty(wanted) || string.Equals(wanted, value, StringComparison.OrdinalIgnoreCase);
    }
  }
}
