using System.Reflection;

// The product texts and version that the About view and the help lookup (ApplicationInfo) read.
[assembly: AssemblyTitle("TrueBOE")]
[assembly: AssemblyDescription("TrueBOE")]
[assembly: AssemblyProduct("TrueBOE")]
[assembly: AssemblyCopyright("Copyright ©")]
[assembly: AssemblyVersion("16.4.0.0")]
[assembly: AssemblyFileVersion("16.4.0.0")]
