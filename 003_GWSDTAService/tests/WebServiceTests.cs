/*
 * Tests of the contractor operations as the host runs them with the 370 system: the application is
 * started, a ContractorWebService carries the caller's header, and each test checks the answers,
 * the rows in the GDta tables, and the lines of dta.log or the flow files. The helpers build
 * orders of ticket items, where each ticket has a chip identification, and of locker items that
 * can hold sub-items. BookTickets books such an order and reads back the permission serial numbers
 * the data keeps, which the permission tests then block, unblock and read.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using GDta.GDeclaration;
using GWSDTACommon;
using GWSDTAService370;
using Xunit;

namespace GWSDTAService.Tests {
  /// <summary>
  /// The operations as the host runs them: the application started, and the web service class
  /// made by the host with the caller's header.
  /// </summary>
  public class WebServiceTests : TestEnv {
    /// <summary>
    /// Every booked item is valid from this day, so the validity periods the tests expect count
    /// from it.
    /// </summary>
    private static readonly DateTime Day = new DateTime(2027, 1, 10);
    private readonly ContractorWebService _ws;

    /// <summary>
    /// The application is started in each test's constructor, after TestEnv has loaded that test's
    /// own copy of the data; the header is the CL1 login unless a test replaces it.
    /// </summary>
    public WebServiceTests() {
      Global.Start(Settings);
      _ws = new ContractorWebService { Authentication = Header() };
    }

    /// <summary>
    /// Orders are sold by seller 07 unless a test clears Seller; the confirmation number is built
    /// from the id.
    /// </summary>
    private static OrderInformation NewOrder(string id, params OrderItem[] items) {
      return new OrderInformation {
        Order = new Order { Id = id, ConfirmationNumber = "C-" + id, Date = Day, OrderItems = items },
        Seller = new Seller { TicketSellerID = "07" }
      };
    }

    private static TicketOrderItem Tickets(string id, string product, params TicketItem[] tickets) {
      // Quantity always equals the number of tickets, which BookOrders checks (a mismatch gives
      // error 12); ValidFromSpecified makes the booking start on Day instead of today.
      return new TicketOrderItem {
        Id = id, ProductId = product, ConsumerCategoryId = "ADULT", PriceCategoryId = "STD", Quantity = (ulong)tickets.Length,
        UnitPrice = new Price { Amount = 52 }, OrderType = OrderTypeCode.Ticket, ValidFrom = Day, ValidFromSpecified = true, TicketItems = tickets
      };
    }

    private static TicketItem Ticket(string id, string chip) {
      return new TicketItem { Id = id, Identifications = new Identification[] { Chip(chip) } };
    }

    /// <summary>
    /// An unknown identification is reported as chip, serial and Luhn number joined by dashes, as
    /// C9-1-0 in the block test.
    /// </summary>
    private static DataCarrierDescriptor Chip(string chip) {
      return new DataCarrierDescriptor { ChipId = chip, SerialNumber = "1", LuhnNumber = "0" };
    }

    /// <summary>
    /// Locker items carry a quantity; the quantity of a sub-item counts per unit of its parent when
    /// cancelling.
    /// </summary>
    private static OrderItem Item(string id, ulong quantity, params OrderItem[] subItems) {
      return new OrderItem { Id = id, ProductId = "LOCKER", Quantity = quantity, UnitPrice = new Price { Amount = 3 }, OrderType = OrderTypeCode.AdditionalRequirements, OrderItems = subItems };
    }

    private OrderConfirmation Book(OrderInformation order) {
      return _ws.BookOrders(new[] { order }).Single();
    }

    /// <summary>
    /// Books one ticket of the product for each chip; gives the tickets' permission serial numbers.
    /// </summary>
    private string[] BookTickets(string orderId, string product, params string[] chips) {
      // The ticket item's id is the order id plus "-T", and each ticket's id is the order id plus
      // its index, which the next line uses to find the rows.
      Book(NewOrder(orderId, Tickets(orderId + "-T", product, chips.Select((c, i) => Ticket(orderId + "-" + i, c)).ToArray())));
      return chips.Select((c, i) => Row("TicketItem", orderId + "-" + i)["PermissionSerialNumber"].ToString()).ToArray();
    }

    private static DataRow Row(string table, string id) {
      // Only rows whose IsCancelation is 'false' count; Single fails the test when no such row, or
      // more than one, has the id.
      return Table(table).Select($"Id = '{id}' AND IsCancelation = 'false'").Single();
    }

    private static string[] Errors(OrderConfirmation confirmation) {
      return confirmation.EnumerateErrors().Select(e => e.ErrorCode + " " + e.ErrorMessage).ToArray();
    }

    /// <summary>
    /// Each row fails a different check: a wrong password, a partner not found, contractor id 8
    /// judged invalid, and contractor 9 with no config.
    /// </summary>
    [Theory]
    [InlineData("CL1", "user1", "bad", "1", "Login error (ClientId=CL1; UserName=user1)")]
    [InlineData("CL2", "user2", "pw2", "2", "Login error (partner not found)")]
    [InlineData("CL3", "user3", "pw3", "8", "Login error (invalid contractorId 8)")]
    [InlineData("CL3", "user3", "pw3", "9", "Login error (config not found)")]
    public void LoginRefusesTheFirstFailingCheckAndTheSessionIsClosed(string client, string user, string password, string contractor, string message) {
      _ws.Authentication = Header(client, user, password, contractor);
      // The login failure surfaces as a plain Exception from the operation, with the check's
      // message.
      Assert.Equal(message, Assert.Throws<Exception>(() => _ws.GetVersion()).Message);
      // The failure is logged before the login knew a catalog: only Close writes it.
      Assert.Contains(Directory.GetFiles(LogPath, "dta.log*").SelectMany(File.ReadAllLines), l => l.Contains("FAILURE") && l.EndsWith(message));
    }

    [Fact]
    public void GetProductCatalogAnswersTheStoredCatalog() {
      var products = _ws.GetProductCatalog().Items.Single();
      // The stored catalog has one item whose child nodes are the product codes DAY and WEEK.
      Assert.Equal(new[] { "DAY", "WEEK" }, products.ChildNodes.Cast<System.Xml.XmlNode>().Select(p => p.InnerText));
    }

    [Fact]
    public void GetContractorDataAnswersTheStoredContractor() {
      Assert.Equal("Valley lifts", _ws.GetContractorData().Items.Single().InnerText);
    }

    [Fact]
    public void GetVersionAnswersTheDataVersion() {
      var version = _ws.GetVersion();
      Assert.Equal("7 V9.1", version.DataVersion + " " + version.InterfaceVersion);
      // The version is read from the database, and that search is written to dta.log.
      Assert.Contains(Directory.GetFiles(LogPath, "dta.log*").SelectMany(File.ReadAllLines), l => l.Contains("Database: Search version (found,"));
    }

    [Fact]
    public void BookOrdersBooksTheTicketsInThe370SystemAndStoresTheOrder() {
      // The second ticket has no data carrier: it is confirmed OK without a 370 booking, so its
      // ACReservationNumber stays empty.
      var order = NewOrder("B1", Tickets("B1-T", "WEEK", Ticket("B1-1", "A1"), new TicketItem { Id = "B1-2", IsBookingWithoutDatacarrier = true }));
      order.Order.Contact = new B2CContact { FirstName = "Eva", LastName = "Berger" };
      var confirmation = Book(order);

      // The contact of the order is stored under a new contact id, which is answered as
      // TransactionContactID.
      Assert.Equal("C10000042", confirmation.TransactionContactID);
      Assert.Equal(new[] { "0 OK", "0 OK" }, Errors(confirmation));
      var ticket = Row("TicketItem", "B1-1");
      var reservation = ((TicketOrderItemConfirmation)confirmation.OrderItemConfirmations[0]).TicketItemConfirmations[0].ReservationNumber;
      // ReservationNumber is the one answered to the caller, ACReservationNumber the one the 370
      // system gave, which begins with R.
      Assert.Equal(reservation, ticket["ReservationNumber"]);
      Assert.StartsWith("R", ticket["ACReservationNumber"].ToString());
      Assert.Equal("", Row("TicketItem", "B1-2")["ACReservationNumber"]);
      Assert.Equal("Berger", Table("GB2CContact").Select("ContactID = 'C10000042'").Single()["LastName"]);
      // An order may come without its seller: the web cash desk of the company books it.
      var unsold = NewOrder("B6", Tickets("B6-T", "DAY", Ticket("B6-1", "A6")));
      unsold.Seller = null;
      Assert.Equal(new[] { "0 OK" }, Errors(Book(unsold)));
    }

    [Fact]
    public void BookOrdersRejectsAnInvalidOrderWithItsErrorCodeAndStoresNothing() {
      var order = NewOrder("B2", Tickets("B2-T", "DAY", Ticket("B2-1", "A2")));
      // Quantity 2 for one ticket is refused with error 12 and no Order row is written; a product
      // with no published ticket gives error 18 with its code.
      order.Order.OrderItems[0].Quantity = 2;
      Assert.Equal(new[] { "12 Invalid ticket items count" }, Errors(Book(order)));
      Assert.Empty(Table("Order").Select("Id = 'B2'"));
      Assert.Equal(new[] { "18 PublishedTicket is not found (code='YEAR')" }, Errors(Book(NewOrder("B3", Tickets("B3-T", "YEAR", Ticket("B3-1", "A3"))))));
    }

    [Fact]
    public void BookOrdersAnswersTheStoredConfirmationOfAnOrderBookedBefore() {
      var order = NewOrder("B4", Tickets("B4-T", "DAY", Ticket("B4-1", "A4")), Item("B4-I", 1));
      var first = Book(order);
      // Booking the same order again answers the stored confirmation with the same reservation
      // numbers, and the chip still has a single permission, so nothing is booked twice.
      var again = Book(order);
      Assert.Equal(first.OrderItemConfirmations.Length, again.OrderItemConfirmations.Length);
      Assert.Equal(((TicketOrderItemConfirmation)first.OrderItemConfirmations[0]).TicketItemConfirmations[0].ReservationNumber,
                   ((TicketOrderItemConfirmation)again.OrderItemConfirmations[0]).TicketItemConfirmations[0].ReservationNumber);
      Assert.Equal(((OrderItemConfirmation)first.OrderItemConfirmations[1]).ReservationNumber, ((OrderItemConfirmation)again.OrderItemConfirmations[1]).ReservationNumber);
      Assert.Single(_ws.GetPermissions(Chip("A4"), DateTime.MinValue, false, DateTime.MinValue, false, false));
    }

    [Fact]
    public void BookOrdersRefusesAnOrderWhileItsTransactionIsLocked() {
      var other = Global.CreateSession();
      other.Open(EContractorService.EBookOrders, Header());
      // The lock id is the catalog code and order id, so while the other session holds it, booking
      // B5 throws LockException; after the unlock the same order books.
      other.LockTransaction("CT1-B5");
      Assert.Throws<LockException>(() => Book(NewOrder("B5", Item("B5-I", 1))));
      other.UnlockTransaction("CT1-B5");
      other.Close();
      Assert.Equal(new[] { "0 OK" }, Errors(Book(NewOrder("B5", Item("B5-I", 1)))));
    }

    [Fact]
    public void CancelItemsCancelsTheSubItemsInProportionAndRefusesACancelledItem() {
      // C1-M has 5 units with sub-item C1-S at 2 per unit, 10 in all.
      Book(NewOrder("C1", Item("C1-M", 5, Item("C1-S", 2))));
      var reservation = Row("OrderItem", "C1-M")["ReservationNumber"].ToString();
      ItemIdentifier Cancel(ulong quantity) => new ItemIdentifier { OrderItemID = "C1-M", ReservationNumber = reservation, Quantity = quantity };

      // Cancelling 1 of 5 cancels 2 sub-units; asking 5 when only 4 remain gives error 25;
      // cancelling the remaining 4 brings the sub-item to 10 and marks both cancelled; any further
      // cancel gives error 23.
      Assert.Empty(_ws.CancelItems(new[] { Cancel(1) }));
      Assert.Equal("1 2", Row("OrderItem", "C1-M")["CanceledQuantity"] + " " + Row("OrderItem", "C1-S")["CanceledQuantity"]);
      Assert.Equal(new[] { "25" }, _ws.CancelItems(new[] { Cancel(5) }).Select(e => e.ErrorCode.ToString()));
      Assert.Empty(_ws.CancelItems(new[] { Cancel(4) }));
      Assert.Equal("true 10 true", Row("OrderItem", "C1-M")["IsCanceled"] + " " + Row("OrderItem", "C1-S")["CanceledQuantity"] + " " + Row("OrderItem", "C1-S")["IsCanceled"]);
      Assert.Equal(new[] { "23 OrderItem is already cancelled" }, _ws.CancelItems(new[] { Cancel(1) }).Select(e => e.ErrorCode + " " + e.ErrorMessage));
    }

    [Fact]
    public void CancelTicketItemsCancelsTheReservationsAndRefusesProducedTickets() {
      var serials = BookTickets("T1", "DAY", "B1", "B2");
      // Marking T1-1 as produced makes CancelTicketItems refuse it with error 30, while T1-0 is
      // cancelled.
      Row("TicketItem", "T1-1")["IntegrationStatus"] = "EProduced";
      TicketIdentifier Id(string ticket) => new TicketIdentifier { TicketItemID = ticket, ReservationNumber = Row("TicketItem", ticket)["ReservationNumber"].ToString() };
      var request = new[] { new TicketItemIdentifier { TicketOrderItemID = "T1-T", TicketItems = new[] { Id("T1-0"), Id("T1-1") } } };

      Assert.Equal(new[] { "T1-1 30" }, _ws.CancelTicketItems(request).Select(e => e.ItemId + " " + e.ErrorCode));
      Assert.Equal("true false", Row("TicketItem", "T1-0")["IsCanceled"] + " " + Row("TicketItem", "T1-1")["IsCanceled"]);
      // T1-0's permission is OFF in the 370 system and T1-1's still ON, and the cancelation is
      // stored as an Order row whose CanceledId is T1.
      Assert.Equal(new[] { PermissionStatusEnum.OFF, PermissionStatusEnum.ON }, serials.Select(s => _ws.GetPermission(s).Status).ToArray());
      Assert.Single(Table("Order").Select("CanceledId = 'T1'"));
    }

    [Fact]
    public void BlockIdentificationsBlocksTheirPermissionsAndReportsUnknownOnes() {
      var serial = BookTickets("I1", "DAY", "C1").Single();
      // Only the unknown chip C9 is reported; the known chip's permission turns BLOCKED and a new
      // booking for it is refused with error 10.
      var errors = _ws.BlockIdentifications(new[] { new BlockIdentificationCallItem { Identification = Chip("C1") }, new BlockIdentificationCallItem { Identification = Chip("C9") } });
      Assert.Equal(new[] { "C9-1-0" }, errors.Select(e => e.Identification.ToString()));
      Assert.Equal(PermissionStatusEnum.BLOCKED, _ws.GetPermission(serial).Status);
      Assert.Equal(new[] { "10 Identification is blocked" }, Errors(Book(NewOrder("I2", Tickets("I2-T", "DAY", Ticket("I2-1", "C1"))))));
    }

    [Fact]
    public void UnblockIdentificationsFreesTheirPermissions() {
      var serial = BookTickets("U1", "DAY", "D1").Single();
      _ws.BlockIdentifications(new[] { new BlockIdentificationCallItem { Identification = Chip("D1") } });
      // Unblocking frees the permission, and a second unblock of the chip, no longer blocked, is
      // reported as an error.
      Assert.Empty(_ws.UnblockIdentifications(new Identification[] { Chip("D1") }));
      Assert.Equal(PermissionStatusEnum.ON, _ws.GetPermission(serial).Status);
      Assert.Single(_ws.UnblockIdentifications(new Identification[] { Chip("D1") }));
    }

    [Fact]
    public void BlockPermissionsBlocksKnownPermissionsAndAnswersOnce() {
      var serial = BookTickets("P1", "DAY", "E1").Single();
      var unknown = "P-" + Guid.NewGuid();
      // Only the unknown serial is answered as an error; the known one turns BLOCKED.
      var errors = _ws.BlockPermissions(new[] { new BlockPermissionCallItem { PermissionSerialNumber = serial }, new BlockPermissionCallItem { PermissionSerialNumber = unknown } });
      Assert.Equal(new[] { unknown }, errors.Select(e => e.PermissionSerialNumber));
      Assert.Equal(PermissionStatusEnum.BLOCKED, _ws.GetPermission(serial).Status);
      // The answer goes once to the flow of the request.
      var flows = Directory.GetFiles(Path.Combine(LogPath, "flow", "BlockPermissions"), "ToVendor*", SearchOption.AllDirectories).Select(File.ReadAllText).Where(t => t.Contains(unknown));
      // Across all BlockPermissions flow files that contain the unknown serial, the
      // ArrayOfPermissionError answer appears exactly once.
      Assert.Equal(1, flows.Sum(t => t.Split(new[] { "<ArrayOfPermissionError" }, StringSplitOptions.None).Length - 1));
    }

    [Fact]
    public void UnblockPermissionsFreesBlockedPermissions() {
      var serial = BookTickets("P2", "DAY", "F1").Single();
      _ws.BlockPermissions(new[] { new BlockPermissionCallItem { PermissionSerialNumber = serial } });
      Assert.Empty(_ws.UnblockPermissions(new[] { serial }));
      Assert.Equal(PermissionStatusEnum.ON, _ws.GetPermission(serial).Status);
      Assert.Single(_ws.UnblockPermissions(new[] { serial }));
    }

    [Fact]
    public void GetPermissionAnswersTheValidityOfTheBookedTicket() {
      var serial = BookTickets("G1", "WEEK", "G1").Single();
      var permission = _ws.GetPermission(serial);
      // WEEK is valid seven days: from Day at midnight to one second before the eighth day; an
      // unknown serial gives null.
      Assert.Equal(Day + " " + Day.AddDays(7).AddSeconds(-1), permission.ValidFrom + " " + permission.ValidTo);
      Assert.Null(_ws.GetPermission("P-none"));
    }

    [Fact]
    public void GetPermissionsFiltersTheIdentificationsPermissionsByDateAndValidity() {
      var day = BookTickets("G2", "DAY", "H1").Single();
      var week = BookTickets("G3", "WEEK", "H1").Single();
      // Only the start date is given, so a permission counts when it ends on or after that start.
      Permission[] Get(DateTime start, bool onlyValid) => _ws.GetPermissions(Chip("H1"), start, true, DateTime.MinValue, false, onlyValid);

      // From Day both permissions match; from the next day the DAY permission, ending the last
      // second of Day, drops out; after WEEK is blocked, asking only valid ones leaves DAY.
      Assert.Equal(new[] { day, week }, Get(Day, false).Select(p => p.PermissionSerialNumber));
      Assert.Equal(new[] { week }, Get(Day.AddDays(1), false).Select(p => p.PermissionSerialNumber));
      _ws.BlockPermissions(new[] { new BlockPermissionCallItem { PermissionSerialNumber = week } });
      Assert.Equal(new[] { day }, Get(Day, true).Select(p => p.PermissionSerialNumber));
    }

    [Fact]
    public void CheckOnlineStatusAnswersThe370SystemOfTheWebCashDesk() {
      var item = _ws.CheckOnlineStatus().Single();
      // One item is answered, for the company's web cash desk WEB05, which is online.
      Assert.Equal("WEB05 True", item.AccessLocationId + " " + item.SystemOnlineFlag);
    }

    [Fact]
    public void CheckOrderConsumptionStatusAnswersEachTicketFromThe370SystemOrTheData() {
      BookTickets("S1", "DAY", "K1", "K2");
      var reservation = Row("TicketItem", "S1-0")["ReservationNumber"].ToString();
      _ws.BlockIdentifications(new[] { new BlockIdentificationCallItem { Identification = Chip("K2") } });
      // K2's chip is blocked, so S1-1's permission reads BLOCKED; the request also holds a wrong
      // reservation for S1-0 and a ticket id that is not stored.
      var items = _ws.CheckOrderConsumptionStatus(new[] {
        new ConsumptionIdentifier { TicketItemId = "S1-0", ReservationId = reservation },
        new ConsumptionIdentifier { TicketItemId = "S1-1", ReservationId = Row("TicketItem", "S1-1")["ReservationNumber"].ToString() },
        new ConsumptionIdentifier { TicketItemId = "S1-0", ReservationId = "1" },
        new ConsumptionIdentifier { TicketItemId = "S9", ReservationId = "2" } });
      // The answers come in another order than the request: the wrong reservation gives
      // WRONGPARAMETER, the unknown ticket OFF, then the 370 answers ON and BLOCKED; S1-1's
      // reservation id is left out of the comparison.
      Assert.Equal(new[] { "S1-0 1 WRONGPARAMETER", "S9 2 OFF", "S1-0 " + reservation + " ON", "S1-1 BLOCKED" },
        items.Select(i => i.TicketItemId + " " + (i.TicketItemId == "S1-1" ? "" : i.ReservationId + " ") + i.Permission));
    }
  }
}
