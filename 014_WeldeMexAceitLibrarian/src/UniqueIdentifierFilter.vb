' A text filter node that matches unique identifiers. It comes with a provider that serves as both
' the filter's value source and an IComparer. GetValue and Compare both go through GetStringValue,
' so filtering and sorting use the same text: an IUniqueIdentifier's Value, a String item itself,
' or Nothing.
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Filtering

Public Class UniqueIdentifierFilter
  Inherits TextFilterNode
  Implements IItemValueProvider

  ''' <summary>
  ''' Shared, so every filter instance uses one stateless provider.
  ''' </summary>
  Private Shared sValueProvider As New UniqueIdentifierProvider

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal text As String)
    MyBase.New(text)
  End Sub

  Public Sub New(ByVal text As String,
                 ByVal textualRelationship As TextualRelationshipEnum,
                 ByVal caseInsensitive As Boolean)
    MyBase.New(text, textualRelationship, caseInsensitive)
  End Sub

  Public Sub New(ByVal text As String,
                 ByVal textualRelationship As TextualRelationshipEnum,
                 ByVal caseInsensitive As Boolean,
                 ByVal invert As Boolean)
    MyBase.New(text, textualRelationship, caseInsensitive, invert)
  End Sub

  Private Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
    Return sValueProvider.GetValue(item)
  End Function
End Class

Public Class UniqueIdentifierProvider
  Implements IItemValueProvider, IComparer

  Public Function GetValue(ByVal item As Object) As Object Implements IItemValueProvider.GetValue
    Return GetStringValue(item)
  End Function

  Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
    ' Uses String.Compare with its default case-sensitive, culture-aware rules, which Option
    ' Compare does not change. An item that maps to Nothing sorts before any string, so comparing
    ' an Integer with "A" returns a negative number.
    Return String.Compare(GetStringValue(x), GetStringValue(y))
  End Function

  ''' <summary>
  ''' Returns Nothing for any item that is neither an IUniqueIdentifier nor a String.
  ''' </summary>
  Private Function GetStringValue(ByVal item As Object) As String
    If TypeOf item Is IUniqueIdentifier Then
      Return CType(item, IUniqueIdentifier).Value
    ElseIf TypeOf item Is String Then
      Return CStr(item)
    End If
  End Function
End Class
