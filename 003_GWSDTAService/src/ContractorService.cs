using GBasic;
using GDta;
using GDta.GDeclaration;
using GDta.GDTAPersist;
using GWSDTACommon;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Order = GDta.GDTAPersist.Order;
using OrderItem = GDta.GDTAPersist.OrderItem;
using TicketOrderItem = GDta.GDTAPersist.TicketOrderItem;
using TicketItem = GDta.GDTAPersist.TicketItem;
using ConsumptionIdentifier = GWSDTACommon.ConsumptionIdentifier;

namespace GWSDTAService
{
    /// <summary>
    /// Base for concrete contractor services. The public virtual operations do tracing, logging,
    /// locking, validation and persistence, and they delegate the access-control work to the
    /// protected abstract hooks below. Derived classes must implement every hook and may override
    /// the public operations and the protected validation and confirmation helpers.
    /// </summary>
    public abstract class ContractorService : IContractorService
    {
        /// <summary>
        /// Codes returned to callers as the numeric ErrorCode inside ErrorInformation; OK is 0 and
        /// every failure code is 10 or higher. GetErrorMessage holds the matching texts. A code
        /// without a case there, UndefinedError included, gets the generic undefined message.
        /// </summary>
        protected enum ErrorCodeEnum
        {
            OK = 0,
            UndefinedError = 10,
            NotSupportedFeature = 11,
            InvalidTicketItemsCount = 12,
            IdentificationNotSupported = 13,
            InvalidLinkDepth = 14,
            QuantityValueNotSupported = 15,
            QuantityUnitNotSupported = 16,
            PackageOrderItemNotSupported = 17,
            PublishedTicketNotFound = 18,
            PublishedPropertyIsMissing = 19,
            NoItemFoundWithPermissionId = 20,
            NoItemFoundWithReservationId = 21,
            NoItemFoundWithId = 22,
            OrderItemAlreadyCancelled = 23,
            TicketItemAlreadyCancelled = 24,
            CanceledQuantityTooHigh = 25,
            SubItemCanNotbeCancelled = 26,
            InvalidSubQuantity = 27,
            TicketItemsAreMissing = 28,
            TicketConsumptionNotFound = 29,
            TicketItemAlreadyProduced = 30,
        }

        /// <summary>
        /// Shared by every operation for database access, catalog, partner, logger and flow
        /// tracing; assigned only by the constructor because the setter is private.
        /// </summary>
        protected Session Session { get; private set; }

        /// <summary>
        /// Hooks a derived class implements for the access-control side. Each receives a request id
        /// chosen by the public wrapper that calls it, so hook activity can be matched with the
        /// flow traces of that call.
        /// </summary>
        protected abstract IdentificationError[] BlockIdentifications_Implementation(string requestId, BlockIdentificationCallItem[] blockIdentificationCallItems);
        protected abstract PermissionError[] BlockPermissions_Implementation(string requestId, BlockPermissionCallItem[] blockPermissionCallItems);
        /// <summary>
        /// Receives only the non-custom ticket order items of one order, before anything is stored.
        /// Whatever results it records on those items and their tickets are persisted right after
        /// by PersistBooking and read back by GetOrderConfirmation.
        /// </summary>
        protected abstract void BookTicketOrderItems_Implementation(string requestId, string orderId, string sellerId, IEnumerable<TicketOrderItem> orderItems);
        /// <summary>
        /// Gets a clone holding only the tickets that passed the checks in CancelTicketOrderItem.
        /// The errors it returns are matched back by ItemId, and any id outside that clone is
        /// dropped by the caller.
        /// </summary>
        protected abstract CancelationError[] CancelTicketOrderItem_Implementation(string requestId, TicketOrderItem ticketOrderItem);
        protected abstract AccessLocationItem[] CheckOnlineStatus_Implementation(string requestId);
        /// <summary>
        /// Called once per request with one identifier per distinct queried ticket. Quota tickets
        /// that share a main identifier therefore cause a single lookup for that identifier.
        /// </summary>
        protected abstract ConsumptionItem[] CheckIdentifiersConsumptionStatus_Implementation(string requestId, List<GDta.GDTAPersist.ConsumptionIdentifier> identifiers);
        protected abstract Permission GetPermission_Implementation(string requestId, string permissionSerialNumber);
        protected abstract Permission[] GetPermissions_Implementation(string requestId, Identification identification, DateTime startDate, bool startDateSpecified, DateTime endDate, bool endDateSpecified, bool onlyValidOnes);
        protected abstract IdentificationError[] UnblockIdentifications_Implementation(string requestId, Identification[] identifications);
        protected abstract PermissionError[] UnblockPermissions_Implementation(string requestId, string[] permissionSerialNumbers);

        /// <summary>
        /// The session is kept for the lifetime of the service; no later operation replaces it.
        /// </summary>
        public ContractorService(Session session)
        {
            this.Session = session;
        }

        /// <summary>
        /// Converts one incoming contact into a persist contact and decides whether it must be
        /// created, updated or only referenced by id. Wrappers gathered in the shared list of one
        /// order are stored later by PersistBooking. A person who appears on the order, on several
        /// items and on tickets is therefore written once.
        /// </summary>
        private class ContactWrapper
        {
            /// <summary>
            /// Chosen by the constructor. A wrapper for the anonymous contact, or for a contact
            /// already in the list, keeps the default value 0, which matches no case in Store. Such
            /// wrappers are never added to the list, so Store is not reached for them.
            /// </summary>
            private enum EAction
            {
                EUpdateContact = 1,
                ECreateContact = 2,
            }

            /// <summary>
            /// Id handed back to the order, item or ticket that asked for this wrapper; every
            /// constructor path sets it.
            /// </summary>
            private readonly string _contactId;
            /// <summary>
            /// Null when the wrapper stands for the partner's anonymous contact, which also makes
            /// Photo return null.
            /// </summary>
            private readonly GContact _contact;
            private readonly EAction _action;
            /// <summary>
            /// Filled by GetNewContact; they stay null when the incoming contact had no address or
            /// attribute list, and then Store writes none.
            /// </summary>
            private List<GAddress> _addresses;
            private List<GContactAttribute> _attributes;

            /// <summary>
            /// Resolves the id in a fixed order. A null contact uses the partner's anonymous
            /// contact id. A contact equal to one already in wrappers reuses that wrapper's id and
            /// is not added again. A contact with no external id, or one that IsContactExists
            /// cannot match in the database, gets a fresh id and is marked for creation. Otherwise
            /// the external id is kept and the contact is marked for update. Only the last two
            /// cases add this wrapper to the list.
            /// </summary>
            public ContactWrapper(Contact contact, Session session, ref List<ContactWrapper> wrappers)
            {
                if (contact == null)
                {
                    this._contactId = session.Partner.Anonymous_ContactID.Value;
                }
                else
                {
                    this._contact = GetNewContact(contact, session.Partner);

                    // The list is searched before the database, so a contact repeated within one
                    // order maps to the first wrapper's id, even when that id was generated
                    // moments earlier and is not stored yet.
                    string id = FindIdInList(this._contact, wrappers);
                    if (!string.IsNullOrEmpty(id))
                    {
                        this._contactId = id;
                    }
                    else if (string.IsNullOrEmpty(this._contact.ContactID.Value) ||
                        !IsContactExists(this._contact, session.Database))
                    {
                        // The new id comes from the synchronizer for the partner's company and
                        // cash desk and replaces any external id that failed the existence check,
                        // so addresses and attributes are later linked to the generated id.
                        this._contact.ContactID.Value = Synchronizer.GetNewContactId(session.Partner.CompanyCode, session.Partner.CashDeskCode, session.Database, session.Logger);
                        this._contactId = this._contact.ContactID.Value;
                        this._action = EAction.ECreateContact;
                        // UpdateNeeded ends up false for a contact being created and true for an
                        // existing contact being overwritten.
                        this._contact.UpdateNeeded.Value = false;
                        wrappers.Add(this);
                    }
                    else
                    {
                        this._contactId = this._contact.ContactID.Value;
                        this._action = EAction.EUpdateContact;
                        this._contact.UpdateNeeded.Value = true;
                        wrappers.Add(this);
                    }
                }
            }

            public string ContactId
            {
                get { return this._contactId; }
            }

            /// <summary>
            /// Photo of a B2C contact, copied onto the ticket item by GetPersistTicketItem; null
            /// for group and B2B contacts and for the anonymous contact.
            /// </summary>
            public byte[] Photo
            {
                get
                {
                    GB2CContact c = this._contact as GB2CContact;
                    if (c != null)
                        return c.Photo;
                    else
                        return null;
                }
            }

            /// <summary>
            /// Writes the contact inside the transaction opened by PersistBooking and returns false
            /// at the first failing step, which makes the caller end the transaction without
            /// commit. An update deletes the stored addresses and attributes and then re-adds the
            /// current ones, so the stored lists end up equal to the incoming lists. A creation
            /// adds the contact and then its lists.
            /// </summary>
            public bool Store(Database db)
            {
                bool commitable = false;

                switch (this._action)
                {
                    case EAction.EUpdateContact:
                        commitable = db.UpdateContactData(this._contact, false);
                        if (commitable)
                            commitable = db.DeleteContactAddresses(this._contact, false);
                        if (commitable)
                            commitable = db.DeletContactAttributes(this._contact, false);
                        if (commitable)
                            commitable = StoreAddresses(db);
                        if (commitable)
                            commitable = StoreAttributes(db);
                        break;
                    case EAction.ECreateContact:
                        commitable = db.AddNewContact(this._contact, false);
                        if (commitable)
                            commitable = StoreAddresses(db);
                        if (commitable)
                            commitable = StoreAttributes(db);
                        break;
                    default:
                        break;
                }

                return commitable;
            }

            /// <summary>
            /// Each address is linked to this contact's company and id just before insertion. It
            /// cannot be done in GetNewAddress because the constructor may generate the contact id
            /// after the addresses were built. The loop stops at the first failed insert.
            /// </summary>
            private bool StoreAddresses(Database db)
            {
                if (this._addresses != null)
                {
                    foreach (GAddress address in this._addresses)
                    {
                        address.Contact_CompanyCode.Value = this._contact.CompanyCode.Value;
                        address.Contact_ContactID.Value = this._contact.ContactID.Value;
                        if (!db.AddNewAddress(address, false))
                            return false;
                    }
                }                
                return true;
            }

            /// <summary>
            /// Same linking as StoreAddresses, for attributes: company and contact id are set just
            /// before each insert, and the first failure stops the loop.
            /// </summary>
            private bool StoreAttributes(Database db)
            {
                if (this._attributes != null)
                {
                    foreach (GContactAttribute attribute in this._attributes)
                    {
                        attribute.Contact_CompanyCode.Value = this._contact.CompanyCode.Value;
                        attribute.Contact_ContactID.Value = this._contact.ContactID.Value;
                        if (!db.AddNewContactAttribute(attribute, false))
                            return false;
                    }
                }                
                return true;
            }

            /// <summary>
            /// Decides whether an external id really names the same stored contact. No stored
            /// contact means no. When both sides carry a well-formed GUID in DTAContactID, those
            /// ids alone decide. Otherwise the two contacts must be of the same kind and their
            /// names must agree: Name for B2B and group contacts, LastName for B2C. Contacts of
            /// different kinds give false.
            /// </summary>
            private bool IsContactExists(GContact contact, Database db)
            {
                GContact c = db.RetieveContact(contact.CompanyCode.Value, contact.ContactID.Value);

                if (c == null)
                    return false;

                Guid guid;
                // The parsed value is thrown away; TryParse only requires that both ids are
                // well-formed GUIDs. For example, a stored GUID compared with an empty incoming id
                // falls through to the name comparison.
                if (!string.IsNullOrEmpty(c.DTAContactID.Value) && Guid.TryParse(c.DTAContactID.Value, out guid) &&
                    !string.IsNullOrEmpty(contact.DTAContactID.Value) && Guid.TryParse(contact.DTAContactID.Value, out guid))
                    return c.DTAContactID.Value == contact.DTAContactID.Value;

                bool exists = false;
                GB2BContact b2bContact = contact as GB2BContact;
                GB2CContact b2cContact = contact as GB2CContact;
                GGroupContact gpContact = contact as GGroupContact;
                GB2BContact b2bExistingContact = c as GB2BContact;
                GB2CContact b2cExistingContact = c as GB2CContact;
                GGroupContact gpExistingContact = c as GGroupContact;

                if (b2bExistingContact != null && b2bContact != null)
                    exists = (b2bContact.Name.Value == b2bExistingContact.Name.Value);
                else if (gpExistingContact != null && gpContact != null)
                    exists = (gpContact.Name.Value == gpExistingContact.Name.Value);
                else if (b2cExistingContact != null && b2cContact != null)
                    exists = (b2cContact.LastName.Value == b2cExistingContact.LastName.Value);

                return exists;
            }

            /// <summary>
            /// Returns the id of the first listed wrapper whose contact equals this one, or an
            /// empty string, which the constructor reads as not found.
            /// </summary>
            private string FindIdInList(GContact contact, List<ContactWrapper> list)
            {
                foreach (ContactWrapper wrapper in list)
                {
                    if (IsContactEquals(contact, wrapper._contact))
                        return wrapper._contact.ContactID.Value;
                }
                return string.Empty;
            }

            /// <summary>
            /// Equality used to merge repeated contacts within one order. Different runtime types
            /// never match, and two well-formed DTAContactID GUIDs decide alone. Otherwise a
            /// non-empty ContactID on the first contact decides by id comparison. Only then are the
            /// descriptive fields compared for the contact's kind.
            /// </summary>
            private bool IsContactEquals(GContact contactA, GContact contactB)
            {
                if (contactA.GetType() != contactB.GetType())
                    return false;
                
                Guid guid;
                if (!string.IsNullOrEmpty(contactA.DTAContactID.Value) && Guid.TryParse(contactA.DTAContactID.Value, out guid) &&
                    !string.IsNullOrEmpty(contactB.DTAContactID.Value) && Guid.TryParse(contactB.DTAContactID.Value, out guid))
                    return contactA.DTAContactID.Value == contactB.DTAContactID.Value;

                // When the first contact has an external id, only ids are compared and the
                // descriptive fields below are ignored.
                if (!string.IsNullOrEmpty(contactA.ContactID.Value))
                    return contactA.ContactID.Value == contactB.ContactID.Value;

                GB2BContact cA2b = contactA as GB2BContact;
                if (cA2b != null)
                {
                    GB2BContact cB2b = (GB2BContact)contactB;
                    return cA2b.Name.Value == cB2b.Name.Value &&
                        cA2b.Description.Value == cB2b.Description.Value &&
                        cA2b.AdditionalName.Value == cB2b.AdditionalName.Value &&
                        cA2b.Iban.Value == cB2b.Iban.Value &&
                        cA2b.Unique_Id.Value == cB2b.Unique_Id.Value;
                }

                GGroupContact cAGp = contactA as GGroupContact;
                if (cAGp != null)
                {
                    GGroupContact cBGp = (GGroupContact)contactB;
                    return cAGp.Name.Value == cBGp.Name.Value &&
                        cAGp.Description.Value == cBGp.Description.Value;
                }

                // GetNewContact builds only B2C, group and B2B contacts, and the runtime types
                // were checked equal, so both casts hold here. Every listed field must agree; the
                // birth dates are compared through IsEgalTo.
                GB2CContact cB2c = (GB2CContact)contactB;
                GB2CContact cA2c = (GB2CContact)this._contact;
                return cA2c.Title.Value == cB2c.Title.Value &&
                    cA2c.FirstName.Value == cB2c.FirstName.Value &&
                    cA2c.MiddleName.Value == cB2c.MiddleName.Value &&
                    cA2c.LastName.Value == cB2c.LastName.Value &&
                    cA2c.BirthDate.IsEgalTo(cB2c.BirthDate) &&
                    cA2c.Gender == cB2c.Gender &&
                    cA2c.Nationality.Value == cB2c.Nationality.Value &&
                    cA2c.AcceptsMailing.Value == cB2c.AcceptsMailing.Value &&
                    cA2c.Abbreviation.Value == cB2c.Abbreviation.Value &&
                    cA2c.Salutation.Value == cB2c.Salutation.Value &&
                    cA2c.Phone.Value == cB2c.Phone.Value &&
                    cA2c.MobilePhone.Value == cB2c.MobilePhone.Value &&
                    cA2c.Fax.Value == cB2c.Fax.Value &&
                    cA2c.EMail.Value == cB2c.EMail.Value &&
                    cA2c.Website.Value == cB2c.Website.Value;
            }

            /// <summary>
            /// Builds the persist contact by exact runtime type (B2C, group or B2B), then copies
            /// the fields shared by all kinds. As a side effect it fills this wrapper's address and
            /// attribute lists. ContactID receives the caller's externalContactId, which the
            /// constructor may later replace with a generated id.
            /// </summary>
            private GContact GetNewContact(Contact contact, GPartner partner)
            {
                GContact newContact = null;

                if (contact.GetType() == typeof(B2CContact))
                {
                    newContact = new GB2CContact();
                    B2CContact b2c = (B2CContact)contact;
                    GB2CContact gContact = (GB2CContact)newContact;
                    gContact.Title.Value = b2c.Title;
                    gContact.FirstName.Value = b2c.FirstName;
                    gContact.MiddleName.Value = b2c.MiddleName;
                    gContact.LastName.Value = b2c.LastName;
                    gContact.AdditionalFirstName.Value = b2c.AdditionalFirstName;
                    gContact.AdditionalLastName.Value = b2c.AdditionalLastName;
                    // GetGender stores an unspecified gender as None instead of a default value.
                    gContact.Gender = GetGender(b2c.Gender, b2c.GenderSpecified);
                    // Nationality and country are stored as the text of their enum values.
                    gContact.Nationality.Value = b2c.Nationality.ToString();
                    gContact.AcceptsMailing.Value = b2c.AcceptsMailing;
                    if (b2c.BirthDateSpecified)
                        gContact.BirthDate.Value = b2c.BirthDate;
                    if (b2c.Photo != null)
                        gContact.Photo = b2c.Photo.Data;
                    gContact.ClientCode.Value = string.Empty;
                    gContact.UpdateNeeded.Value = false;
                }
                else if (contact.GetType() == typeof(GroupContact))
                {
                    newContact = new GGroupContact();
                    GroupContact gp = (GroupContact)contact;
                    GGroupContact gContact = (GGroupContact)newContact;
                    gContact.Name.Value = gp.Name;
                    gContact.Description.Value = gp.Description;
                }
                else if (contact.GetType() == typeof(B2BContact))
                {
                    newContact = new GB2BContact();
                    B2BContact b2b = (B2BContact)contact;
                    GB2BContact gContact = (GB2BContact)newContact;
                    gContact.Name.Value = b2b.Name;
                    gContact.Description.Value = b2b.Description;
                    gContact.AdditionalName.Value = b2b.AdditionalName;
                    gContact.Iban.Value = b2b.Iban;
                    gContact.Unique_Id.Value = b2b.UID;
                    gContact.ContractCustomer_CompanyCode.Value = string.Empty;
                    gContact.ContractCustomer_Code.Value = string.Empty;
                    gContact.UpdateNeeded.Value = false;
                }

                newContact.CompanyCode.Value = partner.CompanyCode.Value;
                newContact.ContactID.Value = contact.externalContactId;
                newContact.Abbreviation.Value = contact.Abbreviation;
                newContact.Salutation.Value = contact.Salutation;
                newContact.Phone.Value = contact.Phone;
                newContact.MobilePhone.Value = contact.MobilePhone;
                newContact.Fax.Value = contact.Fax;
                newContact.EMail.Value = contact.Email;
                newContact.Website.Value = contact.WebSite;
                newContact.DTAContactID.Value = contact.Id;

                // The address list is created only when the incoming contact has one, so an absent
                // list and an empty list are told apart by Store.
                if (contact.Addresses != null)
                {
                    this._addresses = new List<GAddress>();
                    foreach (Address lAddress in contact.Addresses)
                    {
                        this._addresses.Add(GetNewAddress(lAddress));
                    }
                }

                if (contact.Attributes != null)
                {
                    this._attributes = new List<GContactAttribute>();
                    foreach (ContactAttribute lAttribute in contact.Attributes)
                    {
                        // Attributes without a key are dropped without any log entry.
                        if (!string.IsNullOrEmpty(lAttribute.AttributeKey))
                            this._attributes.Add(GetNewAttribute(lAttribute));
                    }
                }

                return newContact;
            }

            /// <summary>
            /// Copies position, the four address lines, city, postal code, region and country code
            /// text; the contact link is added later by StoreAddresses.
            /// </summary>
            private GAddress GetNewAddress(Address address)
            {
                GAddress newAddress = new GAddress();
                newAddress.Position = (int)address.Position;
                newAddress.FirstAddress.Value = address.Address1stLine;
                newAddress.SecondAddress.Value = address.Address2ndLine;
                newAddress.ThirdAddress.Value = address.Address3rdLine;
                newAddress.FourthAddress.Value = address.Address4thLine;
                newAddress.City.Value = address.City;
                newAddress.PostalCode.Value = address.ZipCode;
                newAddress.Region.Value = address.RegionName;
                newAddress.Country.Value = address.CountryCode.ToString();
                return newAddress;
            }

            private GContactAttribute GetNewAttribute(ContactAttribute attribute)
            {
                GContactAttribute newAttribute = new GContactAttribute();
                newAttribute.AKey.Value = attribute.AttributeKey;
                newAttribute.StringValue.Value = attribute.AttributeValue;
                return newAttribute;
            }

            /// <summary>
            /// Maps the wire gender to the stored one. Unspecified becomes None and Female becomes
            /// Female; Male and any other value become Male.
            /// </summary>
            private EGender GetGender(GenderTypeEnum gender, bool genderSpecified)
            {
                if (!genderSpecified)
                    return EGender.None;

                switch (gender)
                {
                    case GenderTypeEnum.Male:
                        return EGender.Male;
                    case GenderTypeEnum.Female:
                        return EGender.Female;
                    default:
                        return EGender.Male;
                }
            }
        }

        /// <summary>
        /// Shortcut for an error without an item id, so no code='…' part is added to the message.
        /// </summary>
        protected ErrorInformation GetErrorInfo(ErrorCodeEnum errorCode)
        {
            return GetErrorInfo(errorCode, string.Empty);
        }

        /// <summary>
        /// OK yields code 0 with the text OK. Any other code takes its text from GetErrorMessage,
        /// and when an id is given, code='&lt;id&gt;' is attached through MessageBuilder. For
        /// example, NoItemFoundWithId with id 42 reports the no-item text followed by code='42'.
        /// </summary>
        protected ErrorInformation GetErrorInfo(ErrorCodeEnum errorCode, string id)
        {
            if (errorCode == ErrorCodeEnum.OK)
                return new ErrorInformation((int)errorCode, "OK");

            string message = GetErrorMessage(errorCode);
            if (!string.IsNullOrEmpty(id))
                message = new MessageBuilder(message, $"code='{id}'").ToString();

            return new ErrorInformation((int)errorCode, message);
        }

        private static string GetErrorMessage(ErrorCodeEnum errorCode)
        {
            switch (errorCode)
            {
                case ErrorCodeEnum.NotSupportedFeature:
                    return "This feature is not supported";
                case ErrorCodeEnum.InvalidTicketItemsCount:
                    return "Invalid ticket items count";
                case ErrorCodeEnum.IdentificationNotSupported:
                    return "Identification is missing or not supported";
                case ErrorCodeEnum.QuantityValueNotSupported:
                    return "Quantity value is not supported";
                case ErrorCodeEnum.QuantityUnitNotSupported:
                    return "Quantity unit is not supported";
                case ErrorCodeEnum.InvalidLinkDepth:
                    return "Invalid link depth";
                case ErrorCodeEnum.PackageOrderItemNotSupported:
                    return "PackageOrderItem is not supported";
                case ErrorCodeEnum.PublishedTicketNotFound:
                    return "PublishedTicket is not found";
                case ErrorCodeEnum.PublishedPropertyIsMissing:
                    return "PublishedProperty is not found";
                case ErrorCodeEnum.NoItemFoundWithPermissionId:
                    return "No item found with the given permission id";
                case ErrorCodeEnum.NoItemFoundWithId:
                    return "No item found with the given id";
                case ErrorCodeEnum.NoItemFoundWithReservationId:
                    return "No item found with the given reservation number";
                case ErrorCodeEnum.OrderItemAlreadyCancelled:
                    return "OrderItem is already cancelled";
                case ErrorCodeEnum.TicketItemAlreadyCancelled:
                    return "TicketItem is already cancelled";
                case ErrorCodeEnum.CanceledQuantityTooHigh:
                    return "Canceled quantity is too high";
                case ErrorCodeEnum.SubItemCanNotbeCancelled:
                    return "Sub item can not be cancelled separately";
                case ErrorCodeEnum.InvalidSubQuantity:
                    return "Invalid sub-quantity for the given main quantity";
                case ErrorCodeEnum.TicketItemsAreMissing:
                    return "Ticket items list is null or empty";
                case ErrorCodeEnum.TicketConsumptionNotFound:
                    return "Ticket consumption could not be found";
                case ErrorCodeEnum.TicketItemAlreadyProduced:
                    return "Ticket already produced";
                default:
                    return "Undefined error message";
            }
        }

        /// <summary>
        /// Hides the partner's anonymous contact in confirmations by reporting its id as an empty
        /// string; any other id is returned unchanged.
        /// </summary>
        private string GetContactId(string contactId)
        {
            if (contactId == this.Session.Partner.Anonymous_ContactID.Value)
                return string.Empty;

            return contactId;
        }

        /// <summary>
        /// Blocks the identifications given in parameter.
        /// </summary>
        /// <param name="blockIdentificationCallItems">List of identifications to block.</param>
        /// <returns>List of identifications in error.</returns>
        public virtual IdentificationError[] BlockIdentifications(BlockIdentificationCallItem[] blockIdentificationCallItems)
        {
            // A fresh GUID ties together the incoming trace, the hook call and the outgoing trace
            // of this request.
            string requestId = Guid.NewGuid().ToString();

            this.Session.Flow.TraceFromVendorFlow(requestId, blockIdentificationCallItems);

            IdentificationError[] errors = BlockIdentifications_Implementation(requestId, blockIdentificationCallItems);

            // Assumes one error per failed input. For example, 5 items with 2 errors log Blocking
            // done for 3; when nothing was blocked, the info line is skipped.
            int blocked = blockIdentificationCallItems.Length - errors.Length;

            this.Session.Flow.TraceToVendorFlow(requestId, errors);

            if (errors.Length != 0)
            {
                foreach (IdentificationError error in errors)
                {
                    this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Blocking failed"
                        , error.Identification.ToString()
                        , error.ErrorMessage));
                }
            }

            // Success lines are built only at verbose level. An item counts as blocked when no
            // error carries an identification with the same text form.
            if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
            {
                foreach (BlockIdentificationCallItem item in blockIdentificationCallItems)
                {
                    if (!errors.Any(r => r.Identification.ToString() == item.Identification.ToString()))
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Identification blocked"
                            , item.Identification.ToString()));
                    }
                }
            }

            if (blocked > 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Blocking done").AppendItemCount(blocked));
            }

            return errors;
        }

        /// <summary>
        /// Blocks the permissions given in parameter.
        /// </summary>
        /// <param name="blockPermissionCallItems">List of permissions to block.</param>
        /// <returns>List of permissions in error.</returns>
        public virtual PermissionError[] BlockPermissions(BlockPermissionCallItem[] blockPermissionCallItems)
        {
            // Same flow as BlockIdentifications, keyed by permission serial number.
            string requestId = Guid.NewGuid().ToString();

            this.Session.Flow.TraceFromVendorFlow(requestId, blockPermissionCallItems);

            PermissionError[] errors = BlockPermissions_Implementation(requestId, blockPermissionCallItems);

            // For example, 4 permissions with 1 error report 3 blocked.
            int blocked = blockPermissionCallItems.Length - errors.Length;

            this.Session.Flow.TraceToVendorFlow(requestId, errors);

            if (errors.Length != 0)
            {
                foreach (PermissionError error in errors)
                {
                    this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Blocking failed"
                        , error.PermissionSerialNumber
                        , error.ErrorMessage));
                }
            }

            if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
            {
                foreach (BlockPermissionCallItem item in blockPermissionCallItems)
                {
                    // An item counts as blocked when no error carries the same serial number text.
                    if (!errors.Any(error => error.PermissionSerialNumber.ToString() == item.PermissionSerialNumber.ToString()))
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Permission blocked"
                            , item.PermissionSerialNumber));
                    }
                }
            }

            if (blocked > 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Blocking done").AppendItemCount(blocked));
            }

            return errors;
        }

        /// <summary>
        /// Registers orders and returns order confirmation.
        /// </summary>
        /// <param name="orderInformations">List of orders.</param>
        /// <returns>List of order confirmations.</returns>
        public virtual OrderConfirmation[] BookOrders(OrderInformation[] orderInformations)
        {
            // Bookings are refused outright while the catalog is being published. The exception
            // aborts the whole batch, whereas the cancellation operations return null in that
            // case.
            if (this.Session.Database.IsPublicationRunning(this.Session.Catalog))
                throw new Exception("Catalog is being published");

            List<OrderConfirmation> confirmations = new List<OrderConfirmation>();
            foreach (OrderInformation orderInfo in orderInformations)
            {
                // The lock key combines contract code and order id. BookOrderItems builds the same
                // string as request id for the booking hook. The lock is taken before BookOrder
                // looks for an already stored order with that id.
                string requestId = $"{this.Session.Catalog.ContractCode}-{orderInfo.Order.Id}";

                bool unlockNeeded = false;
                try
                {
                    this.Session.LockTransaction(requestId);
                    // Set only after the lock succeeded, so the finally block never releases a
                    // lock this iteration did not take.
                    unlockNeeded = true;

                    this.Session.Flow.TraceFromVendorFlow(requestId, orderInfo);

                    OrderConfirmation confirmation = BookOrder(orderInfo);

                    this.Session.Flow.TraceToVendorFlow(requestId, confirmation);

                    confirmations.Add(confirmation); 
                }
                catch (LockException)
                {
                    throw;
                }
                catch (Exception ex)
                {
                    throw new Exception(new MessageBuilder("Transaction failed", orderInfo.Order.ConfirmationNumber).ToString(), ex);
                }
                finally
                {
                    if (unlockNeeded)
                        this.Session.UnlockTransaction(requestId);
                } 
            }

            // An empty input array yields null rather than an empty array.
            return (confirmations.Count > 0) ? confirmations.ToArray() : null;
        }

        /// <summary>
        /// Registers an order and returns order confirmation.
        /// </summary>
        /// <param name="orderInformation">Order.</param>
        /// <returns>Order confirmation.</returns>
        private OrderConfirmation BookOrder(OrderInformation orderInformation)
        {
            // An order id that is already stored returns the stored outcome instead of booking
            // again. A repeated delivery therefore gets the same reservation numbers and errors as
            // the first one.
            Order sameOrder = this.Session.Database.RetrieveFirstOrderById(this.Session.Catalog, orderInformation.Order.Id, PersistenceDepthEnum.NODE);
            if (sameOrder != null)
            {
                this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("Transaction already booked", orderInformation.Order.Id));
                return GetAlreadyBookedOrderConfirmation(sameOrder);
            }

            // Validation runs before any contact id is generated or anything is stored, so a
            // rejected order leaves the database untouched.
            OrderError orderCheck = IsOrderValid(orderInformation);
            if (!orderCheck.SuccessfulFlag)
            {
                this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Transaction rejected", orderInformation.Order.Id, orderCheck.ErrorMessage));
                return GetRejectedOrderConfirmation(orderInformation, orderCheck);
            }

            // Collects the contact wrappers of the order, its items and its tickets; filled by
            // GetPersistOrder and consumed by PersistBooking.
            List<ContactWrapper> contactWrappers = new List<ContactWrapper>();

            Order order = GetPersistOrder(orderInformation, ref contactWrappers);

            // The booking hook runs before persistence. The results it records on the ticket items
            // are stored together with the order in the next step.
            BookOrderItems(order.Id, GetSellerId(orderInformation), order.EnumerateOrderItems());

            PersistBooking(order, contactWrappers);

            // The confirmation is read from the persist order, so it reflects exactly what was
            // stored.
            return GetOrderConfirmation(order);
        }

        /// <summary>
        /// Stores persist orders.
        /// </summary>
        /// <param name="order">Order to store.</param>
        /// <param name="contactWrappers">Contacts to store.</param>
        private void PersistBooking(Order order, List<ContactWrapper> contactWrappers)
        {
            // Stores every new or changed contact and then the order in one transaction. The first
            // failing step stops the chain, and EndTransaction receives false. After the
            // transaction has ended, a failure is raised as PersistenceException carrying
            // GlobalModule.GB.Error, so BookOrders wraps it and the batch stops.
            bool commitable = true;

            Stopwatch sw = Stopwatch.StartNew();

            this.Session.Database.BeginTransaction();

            foreach (ContactWrapper cwrapper in contactWrappers)
            {
                commitable = cwrapper.Store(this.Session.Database);
                if (!commitable)
                    break;
            }

            if (commitable)
                commitable = this.Session.Database.AddNewOrder(this.Session.Partner, this.Session.Catalog, order, false);

            this.Session.Database.EndTransaction(commitable);

            if (!commitable)
                throw new PersistenceException(GlobalModule.GB.Error);

            this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Data stored").AppendElapsed(sw));
        }

        /// <summary>
        /// Gets order confirmation from a persist order.
        /// </summary>
        /// <param name="order">Order.</param>
        /// <returns>Order confirmation.</returns>
        private OrderConfirmation GetOrderConfirmation(Order order)
        {
            // Contact ids go through GetContactId, so the anonymous contact is reported as empty.
            OrderConfirmation confirmation = new OrderConfirmation
            {
                TransactionContactID = GetContactId(order.ContactId),
                OrderID = order.Id,
                OrderItemConfirmations = order.EnumerateOrderItems().Select(oi => GetConfirmation(oi)).ToArray(),
            };

            // Only the first failed entry is logged; the confirmation itself still carries every
            // item's result.
            OrderError orderError = confirmation.EnumerateErrors().FirstOrDefault(err => !err.SuccessfulFlag);

            if (orderError == null)
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Transaction done", order.ConfirmationNumber));
            else
                this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Transaction failed", order.ConfirmationNumber, orderError.ErrorMessage));

            return confirmation;
        }

        /// <summary>
        /// Registers the order items.
        /// </summary>
        /// <param name="orderId">Order id.</param>
        /// <param name="sellerId">Seller id.</param>
        /// <param name="orderItems">List of orderItems.</param>
        private void BookOrderItems(string orderId, string sellerId, IEnumerable<AbstractOrderItem> orderItems)
        {
            // Sorts items by kind. Plain OrderItem instances are confirmed OK locally with a new
            // reservation number. Items of Custom order type get OK on every ticket without the
            // hook. The remaining TicketOrderItem instances go to the hook in one call. The
            // exact-type test for OrderItem comes first, so a Custom item that is a plain
            // OrderItem takes the first branch. An item matching none of the branches gets no
            // result here.
            List<TicketOrderItem> ticketItems = new List<TicketOrderItem>();

            foreach (AbstractOrderItem orderItem in orderItems)
            {
                if (orderItem.GetType() == typeof(OrderItem))
                {
                    SetConfirmation((OrderItem)orderItem, GetErrorInfo(ErrorCodeEnum.OK));
                }
                else if (orderItem.OrderType == EOrderType.Custom)
                {
                    SetConfirmations((TicketOrderItem)orderItem, GetErrorInfo(ErrorCodeEnum.OK));
                }
                else if (orderItem.GetType() == typeof(TicketOrderItem))
                {
                    ticketItems.Add((TicketOrderItem)orderItem);
                }
            }

            // The hook is not called when the order has no ticket items to send to it.
            if (ticketItems.Count > 0)
            { 
                string requestId = $"{this.Session.Catalog.ContractCode}-{orderId}";
                BookTicketOrderItems_Implementation(requestId, orderId, sellerId, ticketItems);
            }
        }

        /// <summary>
        /// Gets the seller id.
        /// </summary>
        /// <param name="orderInfo">Order information.</param>
        /// <returns>Seller id.</returns>
        private string GetSellerId(OrderInformation orderInfo)
        {
            // Prefers the G7B2BCODE attribute of a B2B order contact. When that attribute is
            // absent or empty, it falls back to the seller's TicketSellerID, so the result can be
            // null when there is no seller.
            string sellerId = string.Empty;
            B2BContact contact = orderInfo.Order.Contact as B2BContact;
            if (contact != null && contact.Attributes != null)
            {
                sellerId = contact.Attributes.FirstOrDefault(a => a.AttributeKey == "G7B2BCODE")?.AttributeValue;
            }
            if (string.IsNullOrEmpty(sellerId))
            {
                sellerId = orderInfo.Seller?.TicketSellerID;
            }
            return sellerId;
        }

        /// <summary>
        /// Gets the confirmation of an order item.
        /// </summary>
        /// <param name="item">Order item.</param>
        /// <returns>Order item confirmation.</returns>
        private AbstractOrderItemConfirmation GetConfirmation(AbstractOrderItem item)
        {
            // Dispatches on the exact runtime type; any other item kind becomes a null entry in
            // the confirmation array.
            if (item.GetType() == typeof(OrderItem))
                return GetConfirmation((OrderItem)item);
            else if (item.GetType() == typeof(TicketOrderItem))
                return GetConfirmation((TicketOrderItem)item);

            return null;
        }

        /// <summary>
        /// Gets the confirmation of an order item.
        /// </summary>
        /// <param name="orderItem">Order item.</param>
        /// <returns>Order item confirmation.</returns>
        private OrderItemConfirmation GetConfirmation(OrderItem orderItem)
        {
            // Success flag, code, message and reservation number are those stored on the item by
            // SetConfirmation.
            return new OrderItemConfirmation
            {
                ContactID = GetContactId(orderItem.ContactId),
                OrderItemID = orderItem.Id,
                OrderError = new OrderError(orderItem.SuccessfulFlag, orderItem.ErrorCode, orderItem.ErrorMessage),
                ReservationNumber = orderItem.ReservationNumber,
            };
        }

        /// <summary>
        /// Gets the confirmation of a ticket order item.
        /// </summary>
        /// <param name="ticketOrderItem">Ticket order item.</param>
        /// <returns>Ticket order item confirmation.</returns>
        private TicketOrderItemConfirmation GetConfirmation(TicketOrderItem ticketOrderItem)
        {
            // A ticket order item has no error of its own in the confirmation; results are
            // reported per ticket.
            return new TicketOrderItemConfirmation
            {
                ContactID = GetContactId(ticketOrderItem.ContactId),
                TicketOrderItemID = ticketOrderItem.Id,
                TicketItemConfirmations = ticketOrderItem.TicketItems.Select(t => GetConfirmation(t)).ToArray(),
            };
        }

        /// <summary>
        /// Gets the confirmation of a ticket item.
        /// </summary>
        /// <param name="ticketItem">Ticket item.</param>
        /// <returns>Ticket item confirmation.</returns>
        private TicketItemConfirmation GetConfirmation(TicketItem ticketItem)
        {
            return new TicketItemConfirmation
            {
                ContactID = GetContactId(ticketItem.ContactId),
                TicketItemID = ticketItem.Id,
                OrderError = new OrderError(ticketItem.SuccessfulFlag, ticketItem.ErrorCode, ticketItem.ErrorMessage),
                ReservationNumber = ticketItem.ReservationNumber,
            };
        }

        /// <summary>
        /// Gets the persist version of order information.
        /// </summary>
        /// <param name="orderInfo">Order information.</param>
        /// <returns>Persist order.</returns>
        private Order GetPersistOrder(OrderInformation orderInfo, ref List<ContactWrapper> contactWrappers)
        {
            // The order's own contact is wrapped first, so a person appearing later on an item or
            // ticket reuses this id. An empty CanceledId marks a normal order; PersistCancelation
            // sets it for cancelling orders.
            Order order = new Order
            {
                Id = orderInfo.Order.Id,
                PaymentTransactionCode = orderInfo.Order.PaymentTransactionCode,
                VoucherNumber = orderInfo.Order.VoucherNumber,
                ConfirmationNumber = orderInfo.Order.ConfirmationNumber,
                DeliveryMode = GetPersistDeliveryMode(orderInfo.Order),
                Date = orderInfo.Order.Date,
                ContactId = new ContactWrapper(orderInfo.Order.Contact, this.Session, ref contactWrappers).ContactId,
                CanceledId = string.Empty
            };

            // Without a seller, the ticket seller id and name keep their default values.
            if (orderInfo.Seller != null)
            {
                order.TicketSellerId = orderInfo.Seller.TicketSellerID;
                order.TicketSellerName = orderInfo.Seller.TicketSellerName;
            }

            // Attributes that GetPersistAttribute cannot convert are skipped, so they never fail
            // the booking.
            if (orderInfo.Order.Attributes != null)
            {
                foreach (GWSDTACommon.Attribute catttribute in orderInfo.Order.Attributes)
                {
                    AbstractAttribute attribute = GetPersistAttribute(catttribute);
                    if (attribute != null)
                        order.Attributes.Add(attribute);
                }
            }

            // Top-level items get multiplier 1, and each sub item's quantity is multiplied by its
            // parent's stored quantity. For example, a parent of 2 with a sub item of 3 stores 6.
            // Validation has already limited nesting to these two levels.
            foreach (GWSDTACommon.OrderItem catorderItem in orderInfo.Order.OrderItems)
            {
                AbstractOrderItem orderItem = GetPersistOrderItem(catorderItem, 1, ref contactWrappers);
                order.OrderItems.Add(orderItem);

                if (catorderItem.OrderItems != null)
                {
                    foreach (GWSDTACommon.OrderItem subCatItem in catorderItem.OrderItems)
                    {
                        orderItem.OrderItems.Add(GetPersistOrderItem(subCatItem, orderItem.Quantity, ref contactWrappers));
                    }
                }
            }

            return order;
        }

        /// <summary>
        /// Gets the persist delivery mode of an order.
        /// </summary>
        /// <param name="order">Order.</param>
        /// <returns>Delivery mode.</returns>
        private EDeliveryMode GetPersistDeliveryMode(GWSDTACommon.Order order)
        {
            // Only the two explicit modes are mapped; an unspecified mode or any other value falls
            // back to OperatorDelivered.
            if (order.DeliveryModeSpecified)
            {
                switch (order.DeliveryMode)
                {
                    case DeliveryModeEnum.SalesChannelDelivered:
                        return EDeliveryMode.SalesChannelDelivered;
                    case DeliveryModeEnum.ClientDelivered:
                        return EDeliveryMode.ClientDelivered;
                }
            }

            return EDeliveryMode.OperatorDelivered;
        }

        /// <summary>
        /// Gets the persist order item of an item.
        /// </summary>
        /// <param name="orderItem">Order item.</param>
        /// <param name="mainQuantity">Quantity.</param>
        /// <returns>Persist order item.</returns>
        private AbstractOrderItem GetPersistOrderItem(GWSDTACommon.OrderItem orderItem, int mainQuantity, ref List<ContactWrapper> contactWrappers)
        {
            // Creates the persist item by the exact runtime type of the wire item and then copies
            // the shared fields. PackageOrderItem instances were already refused by
            // IsOrderItemValid for any order that reaches this point.
            AbstractOrderItem item = null;

            if (orderItem.GetType() == typeof(GWSDTACommon.OrderItem))
            {
                item = new OrderItem();
            }
            else if (orderItem.GetType() == typeof(GWSDTACommon.TicketOrderItem))
            {
                item = new TicketOrderItem();
            }

            item.Id = orderItem.Id;
            item.ProductId = orderItem.ProductId;
            // Every item gets its own contact wrapper, which reuses an id already resolved for an
            // equal contact on this order.
            item.ContactId = new ContactWrapper(orderItem.Contact, this.Session, ref contactWrappers).ContactId;
            item.ConsumerCategoryId = orderItem.ConsumerCategoryId;
            item.PriceCategoryId = orderItem.PriceCategoryId;
            // The cast keeps the value because IsQuantityValid limited the quantity to 1 through
            // int.MaxValue.
            item.Quantity = mainQuantity * (int)orderItem.Quantity;
            item.TicketPrice = orderItem.UnitPrice.Amount;
            item.CurrencyCode = orderItem.UnitPrice.CurrencyCode.ToString();
            item.OrderType = GetPersistOrderType(orderItem.OrderType);
            // Every newly booked item starts in the Locked operation state.
            item.OperationType = EOperationType.Locked;

            if (orderItem.Attributes != null)
            {
                foreach (GWSDTACommon.Attribute catttribute in orderItem.Attributes)
                {
                    AbstractAttribute attribute = GetPersistAttribute(catttribute);
                    if (attribute != null)
                        item.Attributes.Add(attribute);
                }
            }

            // Ticket-specific fields and the ticket items are copied only for ticket order items.
            if (item.GetType() == typeof(TicketOrderItem))
            {
                GWSDTACommon.TicketOrderItem ticketOrderItem = (GWSDTACommon.TicketOrderItem)orderItem;
                TicketOrderItem ticketItem = (TicketOrderItem)item;
                ticketItem.ValidFrom = ticketOrderItem.ValidFrom;
                ticketItem.ValidFromSpecified = ticketOrderItem.ValidFromSpecified;
                ticketItem.IsDepotTicket = ticketOrderItem.IsDepotTicket;

                foreach (GWSDTACommon.TicketItem catticket in ticketOrderItem.TicketItems)
                {
                    ticketItem.TicketItems.Add(GetPersistTicketItem(catticket, ref contactWrappers));
                }
            }

            return item;
        }

        /// <summary>
        /// Gets the persist attribute of a cat item.
        /// </summary>
        /// <param name="attribute">Cat attribute.</param>
        /// <returns>Persist attribute.</returns>
        private AbstractAttribute GetPersistAttribute(GWSDTACommon.Attribute attribute)
        {
            // Maps a wire attribute to the persist attribute of the same value kind by exact
            // runtime type. A missing key, a null value or an unsupported value type is logged as
            // a warning and returns null. Every caller skips null, so one bad attribute never
            // fails an order.
            if (string.IsNullOrEmpty(attribute.Key))
            {
                this.Session.Logger.Trace(LogLevel.Warning, "Attribute key is empty");
                return null;
            }
            if (attribute.Value == null)
            {
                this.Session.Logger.Trace(LogLevel.Warning, "Attribute value is null");
                return null;
            }

            if (attribute.Value.GetType() == typeof(StringAttributeValue))
            {
                return new StringAttribute(attribute.Key, ((StringAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(ImageAttributeValue))
            {
                return new ImageAttribute(attribute.Key, ((ImageAttributeValue)attribute.Value).Value.Data);
            }
            if (attribute.Value.GetType() == typeof(IntAttributeValue))
            {
                return new IntAttribute(attribute.Key, ((IntAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(LongAttributeValue))
            {
                return new LongAttribute(attribute.Key, ((LongAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(UnsignedLongAttributeValue))
            {
                return new ULongAttribute(attribute.Key, ((UnsignedLongAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(DateAttributeValue))
            {
                return new DateAttribute(attribute.Key, ((DateAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(DateTimeAttributeValue))
            {
                return new DateTimeAttribute(attribute.Key, ((DateTimeAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(BooleanAttributeValue))
            {
                return new BooleanAttribute(attribute.Key, ((BooleanAttributeValue)attribute.Value).Value);
            }
            if (attribute.Value.GetType() == typeof(BinaryAttributeValue))
            {
                BinaryAttributeValue binaryAttribute = (BinaryAttributeValue)attribute.Value;
                // Binary values also keep the attribute type id and the MIME type.
                return new BinaryAttribute(attribute.Key, binaryAttribute.Value, attribute.AttributeTypeId, binaryAttribute.Mimetype);
            }
            if (attribute.Value.GetType() == typeof(DecimalAttributeValue))
            {
                return new DecimalAttribute(attribute.Key, ((DecimalAttributeValue)attribute.Value).Value);
            }

            this.Session.Logger.Trace(LogLevel.Warning, $"Attribute type ({attribute.Value.GetType().ToString()}) is not supported");
            return null;
        }

        /// <summary>
        /// Gets the persist ticket item of a cat ticket item.
        /// </summary>
        /// <param name="ticketItem">Cat ticket item.</param>
        /// <returns>Persist ticket item.</returns>
        private TicketItem GetPersistTicketItem(GWSDTACommon.TicketItem ticketItem, ref List<ContactWrapper> contactWrappers)
        {
            // The ticket's contact is wrapped like order and item contacts. The ticket keeps the
            // resulting id and, for a B2C contact, the photo.
            TicketItem item = new TicketItem();
            ContactWrapper wrapper = new ContactWrapper(ticketItem.Contact, this.Session, ref contactWrappers);
            item.Id = ticketItem.Id;
            item.Identification = GetPersistIdentification(ticketItem.Identifications);
            item.PermissionSerialNumber = ticketItem.PermissionSerialNumber;
            item.ContactId = wrapper.ContactId;
            item.Photo = wrapper.Photo;
            if (ticketItem.Attributes != null)
            {
                foreach (GWSDTACommon.Attribute catttribute in ticketItem.Attributes)
                {
                    AbstractAttribute attribute = GetPersistAttribute(catttribute);
                    if (attribute != null)
                        item.Attributes.Add(attribute);
                }
            }
            return item;
        }

        /// <summary>
        /// Gets the persist identification of a cat identification array.
        /// </summary>
        /// <param name="identifications">Cat identification array.</param>
        /// <returns>Persist identification.</returns>
        private AbstractIdentification GetPersistIdentification(GWSDTACommon.Identification[] identifications)
        {
            // Only the first identification is kept. A null or empty array yields no
            // identification, which is the case for tickets booked without a data carrier.
            if (identifications == null || identifications.Length == 0)
                return null;

            return GetPersistIdentification(identifications[0]);
        }

        /// <summary>
        /// Gets the persist identification of a cat identification.
        /// </summary>
        /// <param name="identification">Cat identification.</param>
        /// <returns>Persist identification.</returns>
        protected AbstractIdentification GetPersistIdentification(GWSDTACommon.Identification identification)
        {
            // Data carriers keep chip id, serial number and Luhn number. For barcodes, only
            // GCrypt2 is stored with symbology EAN128; every other symbology, EAN128 included, is
            // stored as UNMANAGED. Any other identification kind, or null, yields null.
            if (identification == null)
                return null;

            GWSDTACommon.DataCarrierDescriptor dataCarrier = identification as GWSDTACommon.DataCarrierDescriptor;
            if (dataCarrier != null)
                return new GDta.GDTAPersist.DataCarrierDescriptor(dataCarrier.ChipId, dataCarrier.SerialNumber, dataCarrier.LuhnNumber);

            GWSDTACommon.BarcodeIdentification barcode = identification as GWSDTACommon.BarcodeIdentification;
            if (barcode != null)
            {
                if (barcode.Symbology == GWSDTACommon.BarcodeSymbologyEnum.GCrypt2)
                    return new GDta.GDTAPersist.BarcodeIdentification(barcode.Identificator, GDta.GDTAPersist.BarcodeSymbologyEnum.EAN128);
                else
                    return new GDta.GDTAPersist.BarcodeIdentification(barcode.Identificator, GDta.GDTAPersist.BarcodeSymbologyEnum.UNMANAGED);
            }

            return null;
        }

        /// <summary>
        /// Gets the persist order type of a cat item order type.
        /// </summary>
        /// <param name="OrderType">Cat item order type.</param>
        /// <returns>Order type.</returns>
        private EOrderType GetPersistOrderType(OrderTypeCode OrderType)
        {
            // Unknown order type codes fall back to Ticket.
            switch (OrderType)
            {
                case OrderTypeCode.Custom:
                    return EOrderType.Custom;
                case OrderTypeCode.AdditionalRequirements:
                    return EOrderType.AdditionalRequirements;
                case OrderTypeCode.Ticket:
                    return EOrderType.Ticket;
                default:
                    return EOrderType.Ticket;
            }
        }

        /// <summary>
        /// Gets the rejected confirmation of an already booked order.
        /// </summary>
        /// <param name="order">Persist order.</param>
        /// <returns>Order confirmation.</returns>
        private OrderConfirmation GetAlreadyBookedOrderConfirmation(Order order)
        {
            // Rebuilds the confirmation from the stored order, including each item's stored
            // success flag, error and reservation number, without generating new numbers.
            OrderConfirmation confirmation = new OrderConfirmation
            {
                OrderID = order.Id,
                TransactionContactID = GetContactId(order.ContactId),
                OrderItemConfirmations = order.EnumerateOrderItems().Select(oi => GetAlreadyBookedOrderItemConfirmation(oi)).ToArray(),
            };
            return confirmation;
        }

        /// <summary>
        /// Gets the rejected confirmation of an already booked order item.
        /// </summary>
        /// <param name="orderItem">Persist order item.</param>
        /// <returns>Order item confirmation.</returns>
        private AbstractOrderItemConfirmation GetAlreadyBookedOrderItemConfirmation(AbstractOrderItem orderItem)
        {
            // Dispatches on the exact runtime type; other kinds give a null entry.
            AbstractOrderItemConfirmation confirmation = null;

            if (orderItem.GetType() == typeof(TicketOrderItem))
            {
                confirmation = GetAlreadyBookedTicketOrderItemConfirmation((TicketOrderItem)orderItem);
            }
            else if (orderItem.GetType() == typeof(OrderItem))
            {
                confirmation = GetAlreadyBookedOrderItemConfirmation((OrderItem)orderItem);
            }

            return confirmation;
        }

        /// <summary>
        /// Gets the rejected confirmation of an already booked order item.
        /// </summary>
        /// <param name="orderItem">Persist order item.</param>
        /// <returns>Order item confirmation.</returns>
        private OrderItemConfirmation GetAlreadyBookedOrderItemConfirmation(OrderItem orderItem)
        {
            return new OrderItemConfirmation
            {
                ContactID = GetContactId(orderItem.ContactId),
                OrderItemID = orderItem.Id,
                ReservationNumber = orderItem.ReservationNumber,
                OrderError = new OrderError(orderItem.SuccessfulFlag, orderItem.ErrorCode, orderItem.ErrorMessage),
            };
        }

        /// <summary>
        /// Gets the rejected confirmation of an already booked ticket order item.
        /// </summary>
        /// <param name="orderItem">Persist ticket order item.</param>
        /// <returns>Ticket order item confirmation.</returns>
        private TicketOrderItemConfirmation GetAlreadyBookedTicketOrderItemConfirmation(TicketOrderItem orderItem)
        {
            return new TicketOrderItemConfirmation
            {
                ContactID = GetContactId(orderItem.ContactId),
                TicketOrderItemID = orderItem.Id,
                TicketItemConfirmations = orderItem.TicketItems.Select(t => GetAlreadyBookedTicketItemConfirmation(t)).ToArray()
            };
        }

        /// <summary>
        /// Gets the rejected confirmation of an already booked ticket item.
        /// </summary>
        /// <param name="ticketItem">Persist ticket item.</param>
        /// <returns>Ticket item confirmation.</returns>
        private TicketItemConfirmation GetAlreadyBookedTicketItemConfirmation(TicketItem ticketItem)
        {
            return new TicketItemConfirmation
            {
                TicketItemID = ticketItem.Id,
                ContactID = GetContactId(ticketItem.ContactId),
                OrderError = new OrderError(ticketItem.SuccessfulFlag, ticketItem.ErrorCode, ticketItem.ErrorMessage),
                ReservationNumber = ticketItem.ReservationNumber,
            };
        }

        #region Order checking
        /// <summary>
        /// Checks if an order is valid : contents and constraints.
        /// </summary>
        /// <param name="orderInformation">Order information to order.</param>
        /// <returns>An error if order is not valid.</returns>
        protected virtual OrderError IsOrderValid(OrderInformation orderInformation)
        {
            // Returns the first failure found, walking the top-level items in order. For each item
            // it runs the item's own checks, then, for ticket order items, checks that the ticket
            // count equals the quantity. It then runs each sub item's checks and confirms that sub
            // items have no items of their own. An order without items returns the initial
            // success.
            OrderError orderError = new OrderError(true);

            foreach (GWSDTACommon.OrderItem orderItem in orderInformation.Order.OrderItems)
            {
                orderError = IsOrderItemValid(orderItem);
                if (!orderError.SuccessfulFlag)
                    return orderError;

                if (orderItem is GWSDTACommon.TicketOrderItem)
                {
                    GWSDTACommon.TicketOrderItem ticketOrderItem = (GWSDTACommon.TicketOrderItem)orderItem;
                    // IsOrderItemValid has just ensured that TicketItems is non-empty, so Length
                    // can be read here. For example, quantity 3 needs exactly 3 tickets. This
                    // count test is applied to top-level items only.
                    if ((int)orderItem.Quantity != ticketOrderItem.TicketItems.Length)
                        return new OrderError(false, GetErrorInfo(ErrorCodeEnum.InvalidTicketItemsCount));
                }

                if (orderItem.OrderItems != null)
                {
                    foreach (GWSDTACommon.OrderItem subItem in orderItem.OrderItems)
                    {
                        orderError = IsOrderItemValid(subItem);
                        if (!orderError.SuccessfulFlag)
                            return orderError;

                        // Nesting deeper than item and sub item is refused with InvalidLinkDepth,
                        // even for a sub item with just one child.
                        if (subItem.OrderItems != null && subItem.OrderItems.Length > 0)
                            return new OrderError(false, GetErrorInfo(ErrorCodeEnum.InvalidLinkDepth));
                    }
                }
            }
            return orderError;
        }

        /// <summary>
        /// Checks if an order item is valid : contents and constraints.
        /// </summary>
        /// <param name="orderItem">Order item information to order.</param>
        /// <returns>An error if order item is not valid.</returns>
        protected virtual OrderError IsOrderItemValid(GWSDTACommon.OrderItem orderItem)
        {
            // Package items are refused first, then the quantity range is checked, then, for
            // ticket order items, the presence and validity of every ticket.
            if (orderItem is GWSDTACommon.PackageOrderItem)
                return new OrderError(false, GetErrorInfo(ErrorCodeEnum.PackageOrderItemNotSupported));

            {
                ErrorInformation errorInfo = IsQuantityValid(orderItem.Quantity);
                if (errorInfo != null)
                    return new OrderError(false, errorInfo);
            }            

            GWSDTACommon.TicketOrderItem ticketOrderItem = orderItem as GWSDTACommon.TicketOrderItem;
            if (ticketOrderItem != null)
            {
                if (ticketOrderItem.TicketItems == null || ticketOrderItem.TicketItems.Length == 0)
                    return new OrderError(false, GetErrorInfo(ErrorCodeEnum.TicketItemsAreMissing));

                foreach (GWSDTACommon.TicketItem ticketItem in ticketOrderItem.TicketItems)
                {
                    OrderError error = IsTicketItemValid(ticketItem);
                    if (!error.SuccessfulFlag)
                        return error;
                }
            }

            return new OrderError(true);
        }

        /// <summary>
        /// Check if a quantity unit in a given range.
        /// </summary>
        /// <param name="quantity">Quantity to check.</param>
        /// <returns>An error if quantity value is out of range.</returns>
        protected virtual ErrorInformation IsQuantityValid(ulong quantity)
        {
            // Accepts 1 through int.MaxValue, so later casts of quantities to int keep their
            // value; 0 and anything larger are refused.
            if (quantity == 0 || quantity > (decimal)int.MaxValue || quantity < (decimal)int.MinValue)
                return GetErrorInfo(ErrorCodeEnum.QuantityValueNotSupported);

            return null;
        }

        /// <summary>
        /// Checks if a ticket item is valid : contents and constraints.
        /// </summary>
        /// <param name="ticketItem">Ticket item information to order.</param>
        /// <returns>An error if ticket item is not valid.</returns>
        protected virtual OrderError IsTicketItemValid(GWSDTACommon.TicketItem ticketItem)
        {
            // Tickets booked without a data carrier skip the identification checks. All other
            // tickets need exactly one identification, so two identifications are refused even
            // when both are valid.
            if (ticketItem.IsBookingWithoutDatacarrier)
                return new OrderError(true);

            if (ticketItem.Identifications == null || ticketItem.Identifications.Length != 1)
                return new OrderError(false, GetErrorInfo(ErrorCodeEnum.IdentificationNotSupported));

            return IsIdentificationValid(ticketItem.Identifications[0]);
        }

        /// <summary>
        /// Checks if an identification is valid : contents and constraints.
        /// </summary>
        /// <param name="identification">Identification information to order.</param>
        /// <returns>An error if identification is not valid.</returns>
        private OrderError IsIdentificationValid(GWSDTACommon.Identification identification)
        {
            // Barcodes are checked by symbology and data carriers pass; anything else, a null
            // identification included, is refused.
            if (identification is GWSDTACommon.BarcodeIdentification)
                return IsBarcodeSymbologyValid((GWSDTACommon.BarcodeIdentification)identification);

            if (!(identification is GWSDTACommon.DataCarrierDescriptor))
                return new OrderError(false, GetErrorInfo(ErrorCodeEnum.IdentificationNotSupported));

            return new OrderError(true);
        }

        /// <summary>
        /// Checks barcode's symbology : contents and constraints.
        /// </summary>
        /// <param name="barcodeIdentification">Identification information to order.</param>
        /// <returns>An error if symbology is not valid.</returns>
        private OrderError IsBarcodeSymbologyValid(GWSDTACommon.BarcodeIdentification barcodeIdentification)
        {
            // Only EAN128 and GCrypt2 barcodes are accepted; every other symbology gets
            // IdentificationNotSupported.
            switch (barcodeIdentification.Symbology)
            {
                case GWSDTACommon.BarcodeSymbologyEnum.EAN128:
                case GWSDTACommon.BarcodeSymbologyEnum.GCrypt2:
                    return new OrderError(true);
            }

            return new OrderError(false, GetErrorInfo(ErrorCodeEnum.IdentificationNotSupported));
        }

        /// <summary>
        /// Gets the rejection confirmation of an order.
        /// </summary>
        /// <param name="OrderInformation">Order information.</param>
        /// <param name="orderError">Error of order.</param>
        /// <returns>Order confirmation.</returns>
        private OrderConfirmation GetRejectedOrderConfirmation(OrderInformation OrderInformation, OrderError orderError)
        {
            // Every item and ticket of a rejected order carries the same order-level error, and no
            // contact id is reported.
            OrderConfirmation confirmation = new OrderConfirmation
            {
                OrderID = OrderInformation.Order.Id,
                TransactionContactID = string.Empty,
                OrderItemConfirmations = OrderInformation.Order.EnumerateOrderItems().Select(oi => GetRejectedOrderItemConfirmation(oi, orderError)).ToArray(),
            };
            return confirmation;
        }

        /// <summary>
        /// Gets the rejection confirmation of an order item.
        /// </summary>
        /// <param name="orderItem">Order item.</param>
        /// <param name="orderError">Error of order.</param>
        private AbstractOrderItemConfirmation GetRejectedOrderItemConfirmation(GWSDTACommon.OrderItem orderItem, OrderError orderError)
        {
            // For a ticket order item, the error sits only on its tickets' confirmations.
            if (orderItem is GWSDTACommon.TicketOrderItem)
            {
                GWSDTACommon.TicketOrderItem ticketOrderItem = (GWSDTACommon.TicketOrderItem)orderItem;
                TicketOrderItemConfirmation ticketConfirmation = new TicketOrderItemConfirmation
                {
                    TicketOrderItemID = ticketOrderItem.Id,
                    TicketItemConfirmations = ticketOrderItem.TicketItems.Select(t => GetRejectedTicketItemConfirmation(t, orderError)).ToArray(),
                };
                return ticketConfirmation;
            }

            // Even a rejected item receives a freshly generated reservation number.
            OrderItemConfirmation itemConfirmation = new OrderItemConfirmation
            {
                OrderItemID = orderItem.Id,
                OrderError = orderError,
                ReservationNumber = Synchronizer.GetNewReservationNumber()
            };
            return itemConfirmation;
        }

        /// <summary>
        /// Gets the rejection confirmation of a ticket item.
        /// </summary>
        /// <param name="ticketItem">Ticket item.</param>
        /// <param name="orderError">Error of order.</param>
        private TicketItemConfirmation GetRejectedTicketItemConfirmation(GWSDTACommon.TicketItem ticketItem, OrderError orderError)
        {
            TicketItemConfirmation ticketItemConfirmation = new TicketItemConfirmation
            {
                TicketItemID = ticketItem.Id,
                OrderError = orderError,
                ReservationNumber = Synchronizer.GetNewReservationNumber()
            };
            return ticketItemConfirmation;
        }
        #endregion

        #region Order item confirmation set up
        /// <summary>
        /// Sets error code an message in a persist ticket item.
        /// </summary>
        /// <param name="ticketItem">Persist ticket item.</param>
        /// <param name="errorCode">Error code.</param>
        /// <param name="errorMessage">Error message</param>
        /// <param name="acReservationNumber">AC reservation number</param>
        private void SetConfirmation(TicketItem ticketItem, int errorCode, string errorMessage, string acReservationNumber)
        {
            // All ticket overloads end here, and each call draws a new reservation number from the
            // synchronizer, so calling it twice for one ticket replaces its number. The AC
            // reservation number stored here is what CancelTicketOrderItem later requires before
            // sending a ticket to the cancellation hook.
            ticketItem.ErrorCode = errorCode;
            ticketItem.ErrorMessage = errorMessage;
            ticketItem.ACReservationNumber = acReservationNumber;
            ticketItem.ReservationNumber = Synchronizer.GetNewReservationNumber();
        }

        /// <summary>
        /// Sets error code an message in a persist ticket item.
        /// </summary>
        /// <param name="ticketItem">Persist ticket item.</param>
        /// <param name="errorInfo">Error information</param>
        /// <param name="acReservationNumber">AC reservation number</param>
        protected void SetConfirmation(TicketItem ticketItem, ErrorInformation errorInfo, string acReservationNumber)
        {
            // Lets a derived class record a hook outcome on a ticket together with the
            // access-control reservation number.
            SetConfirmation(ticketItem, errorInfo.ErrorCode, errorInfo.ErrorMessage, acReservationNumber);
        }

        /// <summary>
        /// Sets a confirmation in a persist ticket item.
        /// </summary>
        /// <param name="ticketItem">Persist ticket item.</param>
        /// <param name="confirmation">Confirmation of ticket item.</param>
        protected void SetConfirmation(TicketItem ticketItem, TicketItemConfirmation confirmation)
        {
            // Takes code and message from the confirmation's OrderError. The confirmation's
            // ReservationNumber becomes the AC reservation number, while the local reservation
            // number is generated anew.
            SetConfirmation(ticketItem, confirmation.OrderError.ErrorCode, confirmation.OrderError.ErrorMessage, confirmation.ReservationNumber);
        }

        /// <summary>
        /// Sets error code an message in a persist ticket item.
        /// </summary>
        /// <param name="ticketItem">Persist ticket item.</param>
        /// <param name="errorInfo">Error information.</param>
        protected void SetConfirmation(TicketItem ticketItem, ErrorInformation errorInfo)
        {
            // Leaves the AC reservation number empty, which keeps the ticket out of later calls to
            // the cancellation hook.
            SetConfirmation(ticketItem, errorInfo.ErrorCode, errorInfo.ErrorMessage, string.Empty);
        }

        /// <summary>
        /// Sets error code an message in a persist order item.
        /// </summary>
        /// <param name="orderItem">Persist order item.</param>
        /// <param name="errorInfo">Error information.</param>
        protected void SetConfirmation(OrderItem orderItem, ErrorInformation errorInfo)
        {
            // Plain order items get code, message and a new reservation number; they have no AC
            // reservation number.
            orderItem.ErrorCode = errorInfo.ErrorCode;
            orderItem.ErrorMessage = errorInfo.ErrorMessage;
            orderItem.ReservationNumber = Synchronizer.GetNewReservationNumber();
        }

        /// <summary>
        /// Sets an error code and message in all tickets of a persist ticket order item.
        /// </summary>
        /// <param name="ticketOrderItem">Ticket item.</param>
        /// <param name="errorInfo">Error information.</param>
        protected void SetConfirmations(TicketOrderItem ticketOrderItem, ErrorInformation errorInfo)
        {
            // Applies one result to every ticket of the item, as BookOrderItems does for Custom
            // items.
            foreach (TicketItem ticketItem in ticketOrderItem.TicketItems)
            {
                SetConfirmation(ticketItem, errorInfo);
            }            
        }
        #endregion

        /// <summary>
        /// Cancels order items.
        /// </summary>
        /// <param name="itemIdentifiers">List of order/ticket identifications.</param>
        /// <returns>List of errors.</returns>
        public virtual CancelationError[] CancelItems(ItemIdentifier[] itemIdentifiers)
        {
            // Cancels plain order items one by one, each under a lock on its order item id.
            // Returns null while a publication runs, an empty array when everything succeeded, and
            // otherwise one error per failed item. An item whose lock cannot be taken is only
            // logged and appears neither as a success nor as an error.
            List<CancelationError> cancelationErrors = new List<CancelationError>();

            int canceled = 0;

            if (this.Session.Database.IsPublicationRunning(this.Session.Catalog))
            {
                this.Session.Logger.Trace(LogLevel.Warning, "Catalog is being published, cancelations are postponed");
                return null;
            }

            foreach (ItemIdentifier itemIdentifier in itemIdentifiers)
            {
                bool unlockNeeded = false;

                try
                {
                    this.Session.LockTransaction(itemIdentifier.OrderItemID);
                    unlockNeeded = true;

                    // The whole identifier array is traced under each item's id.
                    this.Session.Flow.TraceFromVendorFlow(itemIdentifier.OrderItemID, itemIdentifiers);

                    CancelationError cancelationError = CancelItem(itemIdentifier);

                    this.Session.Flow.TraceToVendorFlow(itemIdentifier.OrderItemID, cancelationError);

                    // A null result from CancelItem means success, including a sub item accepted
                    // with nothing done.
                    if (cancelationError == null)
                    {
                        ++canceled;
                        this.Session.Logger.Trace(LogLevel.Verbose, $"Cancellation done (reservation={itemIdentifier.ReservationNumber})");
                    }
                    else
                    {
                        this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Cancellation failed", cancelationError.ItemId, cancelationError.ErrorMessage));
                        cancelationErrors.Add(cancelationError);
                    }
                }
                catch (LockException ex)
                {
                    this.Session.Logger.Trace(LogLevel.Warning, ex.Message);
                    continue;
                }
                catch (Exception ex)
                {
                    this.Session.Logger.TraceException(LogLevel.Error, ex);
                    cancelationErrors.Add(GetRejectedCancelation(itemIdentifier, GetErrorInfo(ErrorCodeEnum.UndefinedError)));
                    continue;
                }
                finally
                {
                    if (unlockNeeded)
                        this.Session.UnlockTransaction(itemIdentifier.OrderItemID);
                }
            }

            if (canceled > 0)
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Cancellations done").AppendItemCount(canceled));

            return cancelationErrors.ToArray();
        }

        /// <summary>
        /// Cancels an item.
        /// </summary>
        /// <param name="itemIdentifier">Item identification.</param>
        /// <returns>Errors.</returns>
        private CancelationError CancelItem(ItemIdentifier itemIdentifier)
        {
            // Returns null on success. Checks run in order: quantity range, lookup of item and
            // order, sub item, reservation number, remaining quantity. Sub items are then scaled
            // down while the main item still holds its booked quantity, and everything is stored
            // as one cancelling order.
            OrderItem originalOrderItem = null;
            Order originalOrder = null;
            CancelationError error = null;

            ErrorInformation errorInfo = IsQuantityValid(itemIdentifier.Quantity);
            if (errorInfo != null)
                return GetRejectedCancelation(itemIdentifier, errorInfo);

            // Only plain order items are found here, because GetOriginalData casts the loaded item
            // to OrderItem.
            if (!GetOriginalData(itemIdentifier, ref originalOrder, ref originalOrderItem))
                return GetRejectedCancelation(itemIdentifier, GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId, itemIdentifier.OrderItemID));

            // A sub item is accepted with nothing changed; sub items are cancelled through their
            // main item by CancelSubItems.
            if (originalOrderItem.IsSubItem)
                return null;

            // The caller must quote the reservation number issued at booking; a mismatch is
            // refused with the quoted number in the message.
            if (originalOrderItem.ReservationNumber != itemIdentifier.ReservationNumber)
                return GetRejectedCancelation(itemIdentifier, GetErrorInfo(ErrorCodeEnum.NoItemFoundWithReservationId, itemIdentifier.ReservationNumber));

            if (!CancelOrderItem(originalOrderItem, (int)itemIdentifier.Quantity, ref error))
                return error;

            CancelSubItems(originalOrderItem, (int)itemIdentifier.Quantity);

            // From here on the item's Quantity is the cancelled amount: the cancellation item and
            // UpdateOriginalCancelationData read it.
            originalOrderItem.Quantity = (int)itemIdentifier.Quantity;

            PersistCancelation(originalOrder, originalOrderItem);

            return null;
        }

        /// <summary>
        /// Cancels the order item data.
        /// </summary>
        /// <param name="orderItem">Order item to cancel.</param>
        /// <param name="canceledQuantity">Quantity to cancel.</param>
        /// <param name="err">Cancel error.</param>
        /// <returns>if cancellation succeeded.</returns>
        private bool CancelOrderItem(OrderItem orderItem, int canceledQuantity, ref CancelationError err)
        {
            // Allows a partial cancellation only up to what is left. For example, with 5 booked
            // and 2 already cancelled, asking for 4 fails because 4 > 3, while 3 succeeds. An item
            // flagged IsCanceled is refused before the quantity test.
            if (orderItem.IsCanceled)
            {
                err = GetRejectedCancelation(orderItem, GetErrorInfo(ErrorCodeEnum.OrderItemAlreadyCancelled));
                return false;
            }

            if (canceledQuantity > orderItem.Quantity - orderItem.CanceledQuantity)
            {
                err = GetRejectedCancelation(orderItem, GetErrorInfo(ErrorCodeEnum.CanceledQuantityTooHigh));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Gets the original data for cancelation of an item: found order and order item.
        /// </summary>
        /// <param name="itemIdentifier">Item identifier.</param>
        /// <param name="order">Original order to find.</param>
        /// <param name="orderItem">Original order item to find.</param>
        private bool GetOriginalData(ItemIdentifier itemIdentifier, ref Order order, ref OrderItem orderItem)
        {
            // Any loaded item that is not an OrderItem counts as not found. The order is then
            // loaded as a full tree.
            orderItem = this.Session.Database.RetrieveOrderItem(this.Session.Partner, itemIdentifier.OrderItemID, PersistenceDepthEnum.NODE) as OrderItem;

            bool ok = (orderItem != null);

            if (ok)
            {
                order = this.Session.Database.RetrieveOrderOfItem(this.Session.Catalog, orderItem, PersistenceDepthEnum.TREE);
                ok = (order != null);
            }

            return ok;
        }

        /// <summary>
        /// Gets a rejected cancelation with an order item.
        /// </summary>
        /// <param name="orderItem">Order item</param>
        /// <param name="errInfo">Error information.</param>
        /// <returns>Cancelation error.</returns>
        private CancelationError GetRejectedCancelation(OrderItem orderItem, ErrorInformation errInfo)
        {
            // Uses the stored item's id and reservation number.
            return new CancelationError(orderItem.Id, orderItem.ReservationNumber, errInfo);
        }

        /// <summary>
        /// Gets a rejected cancelation with a ticket item.
        /// </summary>
        /// <param name="ticketItem">Ticket item.</param>
        /// <param name="errInfo">Error information.</param>
        /// <returns>Cancelation error.</returns>
        private CancelationError GetRejectedCancelation(TicketItem ticketItem, ErrorInformation errInfo)
        {
            // Uses the stored ticket's id and reservation number, as for produced tickets in
            // CancelTicketOrderItem.
            return new CancelationError(ticketItem.Id, ticketItem.ReservationNumber, errInfo);
        }

        /// <summary>
        /// Gets a rejected cancelation with an item identifier.
        /// </summary>
        /// <param name="itemIdentifier">Item indentifier.</param>
        /// <param name="errInfo">Error information.</param>
        /// <returns>Cancelation error.</returns>
        private CancelationError GetRejectedCancelation(ItemIdentifier itemIdentifier, ErrorInformation errInfo)
        {
            // Uses the id and reservation number the caller sent, for cases where no stored item
            // can be relied on.
            return new CancelationError(itemIdentifier.OrderItemID, itemIdentifier.ReservationNumber, errInfo);
        }

        /// <summary>
        /// Cancels ticket items.
        /// </summary>
        /// <param name="ticketItemIdentifiers">List of ticket identifications per ticket order item.</param>
        /// <returns>List of errors.</returns>
        public virtual CancelationError[] CancelTicketItems(TicketItemIdentifier[] ticketItemIdentifiers)
        {
            // Same pattern as CancelItems, keyed by ticket order item id. A ticket order item
            // counts once in the success tally when it yields no error, however many tickets it
            // covered. On an unexpected failure, every requested ticket gets an UndefinedError
            // entry.
            List<CancelationError> cancelationErrors = new List<CancelationError>();
            int canceled = 0;

            if (this.Session.Database.IsPublicationRunning(this.Session.Catalog))
            {
                this.Session.Logger.Trace(LogLevel.Warning, "Catalog is being published, cancelations are postponed");
                return null;
            }

            foreach (TicketItemIdentifier ticketItemIdentifier in ticketItemIdentifiers)
            {
                bool unlockNeeded = false;

                try
                {
                    this.Session.LockTransaction(ticketItemIdentifier.TicketOrderItemID);
                    unlockNeeded = true;

                    // The whole identifier array is traced under each ticket order item's id.
                    this.Session.Flow.TraceFromVendorFlow(ticketItemIdentifier.TicketOrderItemID, ticketItemIdentifiers);

                    CancelationError[] tickCancelationErrors = CancelTicketItemIdentifier(ticketItemIdentifier);

                    this.Session.Flow.TraceToVendorFlow(ticketItemIdentifier.TicketOrderItemID, tickCancelationErrors);

                    if (tickCancelationErrors == null || tickCancelationErrors.Length == 0)
                    {
                        ++canceled;
                        if ((this.Session.Logger.IsValidLevel(LogLevel.Verbose)) && (ticketItemIdentifier.TicketItems != null))
                        {
                            foreach (TicketIdentifier ticketIdentifier in ticketItemIdentifier.TicketItems)
                            {
                                this.Session.Logger.Trace(LogLevel.Verbose, $"Cancellation done (reservation={ticketIdentifier.ReservationNumber})");
                            }
                        }
                    }
                    else
                    {
                        cancelationErrors.AddRange(tickCancelationErrors);

                        foreach (CancelationError cancelationError in tickCancelationErrors)
                        {
                            this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Cancellation failed", cancelationError.ItemId, cancelationError.ErrorMessage));
                        }
                    }
                }
                catch (LockException ex)
                {
                    this.Session.Logger.Trace(LogLevel.Warning, ex.Message);
                    continue;
                }
                catch (Exception ex)
                {
                    this.Session.Logger.TraceException(LogLevel.Error, ex);
                    cancelationErrors.AddRange(GetRejectedCancelations(ticketItemIdentifier, GetErrorInfo(ErrorCodeEnum.UndefinedError)));
                    continue;
                }
                finally
                {
                    if (unlockNeeded)
                        this.Session.UnlockTransaction(ticketItemIdentifier.TicketOrderItemID);
                }
            }

            if (canceled > 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Cancellations done").AppendItemCount(canceled));
            }

            return cancelationErrors.ToArray();
        }

        /// <summary>
        /// Cancels ticket items.
        /// </summary>
        /// <param name="ticketItemIdentifier">Ticket identification.</param>
        /// <returns>List of errors.</returns>
        private CancelationError[] CancelTicketItemIdentifier(TicketItemIdentifier ticketItemIdentifier)
        {
            // GetOriginalData narrows the stored item's ticket list to the requested tickets that
            // are not yet cancelled. A sub item, or an empty list after narrowing, is treated as
            // success with nothing done. Otherwise the hook cancels what it can, sub items are
            // scaled by the number of requested tickets, and the cancellation is stored only if at
            // least one ticket has no error.
            List<CancelationError> errors = new List<CancelationError>();
            TicketOrderItem originalTicketOrderItem = null;
            Order originalOrder = null;

            if (!GetOriginalData(ticketItemIdentifier, ref originalOrder, ref originalTicketOrderItem))
                return GetRejectedCancelations(ticketItemIdentifier, GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId, ticketItemIdentifier.TicketOrderItemID));

            if (originalTicketOrderItem.IsSubItem)
                return null;

            if (originalTicketOrderItem.TicketItems.Count == 0)
            {
                this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("TicketItems are already canceled", originalTicketOrderItem.Id));
                return null;
            }

            errors.AddRange(CancelTicketOrderItem(originalTicketOrderItem));

            // The count passed is the number of requested tickets, including any that
            // GetOriginalData dropped as already cancelled or unknown. Sub-item failures are
            // logged inside CancelSubItems.
            CancelSubItems(originalTicketOrderItem, ticketItemIdentifier.TicketItems.Length);

            // Errors are per ticket, so fewer errors than tickets means at least one ticket
            // succeeded. Failed tickets are removed before storing. Tickets that
            // CancelTicketOrderItem skipped without error, such as ones without an AC reservation
            // number, stay in the list and are recorded as cancelled.
            if (errors.Count < originalTicketOrderItem.TicketItems.Count)
            {
                Dictionary<string, CancelationError> tmperror = new Dictionary<string, CancelationError>();
                foreach (CancelationError error in errors)
                {
                    // A duplicate ItemId among the errors makes Add throw, which CancelTicketItems
                    // reports as UndefinedError for every requested ticket.
                    tmperror.Add(error.ItemId, error);
                }

                foreach (TicketItem item in originalTicketOrderItem.TicketItems.ToArray())
                {
                    if (tmperror.ContainsKey(item.Id))
                        originalTicketOrderItem.TicketItems.Remove(item);
                }

                PersistCancelation(originalOrder, originalTicketOrderItem);
            }

            return errors.ToArray();
        }

        /// <summary>
        /// Cancels a ticket order item.
        /// </summary>
        /// <param name="originalTicketOrderItem">Ticket order item to cancel.</param>
        /// <returns>List of errors.</returns>
        private CancelationError[] CancelTicketOrderItem(TicketOrderItem originalTicketOrderItem)
        {
            // Works on a clone, so the original's ticket list stays intact for the caller. Tickets
            // already cancelled are only logged, and produced tickets give
            // TicketItemAlreadyProduced. Tickets with identification, an AC reservation number and
            // a successful booking go to the hook; the rest are skipped without an error. When no
            // ticket is eligible, the hook is not called.
            TicketOrderItem cancelableTicketOrderItem = (TicketOrderItem)originalTicketOrderItem.Clone();
            List<CancelationError> errors = new List<CancelationError>();
            Dictionary<string, TicketItem> tickets = new Dictionary<string, TicketItem>();

            cancelableTicketOrderItem.TicketItems.Clear();

            foreach (TicketItem ticket in originalTicketOrderItem.TicketItems)
            {
                if (ticket.IsCanceled)
                {
                    this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("TicketItem is already canceled", ticket.Id));
                }
                else if (ticket.IntegrationStatus == EIntegrationStatus.EProduced)
                {
                    errors.Add(GetRejectedCancelation(ticket, GetErrorInfo(ErrorCodeEnum.TicketItemAlreadyProduced)));
                    this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("TicketItem is already produced (Gescom)", ticket.Id));
                }
                else if (!ticket.IsBookingWithoutIdentification && !string.IsNullOrEmpty(ticket.ACReservationNumber) && ticket.SuccessfulFlag)
                {
                    cancelableTicketOrderItem.TicketItems.Add(ticket);
                    tickets.Add(ticket.Id, ticket);
                }
            }

            if (cancelableTicketOrderItem.TicketItems.Count == 0)
            {
                return errors.ToArray();
            }

            // The item id doubles as request id for the hook.
            CancelationError[] tmperrors = CancelTicketOrderItem_Implementation(cancelableTicketOrderItem.Id, cancelableTicketOrderItem);

            // A null result means no ticket failed. Hook errors are kept only for tickets that
            // were sent, and they are rebuilt with the stored ticket id and reservation number.
            if (tmperrors != null)
            {
                foreach (CancelationError error in tmperrors)
                {
                    if (tickets.ContainsKey(error.ItemId))
                    {
                        TicketItem ticket = tickets[error.ItemId];
                        errors.Add(new CancelationError(ticket.Id, ticket.ReservationNumber, error.ErrorCode, error.ErrorMessage));
                    }
                }
            }

            return errors.ToArray();
        }

        /// <summary>
        /// Gets the original data for cancelation of a ticket item: found order and order item.
        /// </summary>
        /// <param name="ticketItemIdentifier">Ticket item identifier.</param>
        /// <param name="order">Original order to find.</param>
        /// <param name="ticketOrderItem">Original ticket order item to find.</param>
        private bool GetOriginalData(TicketItemIdentifier ticketItemIdentifier, ref Order order, ref TicketOrderItem ticketOrderItem)
        {
            // Besides loading the item and its order, this replaces the loaded item's ticket list
            // with the requested tickets that are not cancelled, so every later step sees only
            // those. Requested ids that do not exist are ignored, and a ticket id given twice
            // makes the dictionary Add throw.
            ticketOrderItem = this.Session.Database.RetrieveOrderItem(this.Session.Partner, ticketItemIdentifier.TicketOrderItemID, PersistenceDepthEnum.NODE) as TicketOrderItem;
            if (ticketOrderItem == null)
                return false;

            order = this.Session.Database.RetrieveOrderOfItem(this.Session.Catalog, ticketOrderItem, PersistenceDepthEnum.TREE);
            if (order == null)
                return false;

            Dictionary<string, TicketIdentifier> tmpidentifiers = new Dictionary<string, TicketIdentifier>();
            foreach (TicketIdentifier id in ticketItemIdentifier.TicketItems)
            {
                tmpidentifiers.Add(id.TicketItemID, id);
            }

            List<TicketItem> tickets = new List<TicketItem>();
            foreach (TicketItem ticket in ticketOrderItem.TicketItems)
            {
                if (!ticket.IsCanceled && tmpidentifiers.ContainsKey(ticket.Id))
                {
                    tickets.Add(ticket);
                }
            }

            ticketOrderItem.TicketItems.Clear();
            ticketOrderItem.TicketItems.AddRange(tickets);

            return true;
        }

        /// <summary>
        /// Cancels sub items of an order or ticket item.
        /// </summary>
        /// <param name="mainItem">Order/ticket item to cancel sub item of.</param>
        /// <param name="canceledQuantity">Quantity of canceled item.</param>
        /// <returns>List of errors.</returns>
        private CancelationError[] CancelSubItems(AbstractOrderItem mainItem, int canceledQuantity)
        {
            // Cancels the matching share of each sub item of a main item and returns the errors,
            // which are also logged as warnings. For example, a sub item of 6 under a main item of
            // 2, cancelling 1, gives 1 × round(3) = 3. With main 4 and sub 6, the ratio 1.5 is
            // rounded to even, 2, so cancelling 1 takes 2.
            List<CancelationError> errors = new List<CancelationError>();

            foreach (AbstractOrderItem subItem in mainItem.OrderItems)
            {
                // The per-unit ratio of sub-item to main item is rounded to a whole number and
                // scaled by the cancelled quantity. mainItem.Quantity is still the booked quantity
                // here.
                int quantity = canceledQuantity * (int)(Math.Round((decimal)subItem.Quantity / mainItem.Quantity));

                OrderItem orderItem = subItem as OrderItem;

                if (orderItem != null)
                {
                    CancelationError error = null;
                    // A plain sub item takes the scaled quantity as its Quantity only when the
                    // check passes; UpdateOriginalCancelationData later writes that value.
                    if (!CancelOrderItem(orderItem, quantity, ref error))
                        errors.Add(error);
                    else
                        orderItem.Quantity = quantity;
                }
                else if (subItem is TicketOrderItem)
                {
                    // Ticket sub items: up to the scaled count of uncancelled tickets are taken
                    // from a clone, in list order, and sent through CancelTicketOrderItem. For
                    // example, a count of 2 over [cancelled, A, B, C] picks A and B.
                    TicketOrderItem ticketOrderItem = (TicketOrderItem)subItem.Clone();
                    List<TicketItem> tickets = new List<TicketItem>();
                    foreach (TicketItem ticket in ticketOrderItem.TicketItems)
                    {
                        if (!ticket.IsCanceled)
                        {
                            tickets.Add(ticket);
                            if (tickets.Count == quantity)
                                break;
                        }
                    }

                    ticketOrderItem.TicketItems.Clear();
                    ticketOrderItem.TicketItems.AddRange(tickets);

                    // Finding fewer tickets than the scaled count is only a warning; the tickets
                    // that were found are still processed.
                    if (tickets.Count < quantity)
                    {
                        this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("Not enough cancelable additionnal ticket items can be found"
                            , $"value={tickets.Count}"
                            , $"expected={quantity}"));
                    }

                    errors.AddRange(CancelTicketOrderItem(ticketOrderItem));
                }
            }

            foreach (CancelationError error in errors)
            {
                this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder("Cancellation of sub item failed", error.ItemId, error.ErrorMessage));
            }

            return errors.ToArray();
        }

        /// <summary>
        /// Persists the canceled data.
        /// </summary>
        /// <param name="originalOrder">Original order.</param>
        /// <param name="originalOrderItem">Original order item.</param>
        private void PersistCancelation(Order originalOrder, AbstractOrderItem originalOrderItem)
        {
            // Records a cancellation as a new order. It is a clone of the original with a fresh
            // GUID id, CanceledId pointing to the original, the current local time, and a single
            // item built by CreateCancelationItem with the OK code. In the same transaction the
            // original item and each of its sub items are updated. The first failure ends the
            // transaction uncommitted and raises PersistenceException.
            bool commitable;

            Stopwatch sw = Stopwatch.StartNew();

            this.Session.Database.BeginTransaction();

            Order newOrder = originalOrder.Clone();

            ErrorInformation errorInfo = GetErrorInfo(ErrorCodeEnum.OK);

            newOrder.Id = System.Guid.NewGuid().ToString();
            newOrder.CanceledId = originalOrder.Id;
            newOrder.Date = System.DateTime.Now;
            newOrder.OrderItems.Clear();
            newOrder.OrderItems.Add(originalOrderItem.CreateCancelationItem(errorInfo.ErrorCode, errorInfo.ErrorMessage));

            commitable = this.Session.Database.AddNewOrder(this.Session.Partner, this.Session.Catalog, newOrder, false);

            if (commitable)
                commitable = UpdateOriginalCancelationData(originalOrderItem);

            if (commitable)
            {
                foreach (AbstractOrderItem subItem in originalOrderItem.OrderItems)
                {
                    commitable = UpdateOriginalCancelationData(subItem);
                    if (!commitable)
                        break;
                }
            }

            this.Session.Database.EndTransaction(commitable);

            if (!commitable)
                throw new PersistenceException(GlobalModule.GB.Error);

            this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Data stored").AppendElapsed(sw));
        }

        /// <summary>
        /// Updates the original order or ticket item in DTA with cancellation data.
        /// </summary>
        /// <param name="originalOrderItem">Original order or ticket item.</param>
        private bool UpdateOriginalCancelationData(AbstractOrderItem originalOrderItem)
        {
            // Plain items record their current Quantity as the cancelled amount. Ticket order
            // items mark each ticket in their current ticket list. Any other item kind counts as
            // success.
            OrderItem orderItem = originalOrderItem as OrderItem;
            if (orderItem != null)
            {
                // The quantity written here is the item's Quantity, which CancelItem and
                // CancelSubItems have set to the cancelled amount.
                if (!this.Session.Database.UpdateOrderItemCancelationData(this.Session.Partner, orderItem.Id, orderItem.Quantity, false))
                    return false;
            }

            TicketOrderItem ticketOrderItem = originalOrderItem as TicketOrderItem;
            if (ticketOrderItem != null)
            {
                foreach (TicketItem ticketItem in ticketOrderItem.TicketItems)
                {
                    if (!this.Session.Database.UpdateTicketItemCancelationData(this.Session.Partner, ticketItem.Id, false))
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Gets a rejected cancelations with a ticket item identifier.
        /// </summary>
        /// <param name="ticketItemIdentifier">Ticket item indentifier.</param>
        /// <param name="errInfo">Error information.</param>
        /// <returns>Cancelation error.</returns>
        private CancelationError[] GetRejectedCancelations(TicketItemIdentifier ticketItemIdentifier, ErrorInformation errInfo)
        { 
            // Builds one error per ticket the caller named, from the caller's ids and reservation
            // numbers, since the stored item may not have been found.
            List<CancelationError> cancelations = new List<CancelationError>();
            foreach (TicketIdentifier tikcetIdentifier in ticketItemIdentifier.TicketItems)
            {
                cancelations.Add(new CancelationError(tikcetIdentifier.TicketItemID, tikcetIdentifier.ReservationNumber, errInfo));
            }
            return cancelations.ToArray();
        }

        /// <summary>
        /// Checks online status.
        /// </summary>
        /// <returns>Access location status.</returns>
        public virtual AccessLocationItem[] CheckOnlineStatus()
        {
            // Only the response is traced. All locations online logs an info line, none online
            // logs a warning, and a mix logs a plain status line. An empty array counts as all
            // online because 0 equals its length.
            string requestId = Guid.NewGuid().ToString();
            AccessLocationItem[] item = CheckOnlineStatus_Implementation(requestId);
            this.Session.Flow.TraceToVendorFlow(requestId, item);

            int onlines = 0;
            foreach (AccessLocationItem i in item)
            {
                if (i.SystemOnlineFlag)
                    ++onlines;
            }

            if (onlines == item.Length)
                this.Session.Logger.Trace(LogLevel.Info, "Status sent, system is online");
            else if (onlines == 0)
                this.Session.Logger.Trace(LogLevel.Warning, "Status sent, system is offline");
            else
                this.Session.Logger.Trace(LogLevel.Info, "Status sent");

            return item;
        }

        /// <summary>
        /// Checks tickets status.
        /// </summary>
        /// <param name="consumptionIdentifierList">Identifiers.</param>
        /// <returns>List of permission status.</returns>
        public virtual ConsumptionItem[] CheckOrderConsumptionStatus(ConsumptionIdentifier[] consumptionIdentifierList)
        {
            // Resolves each requested ticket locally and asks the hook only about tickets with an
            // access-control reservation, held either by the ticket itself or by its main
            // identifier. identifiers holds one entry per distinct queried ticket, correspondant
            // maps each requested ticket id to the id actually queried, and cacheIdentifiers lists
            // the requested tickets waiting for a hook answer. Results come in two groups: locally
            // resolved tickets in input order, followed by hook-resolved ones.
            List<ConsumptionItem> consumptionItems = new List<ConsumptionItem>();
            string requestId = Guid.NewGuid().ToString();

            Dictionary<string, GDta.GDTAPersist.ConsumptionIdentifier> identifiers = new Dictionary<string, GDta.GDTAPersist.ConsumptionIdentifier>();
            List<GDta.GDTAPersist.ConsumptionIdentifier> cacheIdentifiers = new List<GDta.GDTAPersist.ConsumptionIdentifier>();
            Dictionary<string, string> correspondant = new Dictionary<string, string>();

            this.Session.Flow.TraceFromVendorFlow(requestId, consumptionIdentifierList);

            foreach (ConsumptionIdentifier item in consumptionIdentifierList)
            {
                GDta.GDTAPersist.ConsumptionIdentifier identifier = this.Session.Database.RetrieveConsumptionIdentifier(this.Session.Partner, item.TicketItemId);

                // Unknown ticket ids are answered OFF, and a wrong reservation id is answered
                // WRONGPARAMETER.
                if (identifier == null)
                {
                    this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder(GetErrorInfo(ErrorCodeEnum.NoItemFoundWithId).ErrorMessage, item.TicketItemId));
                    consumptionItems.Add(new ConsumptionItem(item.TicketItemId, item.ReservationId, PermissionStatusEnum.OFF));
                }
                else if (identifier.ReservationId != item.ReservationId)
                {
                    this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder(GetErrorInfo(ErrorCodeEnum.NoItemFoundWithReservationId).ErrorMessage, item.ReservationId));
                    consumptionItems.Add(new ConsumptionItem(item.TicketItemId, item.ReservationId, PermissionStatusEnum.WRONGPARAMETER));
                }
                else if (!string.IsNullOrEmpty(identifier.ACReservationId))   //nominal ticket
                {
                    // A nominal ticket is queried under its own id.
                    correspondant[identifier.TicketItemId] = identifier.TicketItemId;
                    identifiers[identifier.TicketItemId] = identifier;
                    cacheIdentifiers.Add(identifier);
                }
                else if (identifier.IntegrationStatus == EIntegrationStatus.EProduced && identifier.MainIdentifier != null && !string.IsNullOrEmpty(identifier.MainIdentifier.ACReservationId))  //quota ticket
                {
                    // A produced quota ticket is queried through its main identifier. For example,
                    // nominal T1 plus quota tickets T2 and T3 sharing main M give identifiers {T1,
                    // M} and one hook call, and T2 and T3 both take M's permission.
                    correspondant[identifier.TicketItemId] = identifier.MainIdentifier.TicketItemId;
                    identifiers[identifier.MainIdentifier.TicketItemId] = identifier.MainIdentifier;
                    cacheIdentifiers.Add(identifier);
                }
                else
                {
                    // Tickets without any access-control reservation get a status from their
                    // integration state alone.
                    consumptionItems.Add(GetNotControlledConsumptionStatus(identifier));
                }
            }

            if (identifiers.Count > 0)
            {
                List<GDta.GDTAPersist.ConsumptionIdentifier> identifierList = new List<GDta.GDTAPersist.ConsumptionIdentifier>(identifiers.Values);
                ConsumptionItem[] tmpConsumptionItems = CheckIdentifiersConsumptionStatus_Implementation(requestId, identifierList);

                Dictionary<string, ConsumptionItem> dict = new Dictionary<string, ConsumptionItem>();
                if (tmpConsumptionItems != null)
                {
                    foreach (ConsumptionItem item in tmpConsumptionItems)
                    {
                        // Hook answers are keyed by TicketItemId; a repeated id keeps the last
                        // answer.
                        dict[item.TicketItemId] = item;
                    }
                }

                foreach (GDta.GDTAPersist.ConsumptionIdentifier identifier in cacheIdentifiers)
                {
                    if (dict.ContainsKey(correspondant[identifier.TicketItemId]))
                    {
                        consumptionItems.Add(new ConsumptionItem(identifier.TicketItemId
                            , identifier.ReservationId
                            , dict[correspondant[identifier.TicketItemId]].Permission));
                    }
                    else
                    {
                        // A queried ticket the hook did not answer is reported OFF with a warning
                        // naming the id that was queried.
                        this.Session.Logger.Trace(LogLevel.Warning, new MessageBuilder(GetErrorInfo(ErrorCodeEnum.TicketConsumptionNotFound).ErrorMessage, correspondant[identifier.TicketItemId]));
                        consumptionItems.Add(new ConsumptionItem(identifier.TicketItemId, identifier.ReservationId, PermissionStatusEnum.OFF));
                    }
                }
            }

            if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
            {
                foreach (ConsumptionIdentifier item in consumptionIdentifierList)
                {
                    // Verbose lines match results by reservation id and take the first match.
                    ConsumptionItem consumptionItem = consumptionItems.FirstOrDefault(r => r.ReservationId == item.ReservationId);
                    if (consumptionItem != null)
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, $"Status retrieved (permission={item.PermissionSerialNumber}, value={consumptionItem.Permission})");
                    }
                }
            }

            this.Session.Flow.TraceToVendorFlow(requestId, consumptionItems);

            this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Status sent").AppendItemCount(consumptionItems.Count));

            return consumptionItems.ToArray();
        }

        /// <summary>
        /// Registered and produced tickets without an access-control reservation report OFF;
        /// cancelled tickets and any other state report WRONGPARAMETER.
        /// </summary>
        private ConsumptionItem GetNotControlledConsumptionStatus(GDta.GDTAPersist.ConsumptionIdentifier identifier)
        {
            switch (identifier.IntegrationStatus)
            {
                case EIntegrationStatus.ERegistered:
                    return new ConsumptionItem(identifier.TicketItemId, identifier.ReservationId, PermissionStatusEnum.OFF); 
                case EIntegrationStatus.ECanceled:
                    return new ConsumptionItem(identifier.TicketItemId, identifier.ReservationId, PermissionStatusEnum.WRONGPARAMETER); 
                case EIntegrationStatus.EProduced:
                    return new ConsumptionItem(identifier.TicketItemId, identifier.ReservationId, PermissionStatusEnum.OFF);
                default:
                    return new ConsumptionItem(identifier.TicketItemId, identifier.ReservationId, PermissionStatusEnum.WRONGPARAMETER);
            }
        }

        /// <summary>
        /// Gets contractor data.
        /// </summary>
        /// <returns>Contractor data.</returns>
        public virtual Contractor GetContractorData()
        {
            // The contractor is kept as XML in the database and deserialized on every call. A
            // missing or empty document raises an exception instead of returning null.
            string contractorData = this.Session.Database.RetrieveContractorData(this.Session.Catalog);
            if (string.IsNullOrEmpty(contractorData))
                throw new Exception("Contractor not found");

            Contractor contractor;
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(Contractor));
            using (StringReader reader = new StringReader(contractorData))
            {
                contractor = (Contractor)xmlSerializer.Deserialize(reader);
            }

            this.Session.Logger.Trace(LogLevel.Info, "Contractor sent");
            return contractor;
        }

        /// <summary>
        /// Gets details about a permission.
        /// </summary>
        /// <param name="permissionSerialNumber">Permission serial number.</param>
        /// <returns>Permission data.</returns>
        public virtual Permission GetPermission(string permissionSerialNumber)
        {
            // The serial number serves as request id for both traces and for the hook. A null
            // permission is a normal outcome and is logged as not found.
            this.Session.Flow.TraceFromVendorFlow(permissionSerialNumber, permissionSerialNumber);

            Permission permission = GetPermission_Implementation(permissionSerialNumber, permissionSerialNumber);

            this.Session.Flow.TraceToVendorFlow(permissionSerialNumber, permission);

            if (permission == null)
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("No permission found", permissionSerialNumber));
            else
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Permission sent", permissionSerialNumber));

            return permission;
        }

        /// <summary>
        /// Gets details about a list of permissions identified by datacarrier.
        /// </summary>
        /// <param name="identification">Datacarrier identification of permission owner.</param>
        /// <param name="startDate">Permission's start date.</param>
        /// <param name="startDateSpecified">Permission's start date is specified.</param>
        /// <param name="endDate">Permission's end date.</param>
        /// <param name="endDateSpecified">Permission's end date is specified.</param>
        /// <param name="onlyValidOnes">Return only valid permission, false = return all permissions.</param>
        /// <returns>Permission data.</returns>
        public virtual Permission[] GetPermissions(Identification identification, DateTime startDate, bool startDateSpecified, DateTime endDate, bool endDateSpecified, bool onlyValidOnes)
        {
            // A fresh GUID links both traces and the hook call. A null or empty result is logged
            // as no permission found and returned as it is.
            string requestId = Guid.NewGuid().ToString();

            this.Session.Flow.TraceFromVendorFlow(requestId, identification);

            Permission[] permissions = GetPermissions_Implementation(requestId, identification, startDate, startDateSpecified, endDate, endDateSpecified, onlyValidOnes);

            this.Session.Flow.TraceToVendorFlow(requestId, permissions);

            if (permissions == null || permissions.Length == 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, $"No permission found (identification={identification})");
            }
            else
            {
                if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
                {
                    foreach (Permission permission in permissions)
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, $"Permission found (id={permission})");
                    }
                }

                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Permissions sent", $"identification={identification}").AppendItemCount(permissions.Length));
            }

            return permissions;
        }

        /// <summary>
        /// Gets product catalog.
        /// </summary>
        /// <returns>Product catalog.</returns>
        public virtual GWSDTACommon.Catalog GetProductCatalog()
        {
            // The catalog is read as stored XML and deserialized on every call; a missing or empty
            // document raises an exception.
            string catalogData = this.Session.Database.RetrieveCatalogData(this.Session.Catalog);
            if (string.IsNullOrEmpty(catalogData))
                throw new Exception("Catalog not found");

            GWSDTACommon.Catalog catalog;
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(GWSDTACommon.Catalog));
            using (StringReader reader = new StringReader(catalogData))
            {
                catalog = (GWSDTACommon.Catalog)xmlSerializer.Deserialize(reader);
            }

            this.Session.Logger.Trace(LogLevel.Info, "Catalog sent");
            return catalog;
        }

        /// <summary>
        /// Gets the version of the system.
        /// </summary>
        /// <returns>version of the system.</returns>
        public virtual GWSDTACommon.Version GetVersion()
        {
            // Returns the version read from the database together with a fixed second value.
            string version = this.Session.Database.RetrieveVersion();
            this.Session.Logger.Trace(LogLevel.Info, "Version sent");
            return new GWSDTACommon.Version(version, "V9.1");
        }

        /// <summary>
        /// Unblocks the identifications given in parameter.
        /// </summary>
        /// <param name="identifications">List of identifications to unblock.</param>
        /// <returns>returns a list of identifications in error.</returns>
        public virtual IdentificationError[] UnblockIdentifications(Identification[] identifications)
        {
            // Same flow as BlockIdentifications for unblocking, traced under a fresh GUID.
            string requestId = Guid.NewGuid().ToString();
            
            this.Session.Flow.TraceFromVendorFlow(requestId, identifications);

            IdentificationError[] errors = UnblockIdentifications_Implementation(requestId, identifications);

            // Assumes one error per failed identification. For example, 4 identifications with 1
            // error log Unblocking done for 3.
            int unblocked = identifications.Length - errors.Length;

            this.Session.Flow.TraceToVendorFlow(requestId, errors);

            if (errors.Length != 0)
            {
                foreach (IdentificationError error in errors)
                {
                    this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Unblocking failed"
                        , error.Identification.ToString()
                        , error.ErrorMessage));
                }
            }

            if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
            {
                foreach (Identification identification in identifications)
                {
                    if (!errors.Any(r => r.Identification.ToString() == identification.ToString()))
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Identification unblocked"
                            , identification.ToString()));
                    }
                }
            }

            if (unblocked > 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Unblocking done").AppendItemCount(unblocked));
            }

            return errors;
        }

        /// <summary>
        /// Unblocks the permissions given in parameter.
        /// </summary>
        /// <param name="permissionSerialNumbers">List of permissions to unblock.</param>
        /// <returns>returns a list of permissions in error.</returns>
        public virtual PermissionError[] UnblockPermissions(string[] permissionSerialNumbers)
        {
            // Same flow as BlockPermissions for unblocking, keyed by serial number.
            string requestId = Guid.NewGuid().ToString();

            this.Session.Flow.TraceFromVendorFlow(requestId, permissionSerialNumbers);

            PermissionError[] errors = UnblockPermissions_Implementation(requestId, permissionSerialNumbers);

            // For example, 3 serial numbers with no error report 3 unblocked; when every serial
            // number fails, the info line is skipped.
            int unblocked = permissionSerialNumbers.Length - errors.Length;

            this.Session.Flow.TraceToVendorFlow(requestId, errors);

            if (errors.Length != 0)
            {
                foreach (PermissionError error in errors)
                {
                    this.Session.Logger.Trace(LogLevel.Error, new MessageBuilder("Unblocking failed"
                        , error.PermissionSerialNumber
                        , error.ErrorMessage));
                }
            }

            if (this.Session.Logger.IsValidLevel(LogLevel.Verbose))
            {
                foreach (string permissionSerialNumber in permissionSerialNumbers)
                {
                    if (!errors.Any(r => r.PermissionSerialNumber.ToString() == permissionSerialNumber))
                    {
                        this.Session.Logger.Trace(LogLevel.Verbose, new MessageBuilder("Permission unblocked"
                            , permissionSerialNumber));
                    }
                }
            }

            if (unblocked > 0)
            {
                this.Session.Logger.Trace(LogLevel.Info, new MessageBuilder("Unblocking done").AppendItemCount(unblocked));
            }

            return errors;
        }
    }
}
