// Stand-in for the client of the 370 access-control system (the server that commands the gates).
// Each system, named by its address, keeps in memory the reservations it booked, the permissions
// they give, the blocks and the consumption queries it was sent, and answers from them; every
// command and its answer is also appended to <GLocalPath>/Devices/AccessControl370.txt.
namespace AccessControl370 {
  using System;
  using System.Collections.Generic;
  using System.IO;
  using System.Linq;

  using GBasic;

  /// <summary>
  /// A permission of the 370 system, booked by one reservation.
  /// </summary>
  public class AC370Permission {
    public string ReservationNumber;
    public string SerialNumber;
    public string ClientId;
    public string TicketTypeCode;
    public string Identification;
    public DateTime ValidFrom;
    public DateTime ValidTo;
    public bool Blocked;
    public bool IdentificationBlocked;
    public bool Canceled;
  }

  public class AC370Client {
    private static readonly Dictionary<string, List<AC370Permission>> _systems = new Dictionary<string, List<AC370Permission>>();
    private static readonly Dictionary<string, HashSet<string>> _blockedIdentifications = new Dictionary<string, HashSet<string>>();

    private readonly string _url;
    private readonly string _clientId;
    private readonly List<AC370Permission> _permissions;
    private readonly HashSet<string> _blocked;

    /// <summary>
    /// A client of the system at the address, acting for the web cash desk clientId.
    /// </summary>
    public AC370Client(string url, string clientId) {
      _url = url ?? "";
      _clientId = clientId;
      lock (_systems) {
        if (!_systems.TryGetValue(_url, out _permissions)) {
          _systems[_url] = _permissions = new List<AC370Permission>();
          _blockedIdentifications[_url] = new HashSet<string>();
        }
        _blocked = _blockedIdentifications[_url];
      }
    }

    /// <summary>
    /// Why the last command was refused.
    /// </summary>
    public string LastError { get; private set; }

    /// <summary>
    /// The system answers at an absolute http address.
    /// </summary>
    public bool IsOnline {
      get {
        var online = Uri.TryCreate(_url, UriKind.Absolute, out var uri) && uri.Scheme.StartsWith("http");
        Write("STATUS", online ? "online" : "offline");
        return online;
      }
    }

    /// <summary>
    /// Books a permission of the ticket type for the identification; refused (null) while the
    /// identification is blocked.
    /// </summary>
    public AC370Permission Book(string ticketTypeCode, string identification, DateTime validFrom, DateTime validTo) {
      lock (_permissions) {
        if (_blocked.Contains(identification)) {
          Refuse("BOOK " + identification, "Identification is blocked");
          return null;
        }

        var reference = new GBGlobal().GB.InternalRef().ToString("0");
        var permission = new AC370Permission {
          ReservationNumber = "R" + reference, SerialNumber = "P" + reference, ClientId = _clientId, TicketTypeCode = ticketTypeCode,
          Identification = identification, ValidFrom = validFrom, ValidTo = validTo
        };
        _permissions.Add(permission);
        Write("BOOK " + ticketTypeCode + " " + identification + " " + validFrom.ToString("yyyy-MM-dd") + ".." + validTo.ToString("yyyy-MM-dd"), permission.ReservationNumber + " " + permission.SerialNumber);
        return permission;
      }
    }

    public bool Cancel(string reservationNumber) {
      return Change("CANCEL " + reservationNumber, p => p.ReservationNumber == reservationNumber && !p.Canceled, p => p.Canceled = true);
    }

    public bool BlockPermission(string serialNumber) {
      return Change("BLOCK " + serialNumber, p => p.SerialNumber == serialNumber && !p.Blocked, p => p.Blocked = true);
    }

    public bool UnblockPermission(string serialNumber) {
      return Change("UNBLOCK " + serialNumber, p => p.SerialNumber == serialNumber && p.Blocked, p => p.Blocked = false);
    }

    /// <summary>
    /// Blocks the identification's permissions and its next bookings; refused when the system
    /// knows no permission of it or it is blocked already.
    /// </summary>
    public bool BlockIdentification(string identification) {
      lock (_permissions) {
        if (_blocked.Contains(identification)) {
          return Refuse("BLOCK " + identification, "Identification is blocked already");
        }

        return Change("BLOCK " + identification, p => p.Identification == identification, p => p.IdentificationBlocked = true) && _blocked.Add(identification);
      }
    }

    public bool UnblockIdentification(string identification) {
      lock (_permissions) {
        if (!_blocked.Remove(identification)) {
          return Refuse("UNBLOCK " + identification, "Identification is not blocked");
        }

        return Change("UNBLOCK " + identification, p => p.Identification == identification, p => p.IdentificationBlocked = false);
      }
    }

    public AC370Permission GetPermission(string serialNumber) {
      return Find("PERMISSION " + serialNumber, p => p.SerialNumber == serialNumber).FirstOrDefault();
    }

    public List<AC370Permission> GetPermissions(string identification) {
      return Find("PERMISSIONS " + identification, p => p.Identification == identification);
    }

    /// <summary>
    /// The permission of a reservation, as a consumption query asks it.
    /// </summary>
    public AC370Permission GetReservation(string reservationNumber) {
      return Find("CONSUMPTION " + reservationNumber, p => p.ReservationNumber == reservationNumber).FirstOrDefault();
    }

    private List<AC370Permission> Find(string command, Func<AC370Permission, bool> predicate) {
      lock (_permissions) {
        var found = _permissions.Where(predicate).ToList();
        Write(command, string.Join(" ", found.Select(p => p.SerialNumber)));
        return found;
      }
    }

    private bool Change(string command, Func<AC370Permission, bool> predicate, Action<AC370Permission> change) {
      lock (_permissions) {
        var found = _permissions.Where(predicate).ToList();
        if (found.Count == 0) {
          return Refuse(command, "Not found");
        }

        found.ForEach(change);
        Write(command, "done");
        return true;
      }
    }

    private bool Refuse(string command, string error) {
      LastError = error;
      Write(command, "refused: " + error);
      return false;
    }

    private void Write(string command, string answer) {
      var folder = Path.Combine(new GBGlobal().GB.GLocalPath, "Devices");
      lock (_systems) {
        Directory.CreateDirectory(folder);
        File.AppendAllText(Path.Combine(folder, "AccessControl370.txt"),
          string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} {3} -> {4}{5}", DateTime.Now, _url, _clientId, command, answer, Environment.NewLine));
      }
    }
  }
}
