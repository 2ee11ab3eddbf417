using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("GWSDTAService370")]
[assembly: InternalsVisibleTo("GWSDTAService.Tests")]
