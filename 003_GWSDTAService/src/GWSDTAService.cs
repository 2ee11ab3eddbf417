/*
 * Drives one service call. Session opens a database connection, optionally authenticates the
 * caller against a catalog, partner and config, and gives out its logger, flow logger and
 * transaction locks. SessionLogger buffers log messages until the session knows its catalog. Each
 * message is then written, if its level passes, to the shared log file and, for audit text, to the
 * database. Close writes the remaining buffer before releasing the database.
 */
namespace GWSDTAService {
  using System;
  using System.Collections.Generic;
  using System.Linq;

  public class Session : ISession {
    private GDta.GDeclaration.EControlType           _controlType;
    private GDta.GDTAPersist.CatalogDefinition       _catalog;
    private GDta.GPartner                            _partner;
    private Database                                 _database;
    private readonly SessionLogger                   _logger;
    private readonly IApplicationProxy               _appProxy;
    private readonly LogFlowWriter                   _flowWriter;
    private readonly ApplicationSettings             _settings;
    
    private LogFlowLogger                            _flow;
    private GDta.GDeclaration.EContractorService     _service;
    private System.Diagnostics.Stopwatch             _watch;

    /// <summary>
    /// The id is taken at construction and is used as the correlation id in every log line.
    /// </summary>
    public Session(IApplicationProxy appProxy, LogWriter logWriter, LogFlowWriter flowWriter, ApplicationSettings settings) {
      Id = Synchronizer.NewSessionId().ToString();

      _logger = new SessionLogger(this, logWriter);
      _appProxy = appProxy;
      _flowWriter = flowWriter;
      _settings = settings;
    }

    /// <summary>
    /// Starts timing and resets the control type before connecting, and throws if the connection
    /// fails, so Database is usable once this returns.
    /// </summary>
    public void Open(GDta.GDeclaration.EContractorService service) {
      _service = service;
      _watch = System.Diagnostics.Stopwatch.StartNew();

      _controlType = default(GDta.GDeclaration.EControlType);
      _logger.Trace(LogLevel.Verbose, "Session started");

      Database = new Database(_settings.UseSqlTransaction, _logger);
      if (!Database.Connect()) {
        throw new Exception("Login error (init mdb failed)");
      }
    }

    /// <summary>
    /// Authenticates in order: catalog from the header, its partner, a contractor id equal to the
    /// partner company code, then the company's config. Each failure throws a "Login error"
    /// exception. Only after all of them succeed are ControlType and Flow set, so Flow stays null
    /// after the plain Open.
    /// </summary>
    public void Open(GDta.GDeclaration.EContractorService service, GWSDTACommon.AuthenticationHeader ahv) {
      Open(service);
      
      Catalog = Database.RetrieveCatalogDefinition(ahv);
      if (Catalog is null) {
        throw new Exception(string.Format("Login error (ClientId={0}; UserName={1})", ahv.ClientId, ahv.UserName));
      }
      
      Partner = Database.RetrievePartner(Catalog);
      if (Partner is null) {
        throw new Exception("Login error (partner not found)");
      }
      
      if (ahv.ContractorId != Catalog.PartnerCompanyCode) {
        throw new Exception(string.Format("Login error (invalid contractorId {0})", ahv.ContractorId));
      }
      
      var pc = _appProxy.GetConfig(Catalog.PartnerCompanyCode);
      if (pc is null) {
        throw new Exception("Login error (config not found)");
      }
      
      _controlType = pc.ACType;
      _flow = new LogFlowLogger(service, Partner, _flowWriter);
    }

    /// <summary>
    /// Returns at once when already closed, so repeated calls and the finalizer are harmless.
    /// Pending log messages are flushed before Dispose because audit entries are written through
    /// Database.
    /// </summary>
    public void Close() {
      if (Database == null) {
        return;
      }

      _logger.Trace(LogLevel.Verbose, new MessageBuilder("Session closed").AppendElapsed(_watch));
      _logger.Flush();

      Database.Dispose();
      Database = null;
    }

    ~Session() {
      Close();
    }
    
    /// <summary>
    /// Throws LockException when another caller already holds the same id; needs Partner, so only
    /// valid after the authenticated Open.
    /// </summary>
    public void LockTransaction(string transactionId) {
      if (!Synchronizer.Lock(GetGlobalTransactionId(transactionId), _logger)) {
        throw new LockException(new MessageBuilder("Transaction already locked", transactionId).ToString());
      }
    }

    public void UnlockTransaction(string transactionId) {
      Synchronizer.Unlock(GetGlobalTransactionId(transactionId), _logger);
    }
    
    /// <summary>
    /// Qualifies the id by service and partner so equal request ids from different partners or
    /// services don't collide, e.g. service "Book", partner C/P and id "42" give "Book-C-P-42".
    /// </summary>
    private string GetGlobalTransactionId(string requestId) {
      var id = string.Format("{0}-{1}-{2}", Partner.CompanyCode, Partner.Code, requestId);
      return string.Format("{0}-{1}", LogHelper.GetServiceName(_service), id);
    }
    
    public GDta.GDeclaration.EControlType ControlType {
      get { return _controlType; }
    }
    
    public string Id { get; private set; }
    public GDta.GDTAPersist.CatalogDefinition Catalog { get { return _catalog; } private set { _catalog = value; } }
    public GDta.GPartner Partner { get { return _partner; } private set { _partner = value; } }
    public Database Database { get { return _database; } private set { _database = value; } }
    public ILogger Logger { get { return _logger; } }
    public LogFlowLogger Flow { get { return _flow; } }
    public GDta.GDeclaration.EContractorService Service { get { return _service; } }
  }

  public class SessionLogger : ILogger {
    private readonly Session                _session;
    private readonly LogWriter              _logWriter;
    /// <summary>
    /// Messages logged before Catalog is known; they are written by the first message logged after
    /// login or by Close.
    /// </summary>
    private readonly List<PendingMessage>   _pendingMessages = new List<PendingMessage>();

    public SessionLogger(Session session, LogWriter logWriter) {
      if (session == null) {
        throw new ArgumentNullException("session");
      }

      if (logWriter == null) {
        throw new ArgumentNullException("logWriter");
      }

      _session = session;
      _logWriter = logWriter;
    }

    /// <summary>
    /// Info, Warning and Error messages are also kept as audit text for the database; lower levels
    /// go to the file only.
    /// </summary>
    public void Trace(LogLevel level, string text) {
      PendingMessage message = new PendingMessage(level, text);
      if ((int) level >= (int) LogLevel.Info) {
        message.AuditLogText = text;
      }

      AppendMessage(message);
    }

    /// <summary>
    /// Without an inner exception the file gets the full exception text and the audit log gets its
    /// message. With one, both get the outer message joined to the inner exception, in full for the
    /// file and as its message for the audit log. Audit text is set here at every level.
    /// </summary>
    public void TraceException(LogLevel level, Exception ex) {
      PendingMessage message = new PendingMessage(level);
      if (ex.InnerException == null) {
        message.Text = ex.ToString();
        message.AuditLogText = ex.Message;
      }
      else {
        message.Text = string.Format("{0} : {1}", ex.Message, ex.InnerException);
        message.AuditLogText = string.Format("{0} : {1}", ex.Message, ex.InnerException.Message);
      }

      AppendMessage(message);
    }

    /// <summary>
    /// Copies and clears the list before writing, so the list isn't changed under the loop if
    /// writing a message queues another.
    /// </summary>
    public void Flush() {
      if (0 < _pendingMessages.Count) {
        PendingMessage[] messages = _pendingMessages.ToArray();
        _pendingMessages.Clear();
        foreach (var message in messages) {
          WriteMessage(message);
        }
      }
    }

    /// <summary>
    /// The last filter matching the session's catalog and service decides; with no match, the
    /// global threshold from LogWriter applies.
    /// </summary>
    public bool IsValidLevel(LogLevel level) {
      var filter = _logWriter.Filters.LastOrDefault(f => f.IsMatch(_session.Catalog, _session.Service));
      if (filter != null) {
        return filter.IsValidLevel(level);
      }

      return _logWriter.IsValidLevel(level);
    }

    private void AppendMessage(PendingMessage message) {
      if (_session.Catalog is null) {
        _pendingMessages.Add(message);
      }
      else {
        Flush();
        WriteMessage(message);
      }
    }

    private void WriteMessage(PendingMessage message) {
      if (!IsValidLevel(message.Level)) {
        return;
      }

      WriteToFile(message.Level, message.Text);

      // Audit entries are skipped once the database has been released.
      if (!string.IsNullOrEmpty(message.AuditLogText) && _session.Database != null) {
        _session.Database.AddNewAuditLog(LogHelper.CreateAuditLog(message.Level, message.AuditLogText, _session.Service, _session.Catalog));
      }
    }

    private void WriteToFile(LogLevel level, string text) {
      // Shows "companyCode-code" only when both values are present, otherwise "?".
      string partner = "?";
      if (!string.IsNullOrEmpty(_session.Catalog?.PartnerCompanyCode)) {
        if (!string.IsNullOrEmpty(_session.Catalog?.PartnerCode)) {
          partner = string.Format("{0}-{1}", _session.Catalog.PartnerCompanyCode, _session.Catalog.PartnerCode);
        }
      }

      string contract = "?";
      if (!string.IsNullOrEmpty(_session.Catalog?.ContractCode)) {
        contract = _session.Catalog.ContractCode;
      }

      _logWriter.WriteLine(LogHelper.BuildLine(level, contract, partner, _session.Id, _session.Service, text));
    }

    private class PendingMessage {
      public PendingMessage(LogLevel level) : this(level, null, null) {
      }

      public PendingMessage(LogLevel level, string text) : this(level, text, null) {
      }

      public PendingMessage(LogLevel level, string text, string auditLogText) {
        Text = text;
        Level = level;
        AuditLogText = auditLogText;
      }

      public string Text { get; set; }
      public LogLevel Level { get; set; }
      public string AuditLogText { get; set; }
    }
  }
}
