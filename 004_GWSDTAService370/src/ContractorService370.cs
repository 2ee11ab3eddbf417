/*
 * Carries out each contractor operation against the 370 system of the partner's company: Connect
 * builds an AC370Client from that company's Config370 URL and the client id of a web cash desk
 * SessionProxy finds, and each _Implementation override turns the operation's items into client
 * calls and the refused ones into error records. Serial numbers the caller gives are turned into
 * the 370 system's through the database before blocking, unblocking or reading, and back when an
 * identification's permissions are listed. Booking takes the ticket type and validity days from
 * the published ticket the application proxy caches.
 */
namespace GWSDTAService370 {
  using System;
  using System.Collections.Generic;
  using System.Linq;

  using AccessControl370;
  using GDta.GDTAPersist;
  using GWSDTACommon;
  using GWSDTAService;
  using TicketOrderItem = GDta.GDTAPersist.TicketOrderItem;

  /// <summary>
  /// The contractor service of the 370 access-control system. It books, cancels, blocks and reads
  /// permissions in the 370 system of the partner's company (Config370.Url), acting for the web
  /// cash desk SessionProxy finds; a ticket's identification is sent in the form the data keeps.
  /// </summary>
  public class ContractorService370 : ContractorService {
    private readonly IApplicationProxy _appProxy;
    private readonly SessionProxy _sessionProxy;

    public ContractorService370(Session session, IApplicationProxy appProxy)
      : base(session) {
      _appProxy = appProxy;
      _sessionProxy = new SessionProxy(session, appProxy);
    }

    /// <summary>
    /// The config and every web cash desk are found by the partner company code of the session's
    /// catalog, so the session must be open with a catalog.
    /// </summary>
    private string CompanyCode => Session.Catalog.PartnerCompanyCode;

    private AC370Client Connect(WebCashDesk370 desk = null) {
      desk = desk ?? _sessionProxy.GetWebCashDesk(CompanyCode);
      // The config of the company is cast to Config370; a null config or one of another type
      // throws here.
      return new AC370Client(((Config370)_appProxy.GetConfig(CompanyCode)).Url, desk.ClientID);
    }

    private string GetKey(Identification identification) {
      // An identification GetPersistIdentification gives null for yields a null key.
      return GetPersistIdentification(identification)?.ToString();
    }

    private static PermissionStatusEnum GetStatus(AC370Permission permission) {
      // Missing or cancelled is checked first, so a cancelled permission reads OFF even when it is
      // blocked.
      if (permission == null || permission.Canceled) {
        return PermissionStatusEnum.OFF;
      }

      return permission.Blocked || permission.IdentificationBlocked ? PermissionStatusEnum.BLOCKED : PermissionStatusEnum.ON;
    }

    private static Permission GetPermission(string permissionSerialNumber, AC370Permission permission) {
      return new Permission {
        PermissionSerialNumber = permissionSerialNumber, ValidFrom = permission.ValidFrom, ValidTo = permission.ValidTo, Status = GetStatus(permission)
      };
    }

    /// <summary>
    /// Each ticket with an identification gets a permission of its published ticket's type, valid
    /// from the item's date (or today) for the ticket's days; a ticket without one needs none.
    /// </summary>
    protected override void BookTicketOrderItems_Implementation(string requestId, string orderId, string sellerId, IEnumerable<TicketOrderItem> orderItems) {
      // Without a seller the company's web cash desk books; with one, the desk of that seller,
      // such as 07.
      var system = Connect(string.IsNullOrEmpty(sellerId) ? _sessionProxy.GetWebCashDesk(CompanyCode) : _sessionProxy.GetWebCashDesk(CompanyCode, sellerId));
      foreach (var item in orderItems) {
        var publishedTicket = _appProxy.GetPublishedTicket(item, Session.Catalog, Session.Database, Session.Logger);
        if (publishedTicket == null) {
          // Every ticket of the item gets PublishedTicketNotFound with the product id, and the
          // remaining items are still booked.
          SetConfirmations(item, GetErrorInfo(ErrorCodeEnum.PublishedTicketNotFound, item.ProductId));
          continue;
        }

        // Validity ends one second before the day after the last: 7 validity days from day D give
        // D 00:00:00 to D+6 23:59:59.
        var validFrom = item.ValidFromSpecified ? item.ValidFrom.Date : DateTime.Today;
        foreach (var ticket in item.TicketItems) {
          // A ticket without identification is confirmed OK with no 370 booking, so it gets no
          // permission or reservation numbers.
          if (ticket.Identification == null) {
            SetConfirmation(ticket, GetErrorInfo(ErrorCodeEnum.OK));
            continue;
          }

          var permission = system.Book(publishedTicket.TicketTypeCode, ticket.Identification.ToString(), validFrom, validFrom.AddDays(publishedTicket.ValidityDays).AddSeconds(-1));
          if (permission == null) {
            // A refused booking is confirmed as UndefinedError with the client's LastError as
            // message.
            SetConfirmation(ticket, new ErrorInformation((int)ErrorCodeEnum.UndefinedError, system.LastError));
            continue;
          }

          ticket.ACPermissionSerialNumber = permission.SerialNumber;
          // A partner serial number already set is kept; only an empty one takes the 370 system's.
          if (string.IsNullOrEmpty(ticket.PermissionSerialNumber)) {
            ticket.PermissionSerialNumber = permission.SerialNumber;
          }

          SetConfirmation(ticket, GetErrorInfo(ErrorCodeEnum.OK), permission.ReservationNumber);
        }
      }
    }

    protected override CancelationError[] CancelTicketOrderItem_Implementation(string requestId, TicketOrderItem ticketOrderItem) {
      var system = Connect();
      // Each ticket's 370 reservation is cancelled once as ToArray runs; a refused one becomes
      // NoItemFoundWithReservationId, every other ticket counts as cancelled.
      return ticketOrderItem.TicketItems.Where(t => !system.Cancel(t.ACReservationNumber))
        .Select(t => new CancelationError(t.Id, t.ReservationNumber, GetErrorInfo(ErrorCodeEnum.NoItemFoundWithReservationId, t.ACReservationNumber))).ToArray();
    }

    protected override IdentificationError[] BlockIdentifications_Implementation(string requestId, BlockIdentificationCallItem[] blockIdentificationCallItems) {
      var system = Connect();
      return GetErrors(blockIdentificationCallItems.Select(i => i.Identification), i => system.BlockIdentification(GetKey(i)), system);
    }

    protected override IdentificationError[] UnblockIdentifications_Implementation(string requestId, Identification[] identifications) {
      var system = Connect();
      return GetErrors(identifications, i => system.UnblockIdentification(GetKey(i)), system);
    }

    private static IdentificationError[] GetErrors(IEnumerable<Identification> identifications, Func<Identification, bool> command, AC370Client system) {
      // Where and Select run item by item, so LastError is read right after that item's failed
      // command, before the next one runs.
      return identifications.Where(i => !command(i)).Select(i => new IdentificationError { Identification = i, ErrorMessage = system.LastError }).ToArray();
    }

    protected override PermissionError[] BlockPermissions_Implementation(string requestId, BlockPermissionCallItem[] blockPermissionCallItems) {
      var system = Connect();
      return GetErrors(blockPermissionCallItems.Select(i => i.PermissionSerialNumber), system.BlockPermission);
    }

    protected override PermissionError[] UnblockPermissions_Implementation(string requestId, string[] permissionSerialNumbers) {
      var system = Connect();
      return GetErrors(permissionSerialNumbers, system.UnblockPermission);
    }

    /// <summary>
    /// The partner's serial numbers are sent as the 370 system's; one it does not know, or whose
    /// command it refuses, is an error.
    /// </summary>
    private PermissionError[] GetErrors(IEnumerable<string> permissionSerialNumbers, Func<string, bool> command) {
      return permissionSerialNumbers.Where(serial => {
        var acSerial = Session.Database.RetrieveACPermissionSerialNumber(serial);
        // Only serials the database maps reach the command; an unmapped one is reported without
        // calling the system.
        return string.IsNullOrEmpty(acSerial) || !command(acSerial);
      }).Select(serial => new PermissionError {
        PermissionSerialNumber = serial, ErrorMessage = GetErrorInfo(ErrorCodeEnum.NoItemFoundWithPermissionId, serial).ErrorMessage
      }).ToArray();
    }

    protected override Permission GetPermission_Implementation(string requestId, string permissionSerialNumber) {
      var acSerial = Session.Database.RetrieveACPermissionSerialNumber(permissionSerialNumber);
      // A serial the database does not map, or the system does not know, gives null.
      var permission = string.IsNullOrEmpty(acSerial) ? null : Connect().GetPermission(acSerial);
      return permission == null ? null : GetPermission(permissionSerialNumber, permission);
    }

    protected override Permission[] GetPermissions_Implementation(string requestId, Identification identification, DateTime startDate, bool startDateSpecified, DateTime endDate, bool endDateSpecified, bool onlyValidOnes) {
      // A permission is kept when its period overlaps the given dates, each bound counting only
      // when specified; its serial is turned back into the partner's, or stays the 370 one when
      // the data has none, and onlyValidOnes keeps only ON.
      return Connect().GetPermissions(GetKey(identification))
        .Where(p => (!startDateSpecified || p.ValidTo >= startDate) && (!endDateSpecified || p.ValidFrom <= endDate))
        .Select(p => GetPermission(Session.Database.RetrievePermissionSerialNumber(p.SerialNumber) ?? p.SerialNumber, p))
        .Where(p => !onlyValidOnes || p.Status == PermissionStatusEnum.ON).ToArray();
    }

    protected override AccessLocationItem[] CheckOnlineStatus_Implementation(string requestId) {
      var desk = _sessionProxy.GetWebCashDesk(CompanyCode);
      // The desk that is answered is the same one the connection is made for.
      return new[] { new AccessLocationItem { AccessLocationId = desk.ClientID, SystemOnlineFlag = Connect(desk).IsOnline } };
    }

    protected override ConsumptionItem[] CheckIdentifiersConsumptionStatus_Implementation(string requestId, List<GDta.GDTAPersist.ConsumptionIdentifier> identifiers) {
      var system = Connect();
      // Each status comes from the reservation under its 370 id: missing or cancelled gives OFF,
      // blocked gives BLOCKED, otherwise ON.
      return identifiers.Select(i => new ConsumptionItem(i.TicketItemId, i.ReservationId, GetStatus(system.GetReservation(i.ACReservationId)))).ToArray();
    }
  }
}
