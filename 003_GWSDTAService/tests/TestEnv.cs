using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GBasic;
using GDta;
using GDta.GDeclaration;
using GDta.GDTAPersist;
using GWSDTACommon;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GWSDTAService.Tests {
  /// <summary>
  /// What the tests share: one set of settings for the process (the log writers keep the first
  /// they get), and a fresh copy of data/GDta.xml for each test, read through a G7.ini of its own.
  /// </summary>
  public abstract class TestEnv {
    public static readonly string LogPath = Path.Combine(Path.GetTempPath(), "gwsdta-tests-" + Guid.NewGuid().ToString("N"));

    public static readonly ApplicationSettings Settings = new ApplicationSettings(LogPath, 2, LogLevel.Info, true, "", true,
      new[] { new LogFilter(new LogFilterElement { Catalog = "CT1", LogLevel = LogLevel.Debug }) });

    protected readonly string DataPath;

    protected TestEnv() {
      var dir = Path.Combine(LogPath, "data-" + Guid.NewGuid().ToString("N"));
      Directory.CreateDirectory(dir);
      DataPath = Path.Combine(dir, "GDta.xml");
      // Each test talks to a 370 system of its own: the stand-in keeps one per address.
      File.WriteAllText(DataPath, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "GDta.xml")).Replace("/ac370", "/ac370-" + Guid.NewGuid()));
      File.WriteAllText(Path.Combine(dir, "G7.ini"), "[Paths]\nGLocalPath=local\n[Data]\nGDta=GDta.xml\n");
      Environment.SetEnvironmentVariable("G7INI", Path.Combine(dir, "G7.ini"));
      Assert.True(new GBGlobal().GB.Init(true));
      Assert.True(GGDta.Init());
    }

    internal static LogWriter Log => LogWriter.GetInstance(Settings);
    internal static LogFlowWriter Flow => LogFlowWriter.GetInstance(Settings);

    public static AuthenticationHeader Header(string client = "CL1", string user = "user1", string password = "pw1", string contractor = "1") {
      return new AuthenticationHeader { ClientId = client, UserName = user, Password = password, ContractorId = contractor };
    }

    public static Session NewSession(IApplicationProxy proxy) {
      return new Session(proxy, Log, Flow, Settings);
    }

    /// <summary>
    /// The lines of dta.log and of its archives that a session wrote.
    /// </summary>
    public static List<string> LogLines(Session session) {
      return Directory.GetFiles(LogPath, "dta.log*").SelectMany(File.ReadAllLines).Where(l => l.Contains(" " + session.Id + " ")).ToList();
    }

    public static System.Data.DataTable Table(string name) {
      return GStore.Get("GDta").Data.Tables[name];
    }
  }

  /// <summary>
  /// Configs straight from the store.
  /// </summary>
  public class StoreProxy : IApplicationProxy {
    public Config GetConfig(string companyCode) => Config.Retrieve(companyCode, null);
    public PublishedTicket GetPublishedTicket(string productId, string consumerCategoryId, string priceCategoryId, CatalogDefinition catalog, Database database, ILogger logger) => null;
    public PublishedTicket GetPublishedTicket(GDta.GDTAPersist.TicketOrderItem ticketOrderItem, CatalogDefinition catalog, Database database, ILogger logger) => null;
  }

  public class ListLogger : ILogger {
    public readonly List<string> Lines = new List<string>();
    public void Trace(LogLevel level, string msg) => Lines.Add(level + " " + msg);
    public void TraceException(LogLevel level, Exception ex) => Lines.Add(level + " " + ex.Message);
    public bool IsValidLevel(LogLevel level) => true;
  }
}
