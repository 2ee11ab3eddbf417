using System;
using System.Linq;
using GBasic;
using GDta.GDeclaration;
using Xunit;

namespace GWSDTAService.Tests {
  public class SessionTests : TestEnv {
    private Session Open(EContractorService service = EContractorService.EGetVersion, string client = "CL1", string user = "user1", string password = "pw1") {
      var session = NewSession(new StoreProxy());
      session.Open(service, Header(client, user, password));
      return session;
    }

    [Theory]
    [InlineData("CL1", "user1", "bad", "1", "Login error (ClientId=CL1; UserName=user1)")]
    [InlineData("CL2", "user2", "pw2", "2", "Login error (partner not found)")]
    [InlineData("CL3", "user3", "pw3", "8", "Login error (invalid contractorId 8)")]
    [InlineData("CL3", "user3", "pw3", "9", "Login error (config not found)")]
    public void OpenRefusesTheFirstFailingLoginCheck(string client, string user, string password, string contractor, string message) {
      var session = NewSession(new StoreProxy());
      var ex = Assert.Throws<Exception>(() => session.Open(EContractorService.EGetVersion, Header(client, user, password, contractor)));
      session.Close();
      Assert.Equal(message, ex.Message);
    }

    [Fact]
    public void LoggerHoldsLinesUntilTheCatalogIsKnownAndAppliesTheFilters() {
      var filtered = Open();
      var plain = Open(client: "CL4", user: "user4", password: "pw4");
      plain.Logger.Trace(LogLevel.Info, "plain info");
      var refused = NewSession(new StoreProxy());
      Assert.ThrowsAny<Exception>(() => refused.Open(EContractorService.EGetVersion, Header(password: "bad")));
      refused.Logger.Trace(LogLevel.Error, "refused error");
      Assert.Empty(LogLines(refused));
      filtered.Close();
      plain.Close();
      refused.Close();

      // Lines traced before the login carry the partner the login found.
      Assert.Contains(LogLines(filtered), l => l.Contains("VERBOSE 1-P1     CT1") && l.EndsWith("Session started"));
      Assert.Contains(LogLines(filtered), l => l.Contains("DEBUG") && l.Contains("Database: Search catalog definition for clientId 'CL1' (found"));
      Assert.Equal(new[] { "plain info" }, LogLines(plain).Select(l => l.Substring(l.IndexOf("GetVersion") + 17)));
      Assert.Single(LogLines(refused), l => l.Contains("FAILURE ?        ?") && l.EndsWith("refused error"));
    }

    [Fact]
    public void LockTransactionRefusesAHeldIdUntilItIsUnlocked() {
      var first = Open(EContractorService.EBookOrders);
      var second = Open(EContractorService.EBookOrders);
      first.LockTransaction("42");
      Open(EContractorService.ECancelItems).LockTransaction("42");
      Assert.Throws<LockException>(() => second.LockTransaction("42"));
      first.UnlockTransaction("42");
      second.LockTransaction("42");
      second.UnlockTransaction("42");
    }

    [Fact]
    public void NewContactIdsFollowTheLastStoredOne() {
      var session = Open();
      var company = new GBString("1");
      var cashDesk = new GBString("C7");
      Assert.Equal("C70000042", Synchronizer.GetNewContactId(company, cashDesk, session.Database, session.Logger));
      Assert.Equal("C70000043", Synchronizer.GetNewContactId(company, cashDesk, session.Database, session.Logger));
    }
  }
}
