/*
 * Supplies company configs and resolves published tickets from product and price data.
 */
namespace GWSDTAService {
  using GDta.GDTAPersist;

  public interface IApplicationProxy {
    Config GetConfig(string companyCode);
    PublishedTicket GetPublishedTicket(string productId, string consumerCategoryId, string priceCategoryId, CatalogDefinition catalog, Database database, ILogger logger);
    PublishedTicket GetPublishedTicket(TicketOrderItem ticketOrderItem, CatalogDefinition catalog, Database database, ILogger logger);
  }
}
