#Region " Imports "

Imports System.Runtime.InteropServices

#End Region

Namespace Filtering
  ''' <summary>
  ''' Temporal or Date value filter node.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("4CABBF2D-625C-4235-9C1E-ED5D8F793DF6")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IDateTimeFilterNode

#Region " Properties "

    ''' <summary>
    ''' The date/time value.
    ''' </summary>
    Property DateTime() As Date

    ''' <summary>
    ''' The relationship of the input property's value to the <see cref="WeldeMex.Aceit.Util.Filtering.IDateTimeFilterNode.DateTime">DateTime value</see>.
    ''' </summary>
    ''' <remarks>The input string's relationship is on the left, the specified Relationship is on the right.</remarks>
    Property Relationship() As TemporalRelationshipEnum

    ''' <summary>
    ''' When true, inverts the relationship comparison between the input text and this object's text.
    ''' </summary>
    Property Invert() As Boolean

#End Region

#Region " Methods "

    ''' <summary>
    ''' Evaluates the temporal value.
    ''' </summary>
    ''' <param name="item">The input string instance.</param>
    ''' <returns>Returns true if the value validates against the node.</returns>
    Function Validate(ByVal Item As Object) As Boolean

#End Region

  End Interface
End Namespace
