/*
 * Tests of the lookups the 370 application gives its sessions: the published-ticket cache of
 * PublishedTicketProxy, the checks ApplicationComponent.Start makes on each config it is given,
 * and the web cash desk a SessionProxy finds by company, seller or cash-desk numbers. Each test
 * works on the fresh copy of the data TestEnv prepares, and opens and closes its own Session.
 */
using System.Collections.Generic;
using GDta.GDeclaration;
using GDta.GDTAPersist;
using GWSDTAService370;
using Xunit;

namespace GWSDTAService.Tests {
  public class ProxyTests : TestEnv {
    [Fact]
    public void PublishedTicketsAreReloadedForANewerCatalog() {
      var session = NewSession(new StoreProxy());
      session.Open(EContractorService.EBookOrders, Header());
      var catalog = session.Catalog;
      var proxy = new PublishedTicketProxy();
      // The local function fixes the consumer and price categories, so each call differs only by
      // product and all calls go through the same proxy and its cache.
      PublishedTicket Get(string product) => proxy.GetPublishedTicket(product, "ADULT", "STD", catalog, session.Database, session.Logger);

      Assert.Equal("T1D", Get("DAY").TicketTypeCode);
      // Changing the stored row after the first read shows whether the next read comes from the
      // cache or from the data.
      Table("PublishedTicket").Rows[0]["TicketTypeCode"] = "T1X";
      Assert.Equal("T1D", Get("DAY").TicketTypeCode);
      // A later insert date makes the catalog newer; CatalogKey ignores the date, so this catalog
      // finds the cached repository and replaces it by a fresh read that sees the changed row.
      catalog.CatalogInsertDate = catalog.CatalogInsertDate.AddDays(1);
      Assert.Equal("T1X", Get("DAY").TicketTypeCode);
      // A product with no stored published ticket gives null rather than an exception.
      Assert.Null(Get("YEAR"));
      session.Close();
    }

    [Fact]
    public void StartWarnsOfEachProblemOfA370Config() {
      var logger = new ListLogger();
      var bad = new Config370 { ACType = EControlType.eAC_370, CompanyCode = "2", Url = "" };
      var good = Config.Retrieve("1", null);
      var other = new Config { ACType = EControlType.ECT_None, CompanyCode = "3" };

      // The bad 370 config draws one warning per problem and no "System initialized" line, while
      // the ECT_None config draws nothing.
      ApplicationComponent.GetInstance().Start(new[] { bad, good, other }, null, logger);
      Assert.Equal(new[] {
        "Warning Application_Start: [370] No webCashDesk found (CompanyCode=2)",
        "Warning Application_Start: [370] Invalid URL (CompanyCode=2, URL='')" }, logger.Lines);

      // The lines are cleared so that the second run's output is checked on its own.
      logger.Lines.Clear();
      ApplicationComponent.GetInstance().Start(new[] { good, other }, null, logger);
      Assert.Equal(new[] { "Info Application_Start: [370] System initialized" }, logger.Lines);
    }

    [Fact]
    public void SessionProxyFindsTheWebCashDeskOfEachLookup() {
      // The config Start accepts (eAC_370) is the one the lookups use.
      var appProxy = new ApplicationProxy(new[] { Config.Retrieve("1", null) });
      var session = NewSession(appProxy);
      session.Open(EContractorService.EBookOrders, Header());
      var proxy = new SessionProxy(session, appProxy);

      Assert.Equal("WEB07", proxy.GetWebCashDesk("1", 1, 7).ClientID);
      Assert.Equal("WEB05", proxy.GetWebCashDesk("1").ClientID);
      Assert.Equal("WEB07", proxy.GetWebCashDesk("1", "07").ClientID);
      // A failed lookup throws a plain Exception whose message holds the numbers as given, with
      // the cash-desk number printed in two digits.
      Assert.Equal("WebCashDesk not found (1-2-05)", Assert.Throws<System.Exception>(() => proxy.GetWebCashDesk("1", 2, 5)).Message);
      Assert.Equal("WebCashDesk not found (2)", Assert.Throws<System.Exception>(() => proxy.GetWebCashDesk("2")).Message);
      session.Close();
    }
  }
}
