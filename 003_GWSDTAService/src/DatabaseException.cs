namespace GWSDTAService {
  using System;

  /// <summary>
  /// A failure of the database layer.
  /// </summary>
  public class DatabaseException : Exception {
    public DatabaseException() {
    }

    public DatabaseException(string message)
      : base(message) {
    }

    public DatabaseException(string message, Exception inner)
      : base(message, inner) {
    }
  }
}
