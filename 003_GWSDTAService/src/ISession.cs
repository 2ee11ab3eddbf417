/*
 * Session contract plus the log levels shared by every logger.
 */
namespace GWSDTAService
{
  public interface ISession
  {
    void Open(GDta.GDeclaration.EContractorService Service);
    void Open(GDta.GDeclaration.EContractorService Service, GWSDTACommon.AuthenticationHeader ahv);
    void Close();

    GDta.GDeclaration.EControlType ControlType { get; }
    ILogger Logger { get; }
  }

  /// <summary>
  /// The order matters: levels are compared by their int values, Debug 0 lowest to Error 4 highest.
  /// </summary>
  public enum LogLevel
  {
    Debug,
    Verbose,
    Info,
    Warning,
    Error
  }
}
