' Combines child filter nodes with And, Or or Xor logic and can invert the combined result.
' Validate walks the Nodes collection in order, calling each child's Validate, and stops as soon
' as the outcome is settled.
Imports System.Runtime.InteropServices

Namespace Filtering
	<GuidAttribute("993EDCD9-D51E-4A0E-A259-1015558300C1"), ComVisibleAttribute(True)> _
		Public NotInheritable Class LogicFilterNode
		Inherits FilterNodeBase
		Implements ILogicFilterNode

#Region "Constructors"
		Public Sub New()
		End Sub


		Public Sub New(ByVal operation As LogicOperationsEnum)
			mOperation = operation
		End Sub


		Public Sub New(ByVal operation As LogicOperationsEnum, ByVal invert As Boolean)
			MyBase.New(invert)
			mOperation = operation
		End Sub
#End Region

#Region "Private Fields"
		''' <summary>
		''' Created with the node and exposed read-only, so callers change membership through the
		''' collection and never by swapping it.
		''' </summary>
		Private mNodes As New FilterNodeCollection
		Private mOperation As LogicOperationsEnum = LogicOperationsEnum.And
#End Region

#Region "Public Properties"
		''' <summary>
		''' Gets the collection of filter nodes validated by the group.
		''' </summary>
		Public ReadOnly Property Nodes() As FilterNodeCollection Implements ILogicFilterNode.Nodes
			Get
				Nodes = mNodes
			End Get
		End Property


		''' <summary>
		''' Gets/Sets the operation used on the group of filtered nodes
		''' </summary>
		Public Property Operation() As LogicOperationsEnum Implements ILogicFilterNode.Operation
			Get
				Operation = mOperation
			End Get
			Set(ByVal Value As LogicOperationsEnum)
				mOperation = Value
			End Set
		End Property


		''' <summary>
		''' Gets/Sets whether the combined result of the group is inverted.
		''' </summary>
		Protected Shadows Property Invert() As Boolean Implements ILogicFilterNode.Invert
			Get
				Invert = MyBase.Invert
			End Get
			Set(ByVal Value As Boolean)
				MyBase.Invert = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		''' <summary>
		''' An empty group passes every item, or no item when inverted. Any Operation value other
		''' than the three handled here falls through and returns False.
		''' </summary>
		Public Overrides Function Validate(ByVal item As Object) As Boolean Implements ILogicFilterNode.Validate
			If mNodes.Count = 0 Then
				Return Not Invert
			ElseIf mOperation = LogicOperationsEnum.And Then
				' And fails on the first child that rejects the item, and later children are not
				' called.
				For Each node As FilterNodeBase In mNodes
					If node.Validate(item) = False Then
						Return Invert
					End If
				Next

				Return Not Invert

			ElseIf mOperation = LogicOperationsEnum.Or Then
				For Each node As FilterNodeBase In mNodes
					If node.Validate(item) = True Then
						Return Not Invert
					End If
				Next

				Return Invert

			ElseIf mOperation = LogicOperationsEnum.Xor Then
				' Xor here means exactly one child passes. For child results True, False, True,
				' the second True returns Invert at once, while a single True gives Not Invert.
				Dim trueNodeFound As Boolean

				For Each node As FilterNodeBase In mNodes
					If node.Validate(item) = True Then
						If trueNodeFound = False Then
							trueNodeFound = True
						Else
							Return Invert
						End If
					End If
				Next

				Return (trueNodeFound Xor Invert)
			End If
		End Function
#End Region

	End Class
End Namespace
