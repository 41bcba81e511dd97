' Contract for extracting a collection of values from one item.
Namespace Filtering
  Public Interface IItemValuesProvider
#Region " Methods "

    Function GetValues(ByVal Item As Object) As ICollection

#End Region

  End Interface
End Namespace
