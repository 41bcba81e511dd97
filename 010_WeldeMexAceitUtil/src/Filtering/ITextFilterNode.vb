#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  '''  Represents a node which determines the mMatching of the input to the node. If the conditions of the node
  ''' is met, returns true.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("5C681E57-F6CC-46FC-8BF0-B86D334B493E")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface ITextFilterNode

#Region " Properties "

    ''' <summary>
    ''' The text which is checked against the node given a relationship to the parent.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Text() As String

    ''' <summary>
    ''' Gets and sets the relationship type between the provided value and the nodes value.
    ''' </summary>
    ''' <value>The value must be in the range of the TextualRelationshipEnum list.</value>
    ''' <returns>The relationship type.</returns>
    ''' <remarks></remarks>
    Property Relationship() As TextualRelationshipEnum

    ''' <summary>
    ''' When set to true, ignores the case of the text.
    ''' </summary>
    ''' <value></value>
    Property CaseInsensitive() As Boolean

    ''' <summary>
    ''' When true, inverts the relationship comparison between the input text and this object's text.
    ''' </summary>
    ''' <value></value>
    Property Invert() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Evaluates the text condition.
    ''' </summary>
    ''' <param name="item">The input string instance.</param>
    ''' <returns>Returns true if the text condition validates for the input text.</returns>
    Function Validate(ByVal Item As Object) As Boolean

#End Region

  End Interface
End Namespace
