#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  ''' Logic operations--and,or,xor--node.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("466B541E-72E6-4462-9A99-59D99971F7AE")> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface ILogicFilterNode

#Region " Properties "

    ''' <summary>
    ''' Represent the internal logic tree.
    ''' </summary>
    ReadOnly Property Nodes() As FilterNodeCollection

    ''' <summary>
    ''' Operation combines the Validate results of Nodes with And, Or or Xor. Invert then negates
    ''' that combined result, so Or with Invert means none of the nodes validate.
    ''' </summary>
    Property [Operation]() As LogicOperationsEnum

    ''' <summary>
    ''' When true, inverts the relationship comparison between the result of the root Operation between Nodes and this Operation.
    ''' </summary>
    Property [Invert]() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Validates an item against the logical tree.
    ''' </summary>
    ''' <param name="item">The item to validate.</param>
    ''' <returns>Returns true if the item validates.</returns>
    Function Validate(ByVal Item As Object) As Boolean

#End Region

  End Interface
End Namespace
