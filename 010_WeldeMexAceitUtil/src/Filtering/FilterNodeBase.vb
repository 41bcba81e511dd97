' Abstract base for filter nodes: it stores the Invert flag and builds Filter on top of the
' subclass's Validate.
Imports System.Runtime.InteropServices

Namespace Filtering
	<GuidAttribute("8E079EB3-496A-4B9B-827C-8B673547701A"), ComVisibleAttribute(True)> _
		Public MustInherit Class FilterNodeBase
		Implements IFilterNodeBase

#Region "Constructors"
		Public Sub New()
		End Sub


		Public Sub New(ByVal invert As Boolean)
			mInvert = invert
		End Sub
#End Region

#Region "Private Fields"
		''' <summary>
		''' Subclasses share this flag through the Invert property, which several derived nodes
		''' re-declare but still route here.
		''' </summary>
		Private mInvert As Boolean
#End Region

#Region "Public Properties"
		''' <summary>
		''' Invert the condition to validate.
		''' </summary>
		Public Property Invert() As Boolean
			Get
				Invert = mInvert
			End Get
			Set(ByVal Value As Boolean)
				mInvert = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		''' <summary>
		''' Returns a new list holding the items that pass Validate, in their original order.
		''' Nothing as input gives an empty list rather than Nothing.
		''' </summary>
		Public Function Filter(ByVal items As IEnumerable) As IList Implements IFilterNodeBase.Filter
			Dim filteredItems As New ArrayList

			If items IsNot Nothing Then
				For Each item As Object In items
					If Validate(item) Then
						filteredItems.Add(item)
					End If
				Next
			End If

			Return filteredItems
		End Function


		Public MustOverride Function Validate(ByVal item As Object) As Boolean Implements IFilterNodeBase.Validate
#End Region

	End Class
End Namespace
