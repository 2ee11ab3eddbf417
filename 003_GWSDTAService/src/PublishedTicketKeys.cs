namespace GWSDTAService {
  using System;

  using GDta.GDTAPersist;

  /// <summary>
  /// Key of a catalog's published tickets in PublishedTicketProxy: contract, catalog version and
  /// reference. The insert date is left out, so that a newer insert of the same catalog finds the
  /// repository it replaces.
  /// </summary>
  internal class CatalogKey {
    private readonly object _key;

    public CatalogKey(CatalogDefinition catalog) {
      _key = Tuple.Create(catalog.ContractCompanyCode, catalog.ContractCode, catalog.CatalogVersion, catalog.CatalogReference);
    }

    public override bool Equals(object obj) {
      return obj is CatalogKey other && _key.Equals(other._key);
    }

    public override int GetHashCode() {
      return _key.GetHashCode();
    }
  }

  /// <summary>
  /// Key of a published ticket: its catalog's key plus product, consumer and price category.
  /// </summary>
  internal class PublishedTicketKey {
    private readonly object _key;

    public PublishedTicketKey(CatalogDefinition catalog, string productId, string consumerCategoryId, string priceCategoryId) {
      _key = Tuple.Create(catalog.ContractCompanyCode, catalog.ContractCode, catalog.CatalogVersion, catalog.CatalogReference, productId, consumerCategoryId, priceCategoryId);
    }

    public PublishedTicketKey(CatalogDefinition catalog, PublishedTicket ticket)
      : this(catalog, ticket.ProductExternalId, ticket.ConsumerCategoryId, ticket.PriceCategoryId) {
    }

    public override bool Equals(object obj) {
      return obj is PublishedTicketKey other && _key.Equals(other._key);
    }

    public override int GetHashCode() {
      return _key.GetHashCode();
    }
  }
}
