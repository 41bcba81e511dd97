#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  ''' Evaluates a number against a value. Returns true if they validate.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("A4FC1F73-9202-4AE9-B69F-CCC3EAB65075")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface INumericFilterNode

#Region " Properties "

    ''' <summary>
    ''' Gets and sets the number to be matched.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Number() As Object

    ''' <summary>
    ''' Gets and sets the relationship type between the provided value and the nodes value.
    ''' </summary>
    ''' <value>The value must be in the range of the NumericRelationshipEnum list.</value>
    ''' <returns>The relationship type.</returns>
    ''' <remarks></remarks>
    Property Relationship() As NumericRelationshipEnum

    ''' <summary>
    ''' When true, inverts the relationship comparison between the input text and this object's text.
    ''' </summary>
    ''' <value></value>
    Property Invert() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Evaluates the value.
    ''' </summary>
    ''' <param name="Item">The input string instance.</param>
    ''' <returns>Returns true if the value validates against the node.</returns>
    Function Validate(ByVal Item As Object) As Boolean

#End Region

  End Interface
End Namespace
