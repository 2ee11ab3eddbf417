/*
 * Serves the sessions' lookups from state kept for the application's life: configs by company
 * code, fixed when the proxy is built, and published tickets through one PublishedTicketProxy
 * whose cache every session given this proxy shares.
 */
namespace GWSDTAService370 {
  using System.Collections.Generic;
  using System.Linq;

  using GDta.GDTAPersist;
  using GWSDTAService;

  /// <summary>
  /// What the sessions get from the application: the configs read at its start, and the published
  /// tickets, cached per catalog.
  /// </summary>
  public class ApplicationProxy : IApplicationProxy {
    private readonly Dictionary<string, Config> _configs;
    private readonly PublishedTicketProxy _publishedTickets = new PublishedTicketProxy();

    public ApplicationProxy(IEnumerable<Config> configs) {
      // Null configs are dropped; two configs with the same company code make ToDictionary throw.
      _configs = configs.Where(c => c != null).ToDictionary(c => c.CompanyCode);
    }

    public Config GetConfig(string companyCode) {
      // A null code is looked up as the empty key, and an unknown code gives null rather than an
      // exception.
      _configs.TryGetValue(companyCode ?? string.Empty, out var config);
      return config;
    }

    public PublishedTicket GetPublishedTicket(string productId, string consumerCategoryId, string priceCategoryId, CatalogDefinition catalog, Database database, ILogger logger) {
      return _publishedTickets.GetPublishedTicket(productId, consumerCategoryId, priceCategoryId, catalog, database, logger);
    }

    public PublishedTicket GetPublishedTicket(TicketOrderItem ticketOrderItem, CatalogDefinition catalog, Database database, ILogger logger) {
      return GetPublishedTicket(ticketOrderItem.ProductId, ticketOrderItem.ConsumerCategoryId, ticketOrderItem.PriceCategoryId, catalog, database, logger);
    }
  }
}
