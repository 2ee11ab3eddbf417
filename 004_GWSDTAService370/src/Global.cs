namespace GWSDTAService370 {
  using System;
  using System.IO;
  using System.Linq;
  using System.Web;
  using System.Web.Configuration;

  using GBasic;
  using GDta;
  using GDta.GDeclaration;
  using GWSDTAService;

  /// <summary>
  /// The application: Application_Start reads web.config and starts the service; each call of the
  /// web service makes its session here.
  /// </summary>
  public class Global : HttpApplication {
    private static ApplicationSettings _settings;
    private static LogWriter _logWriter;
    private static LogFlowWriter _flowWriter;

    public static IApplicationProxy AppProxy { get; private set; }

    /// <summary>
    /// appSettings: LogPath (relative to the site), LogArchives, LogLevel, LogFlow, Dsn,
    /// UseSqlTransaction; section logSettings: the log filters.
    /// </summary>
    protected void Application_Start(object sender, EventArgs e) {
      var app = WebConfigurationManager.AppSettings;
      Start(new ApplicationSettings(
        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, app["LogPath"] ?? "log"),
        int.Parse(app["LogArchives"] ?? "7"),
        app["LogLevel"] == null ? LogWriter.DefaultLogLevel : (LogLevel)Enum.Parse(typeof(LogLevel), app["LogLevel"], true),
        bool.Parse(app["LogFlow"] ?? "false"),
        app["Dsn"],
        bool.Parse(app["UseSqlTransaction"] ?? "true"),
        LogFilter.FromSection(WebConfigurationManager.GetSection("logSettings") as LogSettingsSection)));
    }

    /// <summary>
    /// Opens the libraries (G7.ini beside the site's bin, or the one G7INI names), makes the log
    /// writers, reads the configs in a session of its own and hands them to each component.
    /// </summary>
    public static void Start(ApplicationSettings settings) {
      var gb = new GBGlobal().GB;
      if (!gb.Init(true) || !GGDta.Init()) {
        throw new Exception("Application_Start: " + gb.Error);
      }

      _settings = settings;
      _logWriter = LogWriter.GetInstance(settings);
      _flowWriter = LogFlowWriter.GetInstance(settings);

      var session = new Session(null, _logWriter, _flowWriter, settings);
      try {
        session.Open(EContractorService.EApplicationStart);
        var configs = session.Database.GetAllConfigs().ToList();
        AppProxy = new ApplicationProxy(configs);
        foreach (var component in new[] { ApplicationComponent.GetInstance() }) {
          component.Start(configs, session.Database, session.Logger);
        }

        _flowWriter.CleanDirectories();
      }
      finally {
        session.Close();
      }
    }

    public static Session CreateSession() {
      return new Session(AppProxy, _logWriter, _flowWriter, _settings);
    }
  }
}
