' Handler signature for macro command events, which carry CommandEventArgs details.
Option Strict On
Option Explicit On

Namespace Macros
  Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
End Namespace
