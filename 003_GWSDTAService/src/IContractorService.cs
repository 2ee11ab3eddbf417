/*
 * Declares the contractor web operations. They cover catalog and contractor data, booking and
 * cancelling orders and ticket items, and blocking or unblocking identifications and permissions.
 * They also cover consumption and online status checks, permission queries and the version.
 * GetPermissions takes each optional date together with a bool flag.
 */
namespace GWSDTAService {
  using GWSDTACommon;

  public interface IContractorService {
    Catalog GetProductCatalog();
    Contractor GetContractorData();
    
    OrderConfirmation[] BookOrders(OrderInformation[] orderInformations);
    CancelationError[] CancelItems(ItemIdentifier[] itemIdentifiers);
    CancelationError[] CancelTicketItems(TicketItemIdentifier[] ticketItemIdentifiers);

    IdentificationError[] BlockIdentifications(BlockIdentificationCallItem[] blockIdentificationCallItems);
    IdentificationError[] UnblockIdentifications(Identification[] identifications);
    ConsumptionItem[] CheckOrderConsumptionStatus(ConsumptionIdentifier[] consumptionIdentifierList);
    AccessLocationItem[] CheckOnlineStatus();

    Permission GetPermission(string permissionSerialNumber);
    Permission[] GetPermissions(Identification identification, System.DateTime startDate, bool startDateSpecified, System.DateTime endDate, bool endDateSpecified, bool onlyValidOnes);
    PermissionError[] BlockPermissions(BlockPermissionCallItem[] blockPermissionCallItems);
    PermissionError[] UnblockPermissions(string[] permissionSerialNumbers);
    Version GetVersion();
  }
}
