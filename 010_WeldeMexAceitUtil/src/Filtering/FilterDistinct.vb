' Collects the distinct non-null values that a value provider yields for a sequence of items,
' optionally only for items that pass a filter node. It can also bin the items into one group per
' value. Both shared routines keep their results sorted by doing a binary search and inserting at
' the returned position, so output comes back in comparer order. Instances only store the provider
' and filter and pass them to the shared routines, and a provider is required in every case.
Imports System.Runtime.InteropServices

Namespace Filtering
	<GuidAttribute("8E65CFCF-4076-470B-BF5D-6EF72E4E1211"), ComVisibleAttribute(True)> _
		Public Class FilterDistinct
		Implements IFilterDistinct

#Region "Static Methods"
#Region "GetValues"
		Public Shared Function GetValues(ByVal items As IEnumerable, ByVal distinctValueProvider As IItemValueProvider) As ICollection
			Return GetValues(items, Nothing, distinctValueProvider, Nothing)
		End Function


		Public Shared Function GetValues(ByVal items As IEnumerable, ByVal itemFilter As FilterNodeBase, ByVal distinctValueProvider As IItemValueProvider) As ICollection
			Return GetValues(items, itemFilter, distinctValueProvider, Nothing)
		End Function


		''' <summary>
		''' When valueComparer is Nothing, ArrayList.BinarySearch falls back to the default
		''' comparer, so the values then need to implement IComparable and be comparable with each
		''' other.
		''' </summary>
		Public Shared Function GetValues(ByVal items As IEnumerable, ByVal itemFilter As FilterNodeBase, ByVal distinctValueProvider As IItemValueProvider, ByVal valueComparer As IComparer) As ICollection
			If distinctValueProvider IsNot Nothing Then
				Dim values As New ArrayList

				For Each item As Object In items
					' Any exception from the filter, the provider or the comparison drops only
					' that item, and the loop moves on to the next one.
					Try
						If itemFilter Is Nothing OrElse itemFilter.Validate(item) Then
							Dim value = distinctValueProvider.GetValue(item)

							If value IsNot Nothing Then
								' A negative result is the bitwise complement of the insertion
								' point. With values 2 and 5, searching for 3 returns -2, Not -2
								' gives 1, and 3 is inserted between them, which keeps the list
								' sorted and free of duplicates.
								Dim index = values.BinarySearch(value, valueComparer)

								If index < 0 Then
									index = Not index
									values.Insert(index, value)
								End If
							End If
						End If

					Catch ex As Exception
						'skip
					End Try
				Next

				Return values
			Else
				' Without a provider there is no value to key on, so the call is refused.
				Throw New NotSupportedException
			End If
		End Function
#End Region

#Region "GetGroups"
		Public Shared Function GetGroups(ByVal items As IEnumerable, ByVal distinctValueProvider As IItemValueProvider) As ICollection
			Return GetGroups(items, Nothing, distinctValueProvider, Nothing)
		End Function


		Public Shared Function GetGroups(ByVal items As IEnumerable, ByVal itemFilter As FilterNodeBase, ByVal distinctValueProvider As IItemValueProvider) As ICollection
			Return GetGroups(items, itemFilter, distinctValueProvider, Nothing)
		End Function


		Public Shared Function GetGroups(ByVal items As IEnumerable, ByVal itemFilter As FilterNodeBase, ByVal distinctValueProvider As IItemValueProvider, ByVal valueComparer As IComparer) As ICollection
			If distinctValueProvider IsNot Nothing Then
				' values and groups are parallel lists: the group at each index holds the items
				' whose value sits at the same index in values, so both inserts must use the same
				' index.
				Dim values As New ArrayList
				Dim groups As New ArrayList

				For Each item As Object In items
					Try
						If itemFilter Is Nothing OrElse itemFilter.Validate(item) Then
							Dim value = distinctValueProvider.GetValue(item)

							If value IsNot Nothing Then
								Dim index = values.BinarySearch(value, valueComparer)
								Dim group As DistinctItemGroup

								If index < 0 Then
									index = Not index
									group = New DistinctItemGroup(value)
									groups.Insert(index, group)
									values.Insert(index, value)
								Else
									' An existing value reuses its group, so items whose values
									' the comparer judges equal end up in the same group.
									group = CType(groups(index), DistinctItemGroup)
								End If

								If group IsNot Nothing Then
									group.Add(item)
								End If
							End If
						End If

					Catch ex As Exception
						'skip
					End Try
				Next

				Return groups
			Else
				Throw New NotSupportedException
			End If
		End Function
#End Region
#End Region

#Region "Constructors"
		Public Sub New()
		End Sub


		Public Sub New(ByVal distinctValueProvider As IItemValueProvider)
			mDistinctValueProvider = distinctValueProvider
		End Sub


		Public Sub New(ByVal itemFilter As FilterNodeBase)
			mItemFilter = itemFilter
		End Sub


		Public Sub New(ByVal distinctValueProvider As IItemValueProvider, ByVal itemFilter As FilterNodeBase)
			mDistinctValueProvider = distinctValueProvider
			mItemFilter = itemFilter
		End Sub
#End Region

#Region "Private Fields"
		Private mDistinctValueProvider As IItemValueProvider
		Private mItemFilter As FilterNodeBase
#End Region

#Region "Public Properties"
		''' <summary>
		''' Gets/Sets the provider used to get the distinct values
		''' </summary>
		Public Property DistinctValueProvider() As IItemValueProvider
			Get
				DistinctValueProvider = mDistinctValueProvider
			End Get
			Set(ByVal Value As IItemValueProvider)
				mDistinctValueProvider = Value
			End Set
		End Property


		''' <summary>
		''' Gets/Sets the filter node used to validate the items and retrieve
		''' the distinct values. If no filter exists then all items will be
		''' included for distinct retrieval.
		''' </summary>
		Public Property itemFilter() As FilterNodeBase
			Get
				itemFilter = mItemFilter
			End Get
			Set(ByVal Value As FilterNodeBase)
				mItemFilter = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		''' <summary>
		''' Gets the values associated with the distinct items.
		''' </summary>
		''' <param name="items">The items to assess</param>
		''' <param name="valueComparer">The comparer used to check for value equality when 
		''' forming groups. If null a default value comparer will be used instead.</param>
		Public Function GetValues(ByVal items As ICollection, ByVal valueComparer As IComparer) As ICollection Implements IFilterDistinct.GetValues
			' The ICollection is passed on as an IEnumerable. With no provider set, this call
			' throws NotSupportedException.
			Return GetValues(items, mItemFilter, mDistinctValueProvider, valueComparer)
		End Function


		''' <summary>
		''' Bins all of the items uniquely 
		''' </summary>
		''' <param name="items">The items to group</param>
		Public Function GetGroups(ByVal items As IEnumerable, ByVal valueComparer As IComparer) As ICollection Implements IFilterDistinct.GetGroups
			Return GetGroups(items, mItemFilter, mDistinctValueProvider, valueComparer)
		End Function
#End Region

	End Class
End Namespace
