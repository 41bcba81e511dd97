using System.Reflection;

[assembly: AssemblyTitle("TrueExplorer")]
[assembly: AssemblyDescription("TrueExplorer")]
[assembly: AssemblyProduct("TrueExplorer")]
[assembly: AssemblyVersion("16.4.0.0")]
[assembly: AssemblyFileVersion("16.4.0.0")]
