' A text filter node for equations. The filter passes value extraction to one shared
' EquationProvider, which turns an item into the text the filter compares. An IEquationString
' gives its Value, a plain String is returned as it is, and any other item gives Nothing.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Filtering

Namespace Methodology
  <Guid("B061E973-A710-4439-9B45-F238CF6495BE")>
  <ComVisible(True)>
  Public Class EquationFilter
    Inherits TextFilterNode
    Implements IItemValueProvider

    ''' <summary>
    ''' Shared, so every EquationFilter instance uses the same stateless provider.
    ''' </summary>
    Private Shared sValueProvider As New EquationProvider

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(text As String)
      MyBase.New(text)
    End Sub

    Public Sub New(text As String,
                   textualRelationship As TextualRelationshipEnum,
                   caseInsensitive As Boolean)
      MyBase.New(text, textualRelationship, caseInsensitive)
    End Sub

    Public Sub New(text As String,
                   textualRelationship As TextualRelationshipEnum,
                   caseInsensitive As Boolean,
                   invert As Boolean)
      MyBase.New(text, textualRelationship, caseInsensitive, invert)
    End Sub

    Private Function GetValue(item As Object) As Object Implements IItemValueProvider.GetValue
      Return sValueProvider.GetValue(item)
    End Function
  End Class

  Public Class EquationProvider
    Implements IItemValueProvider

    ''' <summary>
    ''' VB returns the default Nothing when no branch returns. For example, an Integer item yields
    ''' Nothing, and the text comparison then sees no value.
    ''' </summary>
    Public Function GetValue(item As Object) As Object Implements IItemValueProvider.GetValue
      If TypeOf item Is IEquationString Then
        Return CType(item, IEquationString).Value
      ElseIf TypeOf item Is String Then
        Return item
      End If
    End Function
  End Class

End Namespace
