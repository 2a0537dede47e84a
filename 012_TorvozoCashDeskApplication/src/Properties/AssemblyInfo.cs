using System.Reflection;
using System.Runtime.CompilerServices;

[assembly: AssemblyTitle("Torvozo Cash Desk")]
[assembly: AssemblyCompany("Torvozo")]
[assembly: AssemblyProduct("Torvozo Cash Desk")]
[assembly: AssemblyCopyright("Copyright © Torvozo")]
[assembly: AssemblyVersion("1.0.0.0")]
[assembly: InternalsVisibleTo("TorvozoCashDeskApplication.Tests")]
