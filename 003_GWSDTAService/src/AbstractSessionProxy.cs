namespace GWSDTAService {
  /// <summary>
  /// Base of a control system's lookups made for one session.
  /// </summary>
  public abstract class AbstractSessionProxy {
    protected readonly Session _session;
    protected readonly IApplicationProxy _appProxy;

    protected AbstractSessionProxy(Session session, IApplicationProxy appProxy) {
      _session = session;
      _appProxy = appProxy;
    }
  }
}
