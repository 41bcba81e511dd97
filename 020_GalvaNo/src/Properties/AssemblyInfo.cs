using System.Reflection;

[assembly: AssemblyTitle("GalvaNo")]
[assembly: AssemblyProduct("GalvaNo")]
[assembly: AssemblyVersion("16.4.0.0")]
[assembly: AssemblyFileVersion("16.4.0.0")]
