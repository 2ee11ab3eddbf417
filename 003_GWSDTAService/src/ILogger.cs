/*
 * Logging contract used by sessions, database and components.
 */
namespace GWSDTAService {
  using System;

  public interface ILogger {
    void Trace(LogLevel level, string msg);
    void TraceException(LogLevel level, Exception ex);
    bool IsValidLevel(LogLevel level);
  }
}
