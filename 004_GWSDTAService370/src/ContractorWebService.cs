/*
 * Exposes the contractor operations as SOAP web methods that all follow one path: each method
 * names its operation with an EContractorService value and passes a lambda to Run. Run takes a new
 * session from Global and opens it with that operation and the caller's Authentication header. It
 * then builds a ContractorService370 over the session and Global.AppProxy and runs the lambda on
 * it. The session is closed whether the call returns or throws. Global.Start must have run first,
 * since CreateSession and AppProxy depend on the state it sets.
 */
namespace GWSDTAService370 {
  using System;
  using System.Web.Services;
  using System.Web.Services.Protocols;

  using GDta.GDeclaration;
  using GWSDTACommon;
  using GWSDTAService;

  /// <summary>
  /// The partner web service (ContractorService.asmx). Each call opens a session with the
  /// caller's header, runs the operation on the 370 contractor service, and closes the session.
  /// </summary>
  [WebService(Namespace = "urn:gwsdta:contractor")]
  public class ContractorWebService : WebService {
    /// <summary>
    /// ASMX fills this field from the incoming SOAP header for every method marked
    /// SoapHeader("Authentication"); the attribute refers to it by name, so renaming the field
    /// breaks the binding. Run hands it to Session.Open for each call.
    /// </summary>
    public AuthenticationHeader Authentication;

    [WebMethod, SoapHeader("Authentication")]
    public Catalog GetProductCatalog() {
      return Run(EContractorService.EGetProductCatalog, s => s.GetProductCatalog());
    }

    [WebMethod, SoapHeader("Authentication")]
    public Contractor GetContractorData() {
      return Run(EContractorService.EGetContractorData, s => s.GetContractorData());
    }

    [WebMethod, SoapHeader("Authentication")]
    public OrderConfirmation[] BookOrders(OrderInformation[] orderInformations) {
      return Run(EContractorService.EBookOrders, s => s.BookOrders(orderInformations));
    }

    [WebMethod, SoapHeader("Authentication")]
    public CancelationError[] CancelItems(ItemIdentifier[] itemIdentifiers) {
      return Run(EContractorService.ECancelItems, s => s.CancelItems(itemIdentifiers));
    }

    [WebMethod, SoapHeader("Authentication")]
    public CancelationError[] CancelTicketItems(TicketItemIdentifier[] ticketItemIdentifiers) {
      return Run(EContractorService.ECancelTicketItems, s => s.CancelTicketItems(ticketItemIdentifiers));
    }

    [WebMethod, SoapHeader("Authentication")]
    public IdentificationError[] BlockIdentifications(BlockIdentificationCallItem[] blockIdentificationCallItems) {
      return Run(EContractorService.EBlockIdentifications, s => s.BlockIdentifications(blockIdentificationCallItems));
    }

    [WebMethod, SoapHeader("Authentication")]
    public IdentificationError[] UnblockIdentifications(Identification[] identifications) {
      return Run(EContractorService.EUnblockIdentifications, s => s.UnblockIdentifications(identifications));
    }

    [WebMethod, SoapHeader("Authentication")]
    public ConsumptionItem[] CheckOrderConsumptionStatus(ConsumptionIdentifier[] consumptionIdentifierList) {
      return Run(EContractorService.ECheckOrderConsumptionStatus, s => s.CheckOrderConsumptionStatus(consumptionIdentifierList));
    }

    [WebMethod, SoapHeader("Authentication")]
    public AccessLocationItem[] CheckOnlineStatus() {
      return Run(EContractorService.ECheckOnlineStatus, s => s.CheckOnlineStatus());
    }

    [WebMethod, SoapHeader("Authentication")]
    public Permission GetPermission(string permissionSerialNumber) {
      return Run(EContractorService.EGetPermission, s => s.GetPermission(permissionSerialNumber));
    }

    [WebMethod, SoapHeader("Authentication")]
    public Permission[] GetPermissions(Identification identification, DateTime startDate, bool startDateSpecified, DateTime endDate, bool endDateSpecified, bool onlyValidOnes) {
      // Each Specified flag travels beside its date because a DateTime cannot be null; the flags
      // are passed on unchanged, and ContractorService370 decides what an unspecified date means.
      return Run(EContractorService.EGetPermissions, s => s.GetPermissions(identification, startDate, startDateSpecified, endDate, endDateSpecified, onlyValidOnes));
    }

    [WebMethod, SoapHeader("Authentication")]
    public PermissionError[] BlockPermissions(BlockPermissionCallItem[] blockPermissionCallItems) {
      return Run(EContractorService.EBlockPermissions, s => s.BlockPermissions(blockPermissionCallItems));
    }

    [WebMethod, SoapHeader("Authentication")]
    public PermissionError[] UnblockPermissions(string[] permissionSerialNumbers) {
      return Run(EContractorService.EUnblockPermissions, s => s.UnblockPermissions(permissionSerialNumbers));
    }

    [WebMethod, SoapHeader("Authentication")]
    public GWSDTACommon.Version GetVersion() {
      return Run(EContractorService.EGetVersion, s => s.GetVersion());
    }

    /// <summary>
    /// A failure is logged in the session and goes back to the caller as a SOAP fault.
    /// </summary>
    private T Run<T>(EContractorService service, Func<ContractorService370, T> operation) {
      // The session is created outside the try block, so if CreateSession itself throws there is
      // nothing to close.
      var session = Global.CreateSession();
      try {
        // Open sits inside the try block, so a failing open, for example a rejected header, is
        // still logged and the session still closed.
        session.Open(service, Authentication);
        // A fresh ContractorService370 is bound to this call's session, so no service state is
        // shared between calls.
        return operation(new ContractorService370(session, Global.AppProxy));
      }
      catch (Exception ex) {
        // The catch block runs before the finally block, so the error is written through the
        // session's logger while the session is still open.
        session.Logger.TraceException(LogLevel.Error, ex);
        // A bare throw keeps the original stack trace, and ASMX turns the unhandled exception into
        // the SOAP fault the caller receives.
        throw;
      }
      finally {
        // The session is closed on every path: after a normal return, after a failed Open and
        // after a logged exception.
        session.Close();
      }
    }
  }
}
