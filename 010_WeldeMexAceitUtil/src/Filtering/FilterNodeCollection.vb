' Typed list of filter nodes built on the library's GenericCollection(Of FilterNodeBase). Each
' member here only forwards to the base member of the same name. They are declared with Implements
' clauses so the operations appear on the COM-visible IFilterNodeCollection interface, with
' FilterNodeBase in their signatures.
Imports System.Runtime.InteropServices

Namespace Filtering
	<GuidAttribute("D90BF854-96E7-4966-B67E-21CB0E9D9339"), ComVisibleAttribute(True)> _
		Public Class FilterNodeCollection
		Inherits WeldeMex.Aceit.Util.Collections.GenericCollection(Of FilterNodeBase)
		Implements IFilterNodeCollection

#Region "Constructors"
		Public Sub New()
			MyBase.New()
		End Sub


		''' <summary>
		''' Fills the collection from any enumerable, and the base class decides how the entries are
		''' taken in.
		''' </summary>
		Public Sub New(ByVal items As IEnumerable)
			MyBase.New(items)
		End Sub
#End Region

#Region "Overridden Properties"
		''' <summary>
		''' Index checking, and the result for an out-of-range index, come from the base collection.
		''' </summary>
		Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As FilterNodeBase Implements IFilterNodeCollection.Item
			Get
				Item = MyBase.Item(index)
			End Get
		End Property


		Public Overrides ReadOnly Property Count() As Integer Implements IFilterNodeCollection.Count
			Get
				Count = MyBase.Count
			End Get
		End Property
#End Region

#Region "Overloaded Methods"
		Public Overloads Function Add(ByVal node As FilterNodeBase) As Integer Implements IFilterNodeCollection.Add
			Return MyBase.Add(node)
		End Function


		Public Overrides Sub AddRange(ByVal items As IEnumerable) Implements IFilterNodeCollection.AddRange
			MyBase.AddRange(items)
		End Sub


		''' <summary>
		''' Reports success as the Boolean returned by the base insert.
		''' </summary>
		Public Overrides Function Insert(ByVal index As Integer, ByVal node As FilterNodeBase) As Boolean Implements IFilterNodeCollection.Insert
			Return MyBase.Insert(index, node)
		End Function


		Public Overrides Sub Move(ByVal index As Integer, ByVal node As FilterNodeBase) Implements IFilterNodeCollection.Move
			MyBase.Move(index, node)
		End Sub


		Public Overrides Function Remove(ByVal node As FilterNodeBase) As Integer Implements IFilterNodeCollection.Remove
			Return MyBase.Remove(node)
		End Function


		''' <summary>
		''' Returns the removed node rather than a flag, as the base member does.
		''' </summary>
		Public Overrides Function RemoveAt(ByVal index As Integer) As FilterNodeBase Implements IFilterNodeCollection.RemoveAt
			Return MyBase.RemoveAt(index)
		End Function


		Public Overrides Sub Clear() Implements IFilterNodeCollection.Clear
			MyBase.Clear()
		End Sub
#End Region

#Region "Public Methods"
		''' <summary>
		''' Returns the index of the node.
		''' </summary>
		''' <param name="node">The node</param>
		Public Overloads Function IndexOf(ByVal node As FilterNodeBase) As Integer Implements IFilterNodeCollection.IndexOf
			Return MyBase.IndexOf(node)
		End Function
#End Region

	End Class
End Namespace
