// Stand-in for the partner web service's contract (GWSDTACommon): the XML-serializable classes the
// service reads and answers, with the members the service uses.
namespace GWSDTACommon {
  using System;
  using System.Collections.Generic;
  using System.Linq;
  using System.Xml;
  using System.Xml.Serialization;

  /// <summary>
  /// The SOAP header of every call.
  /// </summary>
  public class AuthenticationHeader : System.Web.Services.Protocols.SoapHeader {
    public string ClientId;
    public string UserName;
    public string Password;
    public string ContractorId;
  }

  /// <summary>
  /// The published catalog; the service hands on its content as it is stored.
  /// </summary>
  public class Catalog {
    [XmlAnyElement] public XmlElement[] Items;
  }

  /// <summary>
  /// The contractor data; the service hands on its content as it is stored.
  /// </summary>
  public class Contractor {
    [XmlAnyElement] public XmlElement[] Items;
  }

  public class Version {
    public string DataVersion;
    public string InterfaceVersion;

    public Version() {
    }

    public Version(string dataVersion, string interfaceVersion) {
      DataVersion = dataVersion;
      InterfaceVersion = interfaceVersion;
    }
  }

  public class ErrorInformation {
    public int ErrorCode;
    public string ErrorMessage;

    public ErrorInformation() {
    }

    public ErrorInformation(int errorCode, string errorMessage) {
      ErrorCode = errorCode;
      ErrorMessage = errorMessage;
    }
  }

  public class OrderError {
    public bool SuccessfulFlag;
    public int ErrorCode;
    public string ErrorMessage;

    public OrderError() {
    }

    public OrderError(bool successfulFlag) {
      SuccessfulFlag = successfulFlag;
    }

    public OrderError(bool successfulFlag, ErrorInformation errorInfo) : this(successfulFlag, errorInfo.ErrorCode, errorInfo.ErrorMessage) {
    }

    public OrderError(bool successfulFlag, int errorCode, string errorMessage) {
      SuccessfulFlag = successfulFlag;
      ErrorCode = errorCode;
      ErrorMessage = errorMessage;
    }
  }

  public class OrderConfirmation {
    public string TransactionContactID;
    public string OrderID;
    public AbstractOrderItemConfirmation[] OrderItemConfirmations;

    /// <summary>
    /// The result of every item and of every ticket item.
    /// </summary>
    public IEnumerable<OrderError> EnumerateErrors() {
      foreach (var confirmation in OrderItemConfirmations ?? new AbstractOrderItemConfirmation[0]) {
        if (confirmation is OrderItemConfirmation item) {
          yield return item.OrderError;
        }
        else if (confirmation is TicketOrderItemConfirmation ticketItem) {
          foreach (var ticket in ticketItem.TicketItemConfirmations ?? new TicketItemConfirmation[0]) {
            yield return ticket.OrderError;
          }
        }
      }
    }
  }

  [XmlInclude(typeof(OrderItemConfirmation)), XmlInclude(typeof(TicketOrderItemConfirmation))]
  public abstract class AbstractOrderItemConfirmation {
    public string ContactID;
  }

  public class OrderItemConfirmation : AbstractOrderItemConfirmation {
    public string OrderItemID;
    public OrderError OrderError;
    public string ReservationNumber;
  }

  public class TicketOrderItemConfirmation : AbstractOrderItemConfirmation {
    public string TicketOrderItemID;
    public TicketItemConfirmation[] TicketItemConfirmations;
  }

  public class TicketItemConfirmation {
    public string ContactID;
    public string TicketItemID;
    public OrderError OrderError;
    public string ReservationNumber;
  }

  public class OrderInformation {
    public Order Order;
    public Seller Seller;
  }

  public class Seller {
    public string TicketSellerID;
    public string TicketSellerName;
  }

  public enum DeliveryModeEnum {
    SalesChannelDelivered,
    ClientDelivered,
  }

  public class Order {
    public string Id;
    public string ConfirmationNumber;
    public string PaymentTransactionCode;
    public string VoucherNumber;
    public DeliveryModeEnum DeliveryMode;
    [XmlIgnore] public bool DeliveryModeSpecified;
    public DateTime Date;
    public Contact Contact;
    public Attribute[] Attributes;
    public OrderItem[] OrderItems;

    /// <summary>
    /// Each item followed by its sub-items.
    /// </summary>
    public IEnumerable<OrderItem> EnumerateOrderItems() {
      return (OrderItems ?? new OrderItem[0]).SelectMany(item => new[] { item }.Concat(item.OrderItems ?? new OrderItem[0]));
    }
  }

  public enum OrderTypeCode {
    Custom,
    AdditionalRequirements,
    Ticket,
  }

  public enum CurrencyCodeEnum {
    EUR,
    CHF,
    GBP,
    USD,
  }

  public class Price {
    public decimal Amount;
    public CurrencyCodeEnum CurrencyCode;
  }

  [XmlInclude(typeof(TicketOrderItem)), XmlInclude(typeof(PackageOrderItem))]
  public class OrderItem {
    public string Id;
    public string ProductId;
    public Contact Contact;
    public string ConsumerCategoryId;
    public string PriceCategoryId;
    public ulong Quantity;
    public Price UnitPrice;
    public OrderTypeCode OrderType;
    public Attribute[] Attributes;
    public OrderItem[] OrderItems;
  }

  public class TicketOrderItem : OrderItem {
    public DateTime ValidFrom;
    [XmlIgnore] public bool ValidFromSpecified;
    public bool IsDepotTicket;
    public TicketItem[] TicketItems;
  }

  public class PackageOrderItem : OrderItem {
  }

  public class TicketItem {
    public string Id;
    public Identification[] Identifications;
    public string PermissionSerialNumber;
    public Contact Contact;
    public Attribute[] Attributes;
    public bool IsBookingWithoutDatacarrier;
  }

  public enum GenderTypeEnum {
    Male,
    Female,
  }

  [XmlInclude(typeof(B2CContact)), XmlInclude(typeof(GroupContact)), XmlInclude(typeof(B2BContact))]
  public class Contact {
    public string Id;
    public string externalContactId;
    public string Abbreviation;
    public string Salutation;
    public string Phone;
    public string MobilePhone;
    public string Fax;
    public string Email;
    public string WebSite;
    public Address[] Addresses;
    public ContactAttribute[] Attributes;
  }

  public class B2CContact : Contact {
    public string Title;
    public string FirstName;
    public string MiddleName;
    public string LastName;
    public string AdditionalFirstName;
    public string AdditionalLastName;
    public GenderTypeEnum Gender;
    [XmlIgnore] public bool GenderSpecified;
    public CountryCodeEnum Nationality;
    public bool AcceptsMailing;
    public DateTime BirthDate;
    [XmlIgnore] public bool BirthDateSpecified;
    public Image Photo;
  }

  public class GroupContact : Contact {
    public string Name;
    public string Description;
  }

  public class B2BContact : Contact {
    public string Name;
    public string Description;
    public string AdditionalName;
    public string Iban;
    public string UID;
  }

  public class Address {
    public int Position;
    public string Address1stLine;
    public string Address2ndLine;
    public string Address3rdLine;
    public string Address4thLine;
    public string City;
    public string ZipCode;
    public string RegionName;
    public CountryCodeEnum CountryCode;
  }

  public enum CountryCodeEnum {
    AT,
    CH,
    DE,
    FR,
    GB,
    IT,
    US,
  }

  public class ContactAttribute {
    public string AttributeKey;
    public string AttributeValue;
  }

  public class Image {
    public byte[] Data;
  }

  public class Attribute {
    public string Key;
    public AttributeValue Value;
    public string AttributeTypeId;
  }

  [XmlInclude(typeof(StringAttributeValue)), XmlInclude(typeof(ImageAttributeValue)), XmlInclude(typeof(IntAttributeValue)),
   XmlInclude(typeof(LongAttributeValue)), XmlInclude(typeof(UnsignedLongAttributeValue)), XmlInclude(typeof(DateAttributeValue)),
   XmlInclude(typeof(DateTimeAttributeValue)), XmlInclude(typeof(BooleanAttributeValue)), XmlInclude(typeof(BinaryAttributeValue)),
   XmlInclude(typeof(DecimalAttributeValue))]
  public abstract class AttributeValue {
  }

  public class StringAttributeValue : AttributeValue { public string Value; }
  public class ImageAttributeValue : AttributeValue { public Image Value; }
  public class IntAttributeValue : AttributeValue { public int Value; }
  public class LongAttributeValue : AttributeValue { public long Value; }
  public class UnsignedLongAttributeValue : AttributeValue { public ulong Value; }
  public class DateAttributeValue : AttributeValue { [XmlElement(DataType = "date")] public DateTime Value; }
  public class DateTimeAttributeValue : AttributeValue { public DateTime Value; }
  public class BooleanAttributeValue : AttributeValue { public bool Value; }
  public class BinaryAttributeValue : AttributeValue { public byte[] Value; public string Mimetype; }
  public class DecimalAttributeValue : AttributeValue { public decimal Value; }

  public enum BarcodeSymbologyEnum {
    EAN128,
    GCrypt2,
  }

  [XmlInclude(typeof(DataCarrierDescriptor)), XmlInclude(typeof(BarcodeIdentification))]
  public abstract class Identification {
  }

  public class DataCarrierDescriptor : Identification {
    public string ChipId;
    public string SerialNumber;
    public string LuhnNumber;

    public override string ToString() {
      return string.Format("{0}-{1}-{2}", ChipId, SerialNumber, LuhnNumber);
    }
  }

  public class BarcodeIdentification : Identification {
    public string Identificator;
    public BarcodeSymbologyEnum Symbology;

    public override string ToString() {
      return string.Format("{0} {1}", Symbology, Identificator);
    }
  }

  public class CancelationError {
    public string ItemId;
    public string ReservationNumber;
    public int ErrorCode;
    public string ErrorMessage;

    public CancelationError() {
    }

    public CancelationError(string itemId, string reservationNumber, ErrorInformation errorInfo) : this(itemId, reservationNumber, errorInfo.ErrorCode, errorInfo.ErrorMessage) {
    }

    public CancelationError(string itemId, string reservationNumber, int errorCode, string errorMessage) {
      ItemId = itemId;
      ReservationNumber = reservationNumber;
      ErrorCode = errorCode;
      ErrorMessage = errorMessage;
    }
  }

  public class ItemIdentifier {
    public string OrderItemID;
    public string ReservationNumber;
    public ulong Quantity;
  }

  public class TicketItemIdentifier {
    public string TicketOrderItemID;
    public TicketIdentifier[] TicketItems;
  }

  public class TicketIdentifier {
    public string TicketItemID;
    public string ReservationNumber;
  }

  public class IdentificationError {
    public Identification Identification;
    public string ErrorMessage;
  }

  public class BlockIdentificationCallItem {
    public Identification Identification;
  }

  public class PermissionError {
    public string PermissionSerialNumber;
    public string ErrorMessage;
  }

  public class BlockPermissionCallItem {
    public string PermissionSerialNumber;
  }

  public enum PermissionStatusEnum {
    OFF,
    ON,
    BLOCKED,
    WRONGPARAMETER,
  }

  public class Permission {
    public string PermissionSerialNumber;
    public DateTime ValidFrom;
    public DateTime ValidTo;
    public PermissionStatusEnum Status;

    public override string ToString() {
      return string.Format("{0} {1}", PermissionSerialNumber, Status);
    }
  }

  public class AccessLocationItem {
    public string AccessLocationId;
    public bool SystemOnlineFlag;
  }

  public class ConsumptionIdentifier {
    public string TicketItemId;
    public string ReservationId;
    public string PermissionSerialNumber;
  }

  public class ConsumptionItem {
    public string TicketItemId;
    public string ReservationId;
    public PermissionStatusEnum Permission;

    public ConsumptionItem() {
    }

    public ConsumptionItem(string ticketItemId, string reservationId, PermissionStatusEnum permission) {
      TicketItemId = ticketItemId;
      ReservationId = reservationId;
      Permission = permission;
    }
  }
}
