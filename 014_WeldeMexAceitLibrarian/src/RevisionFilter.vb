' A date-time filter node for revisions. Value extraction goes to one shared RevisionProvider. It
' returns an IRevision's Value, returns a Date item as it is, and returns Nothing for any other
' item. The DateTimeFilterNode base then applies the chosen temporal relationship and the invert
' flag.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Filtering

<Guid("13185B31-A33B-44AC-B112-976759C2FFDC")>
<ComVisible(True)>
Public Class RevisionFilter
  Inherits DateTimeFilterNode
  Implements IItemValueProvider

  ''' <summary>
  ''' Shared, so all RevisionFilter instances use one stateless provider.
  ''' </summary>
  Private Shared sValueProvider As New RevisionProvider

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal value As Date)
    MyBase.New(value)
  End Sub

  Public Sub New(ByVal value As Date, temporalRelationship As TemporalRelationshipEnum)
    MyBase.New(value, temporalRelationship)
  End Sub

  Public Sub New(ByVal value As Date, temporalRelationship As TemporalRelationshipEnum, invert As Boolean)
    MyBase.New(value, temporalRelationship, invert)
  End Sub

  Private Function GetValue(item As Object) As Object Implements IItemValueProvider.GetValue
    Return sValueProvider.GetValue(item)
  End Function
End Class

Public Class RevisionProvider
  Implements IItemValueProvider

  ''' <summary>
  ''' No branch returns for other types, so VB returns Nothing. A String holding a date is not
  ''' parsed and also yields Nothing.
  ''' </summary>
  Public Function GetValue(item As Object) As Object Implements IItemValueProvider.GetValue
    If TypeOf item Is IRevision Then
      Return CType(item, IRevision).Value
    ElseIf TypeOf item Is Date Then
      Return item
    End If
  End Function
End Class
