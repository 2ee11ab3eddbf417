namespace GWSDTAService {
    using GDta.GDTAPersist;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    
    /// <summary>
    /// Proxy of PublishedTicket table to manage it relying on its neat mapping between a single dataset and its index.
    /// Index is built based on ContractCompanyCode, ContractCode, CatalogInsertDate, CatalogVersion, CatalogReference, 
    /// ProductExternalId, ConsumerCategoryId and PriceCategoryId.
    /// CtatalogInsertDate is required to automatically perform data reloading when an updated catalog exists.
    /// Each catalog has a dedicated repostory that is build and accessed using Dictionary to get avoid iterating over elements
    /// as much as possible
    /// </summary>
    internal class PublishedTicketProxy {
        /// <summary>
        /// Catalogs index
        /// </summary>
        private readonly Dictionary<CatalogKey, PublishedTicketRepository> _index
            = new Dictionary<CatalogKey, PublishedTicketRepository>();

        /// <summary>
        /// Get a concrete <see cref="PublishedTicket"/>
        /// </summary>
        /// <exception cref="DatabaseException">when an error occurs</exception>
        public PublishedTicket GetPublishedTicket(string productId, string consumerCategoryId, string priceCategoryId, CatalogDefinition catalog, Database database, ILogger logger) {
            // The message collects search details and is written to the debug trace once in the
            // finally block, whether the lookup succeeds or fails.
            var message = new MessageBuilder($"Proxy: Search PublishedTicket for product '{productId}'");
            try {
                PublishedTicket pt = null;

                var catalogKey = new CatalogKey(catalog);
                PublishedTicketRepository repository = null;
                // The lock covers only the dictionary read; the database load below runs outside
                // it, so two callers may both load the same catalog and the later store wins.
                lock (_index) {
                    _index.TryGetValue(catalogKey, out repository);
                }
                // featch all data and build index of the catalog
                if (repository == null || repository.CatalogInsertDate < catalog.CatalogInsertDate) {
                    // A stored repository is replaced only when the requested catalog has a newer
                    // insert date; an older or equal date keeps the cached prices.
                    if (repository != null && repository.CatalogInsertDate < catalog.CatalogInsertDate)
                        message.Append($"data reloading for catalog '{catalog.ContractCompanyCode}-{catalog.ContractCode}'");

                    // read all catalog's prices
                    var publishedTickets = database.RetrievePublishedTickets(catalog);

                    // build repository
                    repository = new PublishedTicketRepository(catalog, publishedTickets);
                    // The new repository is stored only after it is fully built, so readers never
                    // see a half-filled index.
                    lock (_index) {
                        _index[catalogKey] = repository;
                    }
                }

                // search repositoy's index
                pt = repository.GetPublishedTicket(new PublishedTicketKey(catalog, productId, consumerCategoryId, priceCategoryId));

                // A null result is logged as a search result too; only a DatabaseException counts
                // as a failure.
                message.AppendSearchResult(pt);
                return pt;
            }
            catch (DatabaseException) {
                message.AppendFailure();
                // The failure is recorded in the message and the original exception is rethrown
                // with its stack intact.
                throw;
            }
            finally {
                logger.Trace(LogLevel.Debug, message);
            }
        }
        /// <summary>
        /// Helper class to ease the build of an index for a given catalog
        /// </summary>
        private class PublishedTicketRepository {
            /// <summary>
            /// Catalog's index
            /// </summary>
            private readonly Dictionary<PublishedTicketKey, PublishedTicket> _index
                = new Dictionary<PublishedTicketKey, PublishedTicket>();

            /// <summary>
            /// Builds an index of catalog's prices
            /// </summary>
            public PublishedTicketRepository(CatalogDefinition catalog, IEnumerable<PublishedTicket> tickets) {
                CatalogInsertDate = catalog.CatalogInsertDate;

                // Tickets with duplicate keys overwrite each other, so the last one read wins; an
                // empty sequence yields an empty index.
                foreach(var e in tickets) { 
                    _index[new PublishedTicketKey(catalog, e)] = e;
                }
            }

            public PublishedTicket GetPublishedTicket(PublishedTicketKey key) {
                PublishedTicket pt = null;
                // A missing key returns null rather than throwing.
                if (!_index.TryGetValue(key, out pt))
                    return null;
                return pt;
            }

            public DateTime CatalogInsertDate { get; private set; }
        }
    }
}
