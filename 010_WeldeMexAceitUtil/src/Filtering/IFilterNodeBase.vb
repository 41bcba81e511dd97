#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  ''' Filter should keep exactly the items for which Validate returns True, returned in a new IList.
  ''' Items may be any IEnumerable.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("7AC31284-EA6D-41A7-AD34-A00D6BC6BCAE")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IFilterNodeBase

#Region " Methods "

    ''' <summary>
    ''' Validates an item against the logical tree.
    ''' </summary>
    ''' <param name="item">The item to validate.</param>
    ''' <returns>Returns true if the item validates.</returns>
    Function Validate(ByVal Item As Object) As Boolean

    ''' <summary>
    ''' Filters the input collection into a new collection containing only validates items.
    ''' </summary>
    ''' <param name="items">The collection to filter</param>
    ''' <returns>The new collection containing only items which validate.</returns>
    Function Filter(ByVal Items As IEnumerable) As IList

#End Region

  End Interface
End Namespace
