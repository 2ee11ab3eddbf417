/*
 * Tests of Session run against the store through StoreProxy: how its logger holds lines until the
 * login names a catalog and then applies the filter of TestEnv.Settings, how transaction locks are
 * shared between sessions, how new contact ids are numbered, and how the log writer archives
 * dta.log on a new day and LogFlowWriter removes old flow folders.
 */
using System;
using System.IO;
using System.Linq;
using GBasic;
using GDta.GDeclaration;
using Xunit;

namespace GWSDTAService.Tests {
  public class SessionTests : TestEnv {
    /// <summary>
    /// The defaults are the CL1 login, whose catalog CT1 is the one the filter in TestEnv.Settings
    /// traces from Debug.
    /// </summary>
    private Session Open(EContractorService service = EContractorService.EGetVersion, string client = "CL1", string user = "user1", string password = "pw1") {
      var session = NewSession(new StoreProxy());
      session.Open(service, Header(client, user, password));
      return session;
    }

    [Fact]
    public void LoggerHoldsLinesUntilTheCatalogIsKnownAndAppliesTheFilters() {
      var filtered = Open();
      // This login's catalog matches no filter, so its lines follow the default level Info.
      var plain = Open(client: "CL4", user: "user4", password: "pw4");
      plain.Logger.Trace(LogLevel.Info, "plain info");
      var refused = NewSession(new StoreProxy());
      // A refused login leaves the catalog unknown, so the logger keeps holding its lines and none
      // reaches the file before Close.
      Assert.ThrowsAny<Exception>(() => refused.Open(EContractorService.EGetVersion, Header(password: "bad")));
      refused.Logger.Trace(LogLevel.Error, "refused error");
      Assert.Empty(LogLines(refused));
      filtered.Close();
      plain.Close();
      refused.Close();

      // Lines traced before the login carry the partner the login found.
      Assert.Contains(LogLines(filtered), l => l.Contains("VERBOSE 1-P1     CT1") && l.EndsWith("Session started"));
      Assert.Contains(LogLines(filtered), l => l.Contains("DEBUG") && l.Contains("Database: Search catalog definition for clientId 'CL1' (found"));
      // Only the message part after the line's prefix is compared, which shows that the Verbose
      // and Debug lines of this session's start were not written.
      Assert.Equal(new[] { "plain info" }, LogLines(plain).Select(l => l.Substring(l.IndexOf("GetVersion") + 17)));
      // Close writes the held lines of a session without a catalog with "?" for partner and
      // catalog, and the Error level appears as FAILURE.
      Assert.Single(LogLines(refused), l => l.Contains("FAILURE ?        ?") && l.EndsWith("refused error"));
    }

    [Fact]
    public void LockTransactionRefusesAHeldIdUntilItIsUnlocked() {
      var first = Open(EContractorService.EBookOrders);
      var second = Open(EContractorService.EBookOrders);
      var otherService = Open(EContractorService.ECancelItems);
      // Locks are kept per service: the ECancelItems session can take id 42 while an EBookOrders
      // session holds it, but a second EBookOrders session gets LockException.
      first.LockTransaction("42");
      otherService.LockTransaction("42");
      Assert.Throws<LockException>(() => second.LockTransaction("42"));
      first.UnlockTransaction("42");
      // Once the first holder unlocks, the same id can be locked again.
      second.LockTransaction("42");
      second.UnlockTransaction("42");
      otherService.UnlockTransaction("42");
      first.Close();
      second.Close();
      otherService.Close();
    }

    [Fact]
    public void NewContactIdsFollowTheLastStoredOne() {
      var session = Open();
      var company = new GBString("1");
      var cashDesk = new GBString("C7");
      // Each call stores the id it gives, so the next call answers a number one higher; the ids
      // start with the cash-desk code.
      Assert.Equal("C70000042", Synchronizer.GetNewContactId(company, cashDesk, session.Database, session.Logger));
      Assert.Equal("C70000043", Synchronizer.GetNewContactId(company, cashDesk, session.Database, session.Logger));
      session.Close();
    }

    [Fact]
    public void LogIsArchivedOnANewDayAndOldFlowFoldersAreCleaned() {
      GC.Collect();
      GC.WaitForPendingFinalizers();
      var log = Path.Combine(LogPath, "dta.log");
      Log.WriteLine("written yesterday");
      var yesterday = DateTime.Today.AddDays(-1);
      // Dating dta.log back to yesterday makes the next WriteLine start a new day: the old file is
      // renamed with yesterday's date as suffix and a fresh dta.log takes the new line.
      File.SetLastWriteTime(log, yesterday.AddHours(12));
      Log.WriteLine("written today");
      Assert.EndsWith("written yesterday", File.ReadAllText(log + "." + yesterday.ToString("yyyy-MM-dd")).Trim());
      Assert.Equal("written today", File.ReadAllText(log).Trim());

      var old = Directory.CreateDirectory(Path.Combine(LogPath, "flow", "GetVersion", "1-P1-old"));
      var recent = Directory.CreateDirectory(Path.Combine(LogPath, "flow", "GetVersion", "1-P1-recent"));
      // The folder last written two days ago is removed by CleanDirectories, the one of yesterday
      // is kept.
      Directory.SetLastWriteTime(old.FullName, DateTime.Today.AddDays(-2));
      Directory.SetLastWriteTime(recent.FullName, DateTime.Today.AddDays(-1));
      Flow.CleanDirectories();
      Assert.False(Directory.Exists(old.FullName));
      Assert.True(Directory.Exists(recent.FullName));
    }
  }
}
