using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("GWSDTAService.Tests")]
