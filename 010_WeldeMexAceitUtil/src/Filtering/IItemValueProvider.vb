' Contract for extracting one value from an arbitrary item.
Namespace Filtering
  Public Interface IItemValueProvider
#Region " Methods "

    Function GetValue(ByVal Item As Object) As Object

#End Region

  End Interface
End Namespace
