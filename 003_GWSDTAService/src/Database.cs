/*
 * Wraps one persistence-layer object (_mdb) so that every lookup, insert, update, delete and
 * transaction call on it is timed and logged. Each method builds a MessageBuilder with a
 * description, starts a Stopwatch and delegates to a GGDta or entity method, passing _mdb. It then
 * records the outcome: a search result, a process result or a custom text. On an exception it
 * appends a failure note and rethrows. A finally block always appends the elapsed time and traces
 * the message at Debug level. Write methods pass the caller's commit flag through.
 * BeginTransaction and EndTransaction act only when SQL transactions were enabled in the
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using GBasic;
using GDta;
using GDta.GDTAPersist;
using GWSDTACommon;
using GDta.GDeclaration;
using ConsumptionIdentifier = GDta.GDTAPersist.ConsumptionIdentifier;
using Order = GDta.GDTAPersist.Order;
using OrderItem = GDta.GDTAPersist.OrderItem;
using TicketItem = GDta.GDTAPersist.TicketItem;

namespace GWSDTAService
{
    /// <summary>
    /// This class and its methods are a wrapper arround the Database access.
    /// </summary>
    public class Database  : IDisposable
    {
        /// <summary>
        /// The single object every method passes to the persistence layer. It is created in the
        /// constructor, never replaced because it is readonly, and disposed by Dispose. A
        /// transaction begun on it through BeginTransaction therefore applies to the same object
        /// that later calls on this instance use.
        /// </summary>
        private readonly GMDB _mdb;
        /// <summary>
        /// When false, BeginTransaction and EndTransaction return immediately and log nothing. The
        /// commit flags of the write methods are still passed through unchanged either way.
        /// </summary>
        private readonly bool _useSqlTransaction;
        /// <summary>
        /// May be null. Every trace uses the null-conditional call, so logging is skipped silently,
        /// but the message text and timing are still built on every call.
        /// </summary>
        private readonly ILogger _logger;

        /// <summary>
        /// Defaults are transactions enabled and no logger. The GMDB object is created here, but
        /// ConnectDB is not called; that happens only in Connect.
        /// </summary>
        public Database(bool useSqlTransaction = true, ILogger logger = null)
        {
            _mdb = new GMDB();
            _useSqlTransaction = useSqlTransaction;
            _logger = logger;
        }

        /// <summary>
        /// Returns the boolean from GGDta.ConnectDB as is. Unlike every other method in this class,
        /// it has no timing or logging, so a failure here leaves no trace entry from this class.
        /// </summary>
        public bool Connect()
        {
            return GGDta.ConnectDB(_mdb);
        }

        /// <summary>
        /// Runs one query for the list of configs, then one Config.Retrieve per entry, keyed by
        /// that entry's CompanyCode.Value. For example, three entries cause four persistence calls.
        /// ConvertAll builds the result list eagerly, so all retrievals happen inside the try and
        /// are covered by the failure note and the timing. If any single retrieval throws, the
        /// whole call fails and no partial list is returned.
        /// </summary>
        public IEnumerable<Config> GetAllConfigs()
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Search all configs");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                List<Config> configs = GGDta.GetAllConfigs(_mdb).ConvertAll(c => Config.Retrieve(c.CompanyCode.Value, _mdb));
                messageBuilder.AppendSearchResult(configs);

                return configs;
            }
            catch
            {
                messageBuilder.AppendFailure();
                // A bare throw rethrows the original exception with its stack trace. The catch
                // only adds a note to the log message and never swallows or wraps the exception.
                throw;
            }
            finally
            {
                // The finally block runs on both success and failure. The elapsed time is
                // therefore appended after either the result or the failure note, and exactly one
                // trace entry is written per call.
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }

        }

        /// <summary>
        /// Delegates to Config.Retrieve with the company code as given. Whatever it returns,
        /// including null, is logged and handed back unchanged.
        /// </summary>
        public Config RetrieveConfig(string companyCode)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search config for company '{companyCode}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                Config config = Config.Retrieve(companyCode, _mdb);
                messageBuilder.AppendSearchResult(config);

                return config;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }

        }

        /// <summary>
        /// Logs the count itself instead of using AppendSearchResult. A null list and an empty list
        /// both log "no item found", one partner logs "1 item found" and five log "5 items found".
        /// A null list is returned as null, not replaced by an empty list, so callers must handle
        /// both.
        /// </summary>
        public List<GPartner> RetrievePartners(string companyCode)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search partners for company '{companyCode}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                List<GPartner> partners = GGDta.GetPartners(new GBString(companyCode), _mdb);
                if (partners == null || partners.Count == 0)
                {
                    messageBuilder.Append("no item found");
                }
                else if (partners.Count == 1)
                {
                    messageBuilder.Append("1 item found");
                }
                else
                {
                    messageBuilder.Append($"{partners.Count} items found");
                }

                return partners;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }

        }

        /// <summary>
        /// Fills a new GPartner through Find, keyed by the catalog's partner company code and
        /// partner code. When Find returns false, null is returned instead of the unfilled object.
        /// The catalog is dereferenced while the message is built, before the try, so a null
        /// catalog throws without any failure log entry.
        /// </summary>
        public GPartner RetrievePartner(CatalogDefinition catalog)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search partner '{catalog.PartnerCompanyCode}-{catalog.PartnerCode}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                GPartner partner = new GPartner();
                if (!partner.Find(new GBString(catalog.PartnerCompanyCode), new GBString(catalog.PartnerCode), _mdb))
                {
                    partner = null;
                }

                messageBuilder.AppendSearchResult(partner);

                return partner;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Looks up the definition by client id, user name and password from the header. Only the
        /// client id appears in the log text; the user name and password are passed to the lookup
        /// but never logged.
        /// </summary>
        public CatalogDefinition RetrieveCatalogDefinition(AuthenticationHeader ahv)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search catalog definition for clientId '{ahv.ClientId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                CatalogDefinition catalog = CatalogDefinition.Find(ahv.ClientId, ahv.UserName, ahv.Password, _mdb);
                messageBuilder.AppendSearchResult(catalog);

                return catalog;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }

        }

        /// <summary>
        /// Always passes true as the second AddNew argument, unlike the other write methods, which
        /// take it from the caller. On success nothing but the elapsed time is appended, because
        /// there is no result to report.
        /// </summary>
        public void AddNewAuditLog(GAuditLog auditlog)
        {
            Stopwatch sw = Stopwatch.StartNew();
            var messageBuilder = new MessageBuilder("Database: Add new auditlog");
            try
            {
                auditlog.AddNew(_mdb, true);
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Keyed by the partner's CompanyCode and Code plus the ticket seller id. The partner is
        /// dereferenced inside the try, so a null partner is logged as a failure before the
        /// exception propagates. Returns null when Find reports no match.
        /// </summary>
        public GPartnerB2B RetrievePartnerB2B(GPartner partner, string ticketSellerId)
        {
            Stopwatch sw = Stopwatch.StartNew();
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search PartnerB2B with ticketSellerId '{ticketSellerId}'");
            try
            {
                GPartnerB2B partnerB2B = new GPartnerB2B();
                if (!partnerB2B.Find(partner.CompanyCode, partner.Code, new GBString(ticketSellerId), _mdb))
                {
                    partnerB2B = null;
                }

                messageBuilder.AppendSearchResult(partnerB2B);

                return partnerB2B;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Passes the operation type and the persistence depth through unchanged. The depth decides
        /// how much of the item is loaded; this wrapper does not inspect it.
        /// </summary>
        public AbstractOrderItem RetrieveOrderItemOfPermission(GPartner partner, string permissionSerialNumber, EOperationType operationType, PersistenceDepthEnum depth)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search OrderItem of permission '{permissionSerialNumber}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                AbstractOrderItem orderItem = AbstractOrderItem.RetrieveFromPermission(partner, permissionSerialNumber, operationType, depth, _mdb);
                messageBuilder.AppendSearchResult(orderItem);

                return orderItem;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// The lookup fills the string through ref, starting from an empty string. If the call
        /// returns false, the result is forced to null. If it returns true but leaves the string
        /// empty, an empty string is returned. Both cases log "not found"; only a non-empty value
        /// is logged, quoted.
        /// </summary>
        public string RetrieveACPermissionSerialNumber(string permissionSerialNumber)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search access control permission number for permission '{permissionSerialNumber}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                string acPermissionSerialNumber = String.Empty;
                if (!GGDta.GetACPermissionSerialNumber(new GBString(permissionSerialNumber), _mdb, ref acPermissionSerialNumber))
                {
                    acPermissionSerialNumber = null;
                }

                if (string.IsNullOrEmpty(acPermissionSerialNumber))
                {
                    messageBuilder.Append("not found");
                }
                else
                {
                    messageBuilder.Append($"found='{acPermissionSerialNumber}'");
                }

                return acPermissionSerialNumber;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Mirrors RetrieveACPermissionSerialNumber in the other direction, mapping an access
        /// control number back to a permission number. The same rules apply: null when the lookup
        /// returns false, an empty string if it succeeds without a value, and both logged as "not
        /// found".
        /// </summary>
        public string RetrievePermissionSerialNumber(string acPermissionSerialNumber)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search permission number for access control permission '{acPermissionSerialNumber}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                string permissionSerialNumber = String.Empty;
                if (!GGDta.GetPermissionSerialNumber(new GBString(acPermissionSerialNumber), _mdb, ref permissionSerialNumber))
                {
                    permissionSerialNumber = null;
                }

                if (string.IsNullOrEmpty(permissionSerialNumber))
                {
                    messageBuilder.Append("not found");
                }
                else
                {
                    messageBuilder.Append($"found='{permissionSerialNumber}'");
                }

                return permissionSerialNumber;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public string RetrieveVersion()
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Search version");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                string version = GGDta.GetVersion(_mdb);
                // The cast to object makes the call bind to an overload that accepts object,
                // whatever other overloads a string could match.
                messageBuilder.AppendSearchResult((object)version);

                return version;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Fills a new GCounter through Find by key. It returns null rather than the unfilled
        /// object when no counter with that key exists.
        /// </summary>
        public GCounter RetrieveCounter(string key)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search counter with key '{key}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                GCounter counter = new GCounter();
                if (!counter.Find(new GBString(key), _mdb))
                {
                    counter = null;
                }
                messageBuilder.AppendSearchResult(counter);

                return counter;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Logs the boolean from AddNew as a process result and returns it. The commit flag is
        /// passed through unchanged; how it combines with an open transaction is decided by the
        /// persistence layer, not here.
        /// </summary>
        public bool AddNewCounter(GCounter counter, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Add new counter");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool result = counter.AddNew(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool UpdateCounter(GCounter counter, bool commit)
        {
            // The counter's CKey is read while the message is built, before the try, so a null
            // counter throws without a failure log entry.
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Update counter with key '{counter.CKey}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool result = counter.Update(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Only a fixed text is logged here; neither the partner nor the ticket item id appears in
        /// the trace message.
        /// </summary>
        public ConsumptionIdentifier RetrieveConsumptionIdentifier(GPartner partner, string ticketItemId)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Search consumption identifier");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                ConsumptionIdentifier consumptionIdentifier = ConsumptionIdentifier.Retrieve(partner, ticketItemId, _mdb);
                messageBuilder.AppendSearchResult(consumptionIdentifier);

                return consumptionIdentifier;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public string RetrieveCatalogData(CatalogDefinition catalog)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Search catalog data");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Keyed by four codes: partner company, partner, contract company and contract.
                // The null-conditional access returns null instead of throwing when Find finds
                // nothing, and that null is logged and returned.
                string catalogData = CatalogData.Find(catalog.PartnerCompanyCode, catalog.PartnerCode, catalog.ContractCompanyCode, catalog.ContractCode, _mdb)?.Xml;
                messageBuilder.AppendSearchResult((object)catalogData);

                return catalogData;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public string RetrieveContractorData(CatalogDefinition catalog)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Search contractor data");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Uses the same four-code key and null handling as RetrieveCatalogData, but reads
                // the Xml of ContractorData.
                string contractorData = ContractorData.Find(catalog.PartnerCompanyCode, catalog.PartnerCode, catalog.ContractCompanyCode, catalog.ContractCode, _mdb)?.Xml;
                messageBuilder.AppendSearchResult((object)contractorData);

                return contractorData;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Has no stopwatch, so only the text and any failure note are traced. It is meant to be
        /// paired with EndTransaction on the same instance, which shares the same enabled flag.
        /// </summary>
        public void BeginTransaction()
        {
            if (_useSqlTransaction)
            {
                MessageBuilder messageBuilder = new MessageBuilder("Database: Begin transaction");
                try
                {
                    _mdb.BeginTransaction();
                }
                catch
                {
                    messageBuilder.AppendFailure();
                    throw;
                }
                finally
                {
                    _logger?.Trace(LogLevel.Debug, messageBuilder);
                }
            }
        }

        /// <summary>
        /// True commits and false rolls back. The words "commit" or "rollback" are appended before
        /// the call, so the trace shows the intended outcome even when EndTransaction throws.
        /// </summary>
        public void EndTransaction(bool commit)
        {
            if (_useSqlTransaction)
            {
                MessageBuilder messageBuilder = new MessageBuilder("Database: End transaction");
                try
                {
                    messageBuilder.Append(commit ? "commit" : "rollback");
                    _mdb.EndTransaction(commit);
                }
                catch
                {
                    messageBuilder.AppendFailure();
                    throw;
                }
                finally
                {
                    _logger?.Trace(LogLevel.Debug, messageBuilder);
                }
            }
        }

        /// <summary>
        /// Logs and returns the boolean from the contact's own AddNew. The contact is not checked
        /// here before the insert.
        /// </summary>
        public bool AddNewContact(GContact contact, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Add new contact");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool result = contact.AddNew(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool UpdateContactData(GContact contact, bool commit)
        {
            // ContactID is read while the message is built, before the try, so a null contact
            // throws without a failure log entry. This applies to each contact method that puts
            // the id in its message.
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Update contact with id '{contact.ContactID}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Calls UpdateContactData, not a general update. Addresses and attributes are
                // changed only through the separate delete and add methods below.
                bool result = contact.UpdateContactData(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool DeleteContactAddresses(GContact contact, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Delete addresses for contact '{contact.ContactID}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Removes every address of the contact in one call. The result only says whether
                // that call reported success, not how many rows were removed.
                bool result = contact.DeleteAllAddresses(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool DeletContactAttributes(GContact contact, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Delete attributes for contact '{contact.ContactID}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Removes every attribute of the contact through DeleteAllAttributes, with the
                // caller's commit flag.
                bool result = contact.DeleteAllAttributes(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool AddNewAddress(GAddress address, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Add new address");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // The log message carries no identifying value, so the trace for this insert
                // cannot be tied to a specific address.
                bool result = address.AddNew(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool AddNewContactAttribute(GContactAttribute attribute, bool commit)
        {
            // The owning contact id is taken from the attribute's Contact_ContactID before the
            // try, so a null attribute throws without a failure log entry.
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Add new attribute for contact '{attribute.Contact_ContactID}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool result = attribute.AddNew(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public Order RetrieveFirstOrderById(CatalogDefinition catalog, string orderId, PersistenceDepthEnum depth)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search order with id '{orderId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Passes the whole catalog, the order id and the depth to
                // Order.RetrieveFirstOrderById; whatever it returns, including null, is logged and
                // returned.
                Order order = Order.RetrieveFirstOrderById(catalog, orderId, depth, _mdb);
                messageBuilder.AppendSearchResult(order);

                return order;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public Order RetrieveOrderOfItem(CatalogDefinition catalog, AbstractOrderItem orderItem, PersistenceDepthEnum depth)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search order of item '{orderItem.Id}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Uses only the catalog's partner company code and partner code plus the item's
                // Id; the contract codes of the catalog are not passed. The orderItem is
                // dereferenced for the message before the try.
                Order order = Order.RetrieveOrderOfItem(catalog.PartnerCompanyCode, catalog.PartnerCode, orderItem.Id, depth, _mdb);
                messageBuilder.AppendSearchResult(order);

                return order;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool AddNewOrder(GPartner partner, CatalogDefinition catalog, Order order, bool commit)
        {
            // ConfirmationNumber is read before the try, so a null order throws without a failure
            // log entry. The partner, the catalog and the commit flag go unchanged to the static
            // Order.AddNew.
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Add new order with confirmation number '{order.ConfirmationNumber}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                bool result = Order.AddNew(partner, catalog, order, _mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool IsPublicationRunning(CatalogDefinition catalog)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Check whether a catalog is being published");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Creates a fresh GpartnerContractLock on each call and asks it about the four
                // catalog codes, each wrapped in a GBString. True is logged as "lock found" and
                // false as "no lock found".
                bool result = (new GpartnerContractLock()).IsPublicationRunning(new GBString(catalog.PartnerCompanyCode), new GBString(catalog.PartnerCode), new GBString(catalog.ContractCompanyCode), new GBString(catalog.ContractCode), _mdb);
                messageBuilder.Append(result ? "lock found" : "no lock found");

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public GContact RetieveContact(string companyCode, string contactId)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search contact with id '{contactId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Both strings are wrapped in GBString before the lookup; the result, which may be
                // null, is logged and returned as is.
                GContact contact = GContact.GetContact(new GBString(companyCode), new GBString(contactId), _mdb);
                messageBuilder.AppendSearchResult(contact);

                return contact;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        /// <summary>
        /// Takes GBString values directly, so unlike most methods here it does no wrapping. The
        /// cash desk code is written into the message through string interpolation, and the
        /// returned number is logged raw, for example "contactId=42".
        /// </summary>
        public long GetLastContactId(GBString companyCode, GBString cashDeskCode)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search last contactId for cashdesk '{cashDeskCode}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                long contactId = GGDta.GetLastContactID(companyCode, cashDeskCode, _mdb);
                messageBuilder.Append($"contactId={contactId}");

                return contactId;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool UpdateAnonymousContact(GPartner partner, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder("Database: Update anonymous contact");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Delegates to the partner object itself, so the partner must be non-null; it is
                // dereferenced inside the try, so a null partner is logged as a failure.
                bool result = partner.UpdateAnonymousContact(_mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public AbstractOrderItem RetrieveOrderItem(GPartner partner, string orderItemId, PersistenceDepthEnum depth)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search order item with id '{orderItemId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Looks up the item by partner and id at the requested depth; whatever comes back,
                // including null, is logged and returned.
                AbstractOrderItem orderItem = AbstractOrderItem.Retrieve(partner, orderItemId, depth, _mdb);
                messageBuilder.AppendSearchResult(orderItem);

                return orderItem;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool UpdateOrderItemCancelationData(GPartner partner, string orderItemId, int quantity, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Update cancelation data for orderItem with id '{orderItemId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // The quantity is passed to OrderItem.UpdateCancelationData unchanged. The text
                // "canceledQuantity+=N" is appended after the process result whenever the call
                // returns, whether it reports true or false. For example, a quantity of 2 logs
                // "canceledQuantity+=2".
                bool result = OrderItem.UpdateCancelationData(partner, orderItemId, quantity, _mdb, commit);
                messageBuilder.AppendProcessResult(result);
                messageBuilder.Append($"canceledQuantity+={quantity}");

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public bool UpdateTicketItemCancelationData(GPartner partner, string ticketItemId, bool commit)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Update cancelation data for ticketItem with id '{ticketItemId}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Unlike the order-item variant, it takes no quantity; only the partner, the
                // ticket item id and the commit flag are passed.
                bool result = TicketItem.UpdateCancelationData(partner, ticketItemId, _mdb, commit);
                messageBuilder.AppendProcessResult(result);

                return result;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        public IEnumerable<PublishedTicket> RetrievePublishedTickets(CatalogDefinition catalog)
        {
            MessageBuilder messageBuilder = new MessageBuilder($"Database: Search published tickets for catalog '{catalog.ContractCompanyCode}-{catalog.ContractCode}'");
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                // Returns the sequence from PublishedTicket.RetrieveAll as is, after passing it to
                // AppendSearchResult. Only the contract codes of the catalog appear in the log
                // text.
                IEnumerable<PublishedTicket> publishedTickets = PublishedTicket.RetrieveAll(catalog, _mdb);
                messageBuilder.AppendSearchResult(publishedTickets);

                return publishedTickets;
            }
            catch
            {
                messageBuilder.AppendFailure();
                throw;
            }
            finally
            {
                messageBuilder.AppendElapsed(sw);
                _logger?.Trace(LogLevel.Debug, messageBuilder);
            }
        }

        #region IDisposable Members
        /// <summary>
        /// Disposes the shared _mdb. Nothing in this class stops later calls from passing the same
        /// object to the persistence layer after disposal.
        /// </summary>
        public void Dispose()
        {
            _mdb?.Dispose();
        }
        #endregion IDisposable Members
    }
}
