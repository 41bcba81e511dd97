Option Strict On
Option Explicit On

''' <summary>
''' Represents a named provider.
''' </summary>
Public Interface IProvider
  ''' <summary>
  ''' Read-only; IViewProvider inherits this Name.
  ''' </summary>
  ReadOnly Property Name() As String
End Interface
