#Region " Imports "

Imports System.Runtime.InteropServices
Imports System.Collections

#End Region

Namespace Filtering
  ''' <summary>
  ''' ValueComparer sorts values in GetValues and matches them in GetGroups. Two values it compares
  ''' as 0 are treated as equal, so they fall into one group.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("858B00F7-F50C-4141-A281-F63657010E4F")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IFilterDistinct

#Region " Methods "

    ''' <summary>
    ''' Gets a collection of values within a list of objects.
    ''' </summary>
    ''' <param name="items">The collection of items to filter.</param>
    ''' <param name="valueComparer">The comparer to be used in sort the values.</param>
    ''' <returns>An ICollection of values.</returns>
    ''' <remarks></remarks>
    Function GetValues(ByVal Items As ICollection, ByVal ValueComparer As IComparer) As ICollection

    ''' <summary>
    ''' Gets a collection of distinct value groups in the items.
    ''' </summary>
    ''' <param name="Items">The collection of items to search.</param>
    ''' <param name="ValueComparer">The comparer to be used in matching the values.</param>
    ''' <returns>And ICollection of Groups.</returns>
    ''' <remarks></remarks>
    Function GetGroups(ByVal Items As IEnumerable, ByVal ValueComparer As IComparer) As ICollection

#End Region


  End Interface
End Namespace
