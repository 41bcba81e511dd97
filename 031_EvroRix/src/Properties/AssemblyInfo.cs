using System.Reflection;

[assembly: AssemblyTitle("EvroRix")]
[assembly: AssemblyDescription("EvroRix")]
[assembly: AssemblyProduct("EvroRix")]
[assembly: AssemblyVersion("16.4.0.0")]
[assembly: AssemblyFileVersion("16.4.0.0")]
