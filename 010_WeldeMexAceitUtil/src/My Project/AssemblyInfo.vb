Imports System.Reflection

' Release 8.1, the version in the ProgId AceitUtil81.LegacyEnvironment.
<Assembly: AssemblyTitle("Aceit.Util")>
<Assembly: AssemblyVersion("8.1.0.0")>
