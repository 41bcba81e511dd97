' Base for items that belong to at most one indexed collection and know their position in it. The
' collection associates an item when it is added, resets its index on reindexing and disassociates
' it on removal. ItemChange reports edits back through the stored delegate, and Key drives
' comparison and ToString.
Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.VisualBasic

Namespace Collections

	Public MustInherit Class IndexedObjectBase
		Implements IComparable

		''' <summary>
		''' Index value while the item is in no collection.
		''' </summary>
		Private Const NOT_INDEXED As Integer = -1

		Private mOnChanged As ChangeDelegate

		Private mIndex As Integer = NOT_INDEXED
		Private mCollection As ICollection = Nothing

		Public Delegate Sub ChangeDelegate(ByVal item As IndexedObjectBase)

		Public MustOverride ReadOnly Property Key() As String

		Public Sub New()
		End Sub

		Public ReadOnly Property Index() As Integer
			Get
				Return Me.mIndex
			End Get
		End Property

		Protected Friend ReadOnly Property Collection() As ICollection
			Get
				Return Me.mCollection
			End Get
		End Property

		''' <summary>
		''' Only the first association takes effect. Passing Nothing later detaches the item, and
		''' passing a second collection throws.
		''' </summary>
		Friend Sub Associate(Of T As IndexedObjectBase)(ByVal collection As IndexedReadOnlyCollection(Of T), ByVal onChange As ChangeDelegate, ByVal index As Integer)
			If Me.mCollection Is Nothing Then
				Me.mCollection = collection
				Me.mOnChanged = onChange
				Me.mIndex = index
			ElseIf collection Is Nothing Then
				Me.Disassociate()
			Else
				Throw New InvalidOperationException("Object is already associated with a collection")
			End If
		End Sub

		Friend Sub Disassociate()
			Me.mIndex = NOT_INDEXED
			Me.mCollection = Nothing
			Me.mOnChanged = Nothing
		End Sub

		Friend Sub SetIndex(ByVal value As Integer)
			If Me.mCollection Is Nothing Then
				Throw New InvalidOperationException
			ElseIf (value < 0) OrElse (value >= Me.mCollection.Count) Then
				' Accepts 0 to Count-1 of the owning collection; with three items, 3 is rejected.
				Throw New ArgumentOutOfRangeException("value", "Index is invalid for the associated collection")
			Else
				Me.mIndex = value
			End If
		End Sub

		''' <summary>
		''' Nothing sorts first. A string is compared directly with Key, ignoring case, so 'abc'
		''' against 'ABC' gives 0.
		''' </summary>
		Public Overridable Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
			If obj Is Nothing Then
				Return 1
			Else
				Dim oKey As String

				If Me.GetType.IsInstanceOfType(obj) Then
					oKey = CType(obj, IndexedObjectBase).Key
				ElseIf TypeOf obj Is String Then
					oKey = CStr(obj)
				Else
					Throw New ArgumentException("obj is not the same type as this instance.")
				End If

				Return String.Compare(Me.Key, oKey, True)
			End If
		End Function

		Public Overrides Function ToString() As String
			Return Me.Key
		End Function

		''' <summary>
		''' Does nothing while the item is in no collection.
		''' </summary>
		Protected Sub ItemChange(Of T As IndexedObjectBase)()
			If Me.mOnChanged IsNot Nothing Then
				Me.mOnChanged(Me)
			End If
		End Sub

	End Class

End Namespace
