using System.Reflection;

[assembly: AssemblyTitle("Torvozo Cash Desk")]
[assembly: AssemblyCompany("Torvozo")]
[assembly: AssemblyProduct("Torvozo Cash Desk")]
[assembly: AssemblyCopyright("Copyright © Torvozo")]
[assembly: AssemblyVersion("1.0.0.0")]
