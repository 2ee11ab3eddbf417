/*
 * Contract for a component started with the configs, a database and a logger.
 */
namespace GWSDTAService {
  using System.Collections.Generic;

  using GDta.GDTAPersist;

  public interface IApplicationComponent {
    void Start(IEnumerable<Config> configs, Database db, ILogger logger);
  }
}
