/*
 * Provides process-wide coordination and logging services for the DTA service. Synchronizer hands
 * out contact ids, reservation numbers and session ids, and it keeps a set of locked transaction
 * ids, all guarded by static locks. LogWriter appends formatted lines to dta.log and rotates it
 * into dated archives. LogFlowWriter stores raw request and response payloads as files grouped by
 * service and partner request, and LogFlowLogger is the per-session front end that names and
 * serializes them. LogHelper formats the fixed-width log line and the audit record, and
 * MessageBuilder assembles the message text. Both writers are singletons built from the first
 * ApplicationSettings passed to GetInstance.
 */
namespace GWSDTAService {
  using System;
  using System.Collections.Generic;
  using System.IO;
  using System.Linq;
  using System.Xml.Serialization;

  using GBasic;

  using GDta;
  using GDta.GDeclaration;

  using GDta.GDTAPersist;

  using static GlobalModule;

  internal class Synchronizer {
    /// <summary>
    /// Running counter for NewSessionId; it is only ever incremented and never reset.
    /// </summary>
    private static ulong _sessionCount = 0;
    /// <summary>
    /// Caches the last issued contact number per "companyCode-cashDeskCode" key, so the database is
    /// read only for the first request per key.
    /// </summary>
    private static readonly GCollectionLong _lastPersonIDList = new GCollectionLong();
    private static readonly GCollectionString _lockList = new GCollectionString();
    private static readonly object _reservationLock = new object();

    /// <summary>
    /// Computed once when the static fields initialise, so a process that keeps running past New
    /// Year still measures from the previous 1 January.
    /// </summary>
    private static readonly DateTime _sessionIdRefDate = new DateTime(DateTime.Today.Year, 1, 1);

    /// <summary>
    /// Reads the cached number, or the database value when the cache has none (FindItem giving 0),
    /// then stores the incremented value back. It returns the cash desk code followed by the new
    /// number padded to seven digits, e.g. desk "K1" with last number 41 gives "K10000042" and
    /// caches 42.
    /// </summary>
    public static string GetNewContactId(GBString companyCode, GBString cashDeskCode, Database db, ILogger logger) {
      lock (_lastPersonIDList) {
        long result = _lastPersonIDList.FindItem(companyCode.Value + "-" + cashDeskCode.Value);
        if (result == 0) {
          result = db.GetLastContactId(companyCode, cashDeskCode);
        }
        else {
          _lastPersonIDList.Remove(companyCode.Value + "-" + cashDeskCode.Value);
        }

        // Warns as the counter nears the seven-digit range; past 9999999 the format simply widens
        // the number.
        if (9999000L < result) {
          logger.Trace(LogLevel.Warning, string.Format("GetNewContactId: lastContactId is hight ({0}-{1}{2:0000000})", companyCode.Value, cashDeskCode.Value, result));
        }

        _lastPersonIDList.Add(result + 1, companyCode.Value + "-" + cashDeskCode.Value);
        return string.Format("{0}{1:0000000}", cashDeskCode.Value, result + 1);
      }
    }

    /// <summary>
    /// Serialises calls to GB.InternalRef so concurrent requests never call it at the same time.
    /// </summary>
    public static string GetNewReservationNumber() {
      lock (_reservationLock) {
        double result = GB.InternalRef();
        return result.ToString();
      }
    }

    /// <summary>
    /// Adds the id to the lock set only when it is absent, so exactly one caller gets true until
    /// Unlock removes it. The finally block logs the outcome after the lock is released.
    /// </summary>
    public static bool Lock(string transactionID, ILogger logger) {
      bool done = false;
      try {
        lock (_lockList) {
          if (!_lockList.ExistItem(transactionID)) {
            _lockList.Add(transactionID, transactionID);
            done = true;
          }

          return done;
        }
      }
      finally {
        logger.Trace(
          LogLevel.Debug,
          new MessageBuilder("Synchronizer: try to lock transaction", transactionID).AppendProcessResult(done)
        );
      }
    }

    /// <summary>
    /// Removing an id that isn't locked is silently ignored and not logged.
    /// </summary>
    public static void Unlock(string transactionID, ILogger logger) {
      bool done = false;
      lock (_lockList) {
        if (_lockList.ExistItem(transactionID)) {
          _lockList.Remove(transactionID);
          done = true;
        }
      }

      if (done) {
        logger.Trace(LogLevel.Debug, new MessageBuilder("Synchronizer: unlock transaction", transactionID));
      }
    }

    /// <summary>
    /// Shares the _lockList monitor with Lock and Unlock. The id is the minutes since the reference
    /// date, rounded up, times 10000 plus the counter: 89.5 minutes with counter 3 gives 90*10000+3
    /// = 900003. Once the counter passes 9999 it spills into the minute digits.
    /// </summary>
    public static ulong NewSessionId() {
      lock (_lockList) {
        _sessionCount++;
        TimeSpan span = DateTime.Now - _sessionIdRefDate;
        return Convert.ToUInt64(Math.Ceiling(span.TotalMinutes)) * 10000 + _sessionCount;
      }
    }

    /// <summary>
    /// Private, so the class is used only through its static members.
    /// </summary>
    private Synchronizer() {
    }
  }

  /// <summary>
  /// Per-session writer of raw payloads. Each direction gets its own file-name prefix, and all
  /// files of one request share a folder named
  /// "&lt;partnerCompanyCode&gt;-&lt;partnerCode&gt;-&lt;requestId&gt;".
  /// </summary>
  public class LogFlowLogger {
    private readonly EContractorService _service;
    private readonly LogFlowWriter _writer;
    private readonly GPartner _partner;

    public LogFlowLogger(EContractorService service, GPartner partner, LogFlowWriter writer) {
      _service = service;
      _writer = writer;
      _partner = partner;
    }

    public bool Active {
      get { return _writer.Active; }
    }

    public void TraceFromBookerFlow(string requestId, object o) {
      // Checked here as well as in the inner overload, so nothing is built or serialized when flow
      // logging is off.
      if (!Active) {
        return;
      }

      TraceFromBookerFlow(requestId, string.Empty, o);
    }

    /// <summary>
    /// A booker request id extends the prefix, e.g. "FromBooker-B7"; an empty one leaves just
    /// "FromBooker".
    /// </summary>
    public void TraceFromBookerFlow(string requestId, string bookerRequestId, object o) {
      if (!Active) {
        return;
      }

      string id = "FromBooker";
      if (!string.IsNullOrEmpty(bookerRequestId)) {
        id += "-" + bookerRequestId;
      }

      WriteFlow(requestId, id, o);
    }

    public void TraceToBookerFlow(string requestId, object o) {
      if (!Active) {
        return;
      }

      TraceToBookerFlow(requestId, string.Empty, o);
    }

    public void TraceToBookerFlow(string requestId, string bookerRequestId, object o) {
      if (!Active) {
        return;
      }

      string id = "ToBooker";
      if (!string.IsNullOrEmpty(bookerRequestId)) {
        id += "-" + bookerRequestId;
      }

      WriteFlow(requestId, id, o);
    }

    public void TraceFromVendorFlow(string requestId, object o) {
      if (!Active) {
        return;
      }

      WriteFlow(requestId, "FromVendor", o);
    }

    public void TraceToVendorFlow(string requestId, object o) {
      if (!Active) {
        return;
      }

      WriteFlow(requestId, "ToVendor", o);
    }

    /// <summary>
    /// Strings are written as given, and other objects are XML-serialized first. The file name
    /// combines the flow prefix with the GBDate string and ends in ".xml".
    /// </summary>
    private void WriteFlow(string requestId, string flowId, object o) {
      string xml;
      if (o is string) {
        xml = o.ToString();
      }
      else {
        xml = Serialize(o);
      }

      var name = string.Format("{0}-{1}.xml", flowId, new GBDate().DateTimeFormatStringDB());
      _writer.WriteFlow(LogHelper.GetServiceName(_service), GetPartnerRequestId(requestId), name, xml);
    }

    private string GetPartnerRequestId(string requestId) {
      return string.Format("{0}-{1}-{2}", _partner.CompanyCode, _partner.Code, requestId);
    }

    /// <summary>
    /// Returns an empty string for null or for any type XmlSerializer can't handle, so a bad
    /// payload never throws into the request.
    /// </summary>
    private static string Serialize(object obj) {
      if (obj == null) {
        return string.Empty;
      }

      try {
        var mstream = new MemoryStream();
        var xmlWriter = new System.Xml.XmlTextWriter(mstream, System.Text.Encoding.UTF8);
        var xmlSerializer = new XmlSerializer(obj.GetType());

        xmlSerializer.Serialize(xmlWriter, obj);
        // Gets the stream back through the writer's BaseStream before reading all of its bytes as
        // UTF-8 text.
        mstream = (MemoryStream) xmlWriter.BaseStream;

        var utf = new System.Text.UTF8Encoding();
        return utf.GetString(mstream.ToArray());
      }
      catch {
        return string.Empty;
      }
    }
  }

  public class LogFlowWriter {
    private static LogFlowWriter _instance;

    private readonly string _folderPath;
    private readonly string _flowFolderPath;
    private readonly int _archives;

    /// <summary>
    /// The first settings passed in win; later calls return the same instance and ignore their
    /// argument.
    /// </summary>
    internal static LogFlowWriter GetInstance(ApplicationSettings settings) {
      if (_instance == null) {
        _instance = new LogFlowWriter(settings);
      }

      return _instance;
    }

    private LogFlowWriter(ApplicationSettings settings) {
      Active = settings.LogFlow;
      _folderPath = settings.LogPath;
      _flowFolderPath = Path.Combine(_folderPath, "flow");
      _archives = settings.LogArchives;
    }

    public bool Active { get; private set; }

    /// <summary>
    /// Creates the "flow/&lt;service&gt;/&lt;request folder&gt;" path on demand and appends to the
    /// file. Every I/O error is swallowed, so flow logging can't fail a request.
    /// </summary>
    public void WriteFlow(string service, string directoryName, string fileName, string msg) {
      if (!Active) {
        return;
      }

      try {
        string path = Path.Combine(_flowFolderPath, service, directoryName);
        if (!Directory.Exists(path)) {
          Directory.CreateDirectory(path);
        }

        using (StreamWriter w = File.AppendText(Path.Combine(path, fileName))) {
          w.WriteLine(msg);
          w.Flush();
          w.Close();
        }
      }
      catch {}
    }

    /// <summary>
    /// Deletes request folders that are at least _archives days old, counted by creation day, and
    /// returns how many it deleted. With _archives 3, a folder created on the 10th goes from the
    /// 13th on. Only folders under a known service name are touched, and deletions that fail are
    /// skipped and not counted.
    /// </summary>
    public int CleanDirectories() {
      int count = 0;
      if (Active && 0 < _archives && Directory.Exists(_flowFolderPath)) {
        // service => enum name
        var services = new Dictionary<string, string>();
        foreach (string name in Enum.GetNames(typeof(EContractorService))) {
          // Enum names minus their first character match the folder names produced by
          // LogHelper.GetServiceName.
          services.Add(name.Substring(1), name);
        }

        foreach (string path in Directory.GetDirectories(_flowFolderPath)) {
          if (!services.ContainsKey(new DirectoryInfo(path).Name)) {
            continue;
          }

          foreach (string partnerPath in Directory.GetDirectories(path)) {
            DateTime d = new DirectoryInfo(partnerPath).CreationTime;
            if (new DateTime(d.Year, d.Month, d.Day).AddDays(_archives) <= DateTime.Today) {
              try {
                Directory.Delete(partnerPath, true);
                count++;
              }
              catch {}
            }
          }
        }
      }

      return count;
    }
  }

  public static class LoggerExtensions {
    /// <summary>
    /// Lets any ILogger take a MessageBuilder by logging its formatted string.
    /// </summary>
    public static void Trace(this ILogger logger, LogLevel level, MessageBuilder builder) {
      logger.Trace(level, builder.ToString());
    }
  }
  
  public static class LogHelper {
    /// <summary>
    /// Builds one line as date-time, then fixed-width columns for level (8), partner (9), contract
    /// (6), correlation id (13) and service (17), then the message.
    /// </summary>
    public static string BuildLine(LogLevel level, string contract, string partner, string correlationId, EContractorService service, string msg) {
      var builder = new System.Text.StringBuilder();
      builder.Append(string.Format("{0} ", DateTime.Now));
      builder.Append(HeadToString(LevelToString(level), 8));
      builder.Append(HeadToString(partner, 9));
      builder.Append(HeadToString(contract, 6));
      builder.Append(HeadToString(correlationId, 13));
      builder.Append(HeadToString(GetServiceName(service), 17));
      builder.Append(msg);
      return builder.ToString();
    }

    /// <summary>
    /// Each partner or contract field becomes "?" when the catalog or that value is missing, so
    /// audit entries can be written before login completes.
    /// </summary>
    public static GAuditLog CreateAuditLog(LogLevel level, string state, EContractorService service, CatalogDefinition catalog) {
      return new GAuditLog {
        Partner_CompanyCode = { Value = catalog?.PartnerCompanyCode ?? "?"},
        Partner_Code = { Value = catalog?.PartnerCode ?? "?"},
        Contract_CompanyCode = { Value = catalog?.ContractCompanyCode ?? "?"},
        Contract_Code = { Value = catalog?.ContractCode ?? "?"},
        Service = service,
        LogType = ToLogType(level),
        State = { Value = state }
      };
    }

    /// <summary>
    /// Strips the first character of the enum member name; this form is used for log columns, flow
    /// folders and transaction ids.
    /// </summary>
    public static string GetServiceName(EContractorService service) {
      return Enum.GetName(typeof(EContractorService), service).Substring(1);
    }

    /// <summary>
    /// Debug and Verbose both map to the Debug audit type; any value outside the five levels
    /// throws.
    /// </summary>
    private static ELogType ToLogType(LogLevel level) {
      switch (level) {
        case LogLevel.Debug:
        case LogLevel.Verbose:
          return ELogType.Debug;
        case LogLevel.Info:
          return ELogType.Information;
        case LogLevel.Warning:
          return ELogType.Warning;
        case LogLevel.Error:
          return ELogType.Error;
        default:
          throw new ArgumentOutOfRangeException("level");
      }
    }

    /// <summary>
    /// Truncates to one less than the width and then pads, so each column ends in at least one
    /// space: "WARNING" in 8 becomes "WARNING ".
    /// </summary>
    private static string HeadToString(string head, int size) {
      return head.UnNullify().Truncate(size - 1).PadRight(size);
    }

    /// <summary>
    /// Error is shown as "FAILURE"; the other levels appear as their upper-case names, e.g. "INFO".
    /// </summary>
    private static string LevelToString(LogLevel level) {
      if (level == LogLevel.Error) {
        return "FAILURE";
      }

      return level.ToString().ToUpper();
    }
  }

  public class LogWriter {
    public const LogLevel DefaultLogLevel = LogLevel.Info;
    
    private static LogWriter _instance;
    
    private readonly int _minLevel;
    private readonly string _folderPath;
    private readonly string _filePath;
    private readonly int _archives;

    private readonly object _lock = new object(); 

    /// <summary>
    /// Like LogFlowWriter, only the first settings are used.
    /// </summary>
    internal static LogWriter GetInstance(ApplicationSettings settings) {
      if (_instance == null) {
        _instance = new LogWriter(settings);
      }

      return _instance;
    }
    
    private LogWriter(ApplicationSettings settings) {
      Filters = settings.Filters;
      // The threshold is capped at Info: a configured Warning or Error still gives min(2, 3 or 4)
      // = 2, so Info and above are always written unless a filter decides otherwise.
      _minLevel = Math.Min((int)LogLevel.Info, (int)settings.LogLevel);
      _folderPath = settings.LogPath;
      _filePath = Path.Combine(_folderPath, "dta.log");
      _archives = settings.LogArchives;
    }

    public bool IsValidLevel(LogLevel level) {
      return (int)level >= _minLevel;
    }

    public IEnumerable<LogFilter> Filters { get; }

    /// <summary>
    /// Serialised by _lock, since sessions on different threads share this one instance. The steps
    /// are: make the folder, rotate the old file, append, and stamp the creation time of a new
    /// file. All errors are swallowed.
    /// </summary>
    public void WriteLine(string msg) {
      lock (_lock) {
        try {
          var now = DateTime.Now;
          Directory.CreateDirectory(_folderPath);

          MakeArchi(now.Date);

          bool exists = File.Exists(_filePath);
          using (StreamWriter w = File.AppendText(_filePath)) {
            w.WriteLine(msg);
            w.Flush();
            w.Close();
          }

          if (!exists) {
            // MakeArchi decides rotation from the creation date, so a newly started file is
            // stamped with the time of its first write.
            File.SetCreationTime(_filePath, now);
          }
        }
        catch {
        }
      }
    }

    /// <summary>
    /// When _archives is not 0, a file created before today is renamed to "dta.log.YYYY-MM-DD" for
    /// its creation date. When _archives is 0 or more, the oldest archives are then deleted down to
    /// _archives files. So 0 deletes every archive without rotating, and a negative value rotates
    /// but never deletes.
    /// </summary>
    private void MakeArchi(DateTime today) {
      if (_archives != 0 && File.Exists(_filePath)) {
        DateTime dateCreation = File.GetCreationTime(_filePath).Date;
        if (dateCreation < today) {
          try {
            File.Move(_filePath, GetArchiveFilePath(dateCreation));
          } catch {
          }
        }
      }

      if (_archives > -1) {
        string[] paths = Directory.GetFiles(_folderPath, "dta.log.2*", SearchOption.TopDirectoryOnly);
        if (paths.Length > _archives) {
          // Names share the "dta.log." prefix and end in a zero-padded date, so sorting them by
          // name puts them in date order, oldest first; with _archives 2 and five files, indexes 0
          // to 2 are deleted.
          Array.Sort(paths);
          for (int idx = 0; idx <= paths.Length - _archives - 1; idx++) {
            try {
              File.Delete(paths[idx]);
            }
            catch {
            }
          }
        }
      }
    }

    private string GetArchiveFilePath(DateTime d) {
      return string.Format("{0}.{1}-{2:00}-{3:00}", _filePath, d.Year, d.Month, d.Day);
    }
  }

  /// <summary>
  /// Formats a message followed by its non-blank extra infos in parentheses, e.g. "Synchronizer:
  /// unlock transaction (T1)"; with no infos the message stands alone.
  /// </summary>
  public class MessageBuilder {
    private readonly string _message;
    private readonly List<string> _infos = new List<string>();
    
    public MessageBuilder(string message) {
      _message = message;
    }

    public MessageBuilder(string message, params string[] infos) {
      _message = message;
      if (infos != null) {
        _infos.AddRange(infos);
      }
    }
    
    public MessageBuilder Append(string info, params string[] infos) {
      _infos.Add(info);
      if (infos != null) {
        _infos.AddRange(infos);
      }

      return this;
    }

    public MessageBuilder AppendElapsed(System.Diagnostics.Stopwatch watch) {
      // The "ss" format shows only the seconds part of the TimeSpan, so 75.3 s is printed as
      // "15.30s".
      _infos.Add(string.Format("duration={0:ss\\.ff}s", watch.Elapsed));
      return this;
    }

    public MessageBuilder AppendFailure() {
      _infos.Add("failure");
      return this;
    }
    
    public MessageBuilder AppendProcessResult(bool done) {
      _infos.Add(done ? "done" : "failed");
      return this;
    }
    
    /// <summary>
    /// When not done and error is null, nothing is added.
    /// </summary>
    public MessageBuilder AppendProcessResult(bool done, GError error) {
      if (done) {
        _infos.Add("done");
      }
      else if (!(error is null)) {
        _infos.Add(error.ToString());
      }

      return this;
    }

    public MessageBuilder AppendSearchResult(object obj) {
      _infos.Add(obj == null ? "not found" : "found");
      return this;
    }

    /// <summary>
    /// May enumerate items up to three times through Count().
    /// </summary>
    public MessageBuilder AppendSearchResult<T>(IEnumerable<T> items) {
      if (items == null || items.Count() == 0) {
        _infos.Add("no item found");
      } else if (items.Count() == 1) {
        _infos.Add("1 item found");
      } else {
        _infos.Add(string.Format("{0} items found", items.Count()));
      }

      return this;
    }

    public MessageBuilder AppendItemCount(int count) {
      // Only counts above 1 get the plural, so 0 prints "0 item".
      string ps = count > 1 ? "s" : string.Empty;
      _infos.Add(string.Format("{0} item{1}", count, ps));
      return this;
    }

    public override string ToString() {
      var infos = _infos.Where(info => !string.IsNullOrWhiteSpace(info)).Select(info => info.ToString());
      
      var adds = string.Empty;
      if (infos.Any()) {
        adds = string.Format(" ({0})", string.Join(", ", infos));
      }
      
      return string.Format("{0}{1}", _message, adds);
    }
  }
}
