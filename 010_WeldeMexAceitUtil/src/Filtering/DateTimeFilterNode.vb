' Filters items by comparing a date against a stored reference date, and offers shared helpers
' that pick the most or least recent DateTime from a sequence. GetItem scans the items once,
' reading each date either from the item itself or through an optional IItemValueProvider, and
' returns the winning item. GetDateTime calls GetItem and then unwraps the date. The instance side
' only stores the reference date and relationship, and passes them to the base class through the
' GetReferenceValue and GetValueRelationship overrides.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.SelectionHelpers

Namespace Filtering
	<GuidAttribute("88EC2B19-36D8-4E43-AA1E-668C7F31F26E"), ComVisibleAttribute(True)> _
		Public Class DateTimeFilterNode
		Inherits ComparativeFilterNodeBase
		Implements IDateTimeFilterNode

#Region "Public Static Methods"
#Region "GetDateTime"

		Public Shared Function GetDateTime( _
		   ByVal items As IEnumerable, _
		   ByVal selectionMethod As TemporalSelectionMethodEnum _
		   ) As DateTime

			' Left at its default, DateTime.MinValue, when no DateTime is selected, so callers
			' cannot tell that case from a real MinValue entry.
			Dim dateTime As DateTime
			Dim item As Object = GetItem(items, selectionMethod, Nothing)

			If TypeOf (item) Is DateTime Then
				dateTime = CType(item, DateTime)
			End If

			Return dateTime
		End Function


		Public Shared Function GetDateTime( _
		   ByVal items As IEnumerable, _
		   ByVal selectionMethod As TemporalSelectionMethodEnum, _
		   ByVal valueProvider As IItemValueProvider _
		   ) As DateTime

			' Stays at DateTime.MinValue when GetItem returns Nothing or the selected value is not
			' a DateTime.
			Dim dateTime As DateTime
			Dim item As Object = GetItem(items, selectionMethod, valueProvider)
			' GetItem returns the source item, not its date, so the provider is applied again here
			' to turn the winner into its DateTime.
			If valueProvider IsNot Nothing AndAlso item IsNot Nothing Then item = valueProvider.GetValue(item)

			If TypeOf (item) Is DateTime Then
				dateTime = CType(item, DateTime)
			End If

			Return dateTime
		End Function
#End Region

#Region "GetItem"

		Public Shared Function GetItem( _
		   ByVal items As IEnumerable, _
		   ByVal selectionMethod As TemporalSelectionMethodEnum _
		   ) As Object

			Return GetItem(items, selectionMethod, Nothing)
		End Function


		''' <summary>
		''' Returns Nothing when items is Nothing, when the method is None, or when no item yields a
		''' DateTime. Items whose value is not a DateTime are skipped.
		''' </summary>
		Public Shared Function GetItem( _
		   ByVal items As IEnumerable, _
		   ByVal selectionMethod As TemporalSelectionMethodEnum, _
		   ByVal valueProvider As IItemValueProvider _
		   ) As Object
			If items IsNot Nothing AndAlso selectionMethod <> TemporalSelectionMethodEnum.None Then
				Dim selectedItem As Object = Nothing
				Dim selectedDateTime As DateTime = DateTime.MinValue

				For Each item As Object In items
					Dim dateTimeItem As Object = Nothing

					If valueProvider IsNot Nothing Then
						dateTimeItem = valueProvider.GetValue(item)
					Else
						dateTimeItem = item
					End If

					If TypeOf (dateTimeItem) Is DateTime Then
						Dim dateTime As DateTime = CType(dateTimeItem, DateTime)
						Dim relationship = (dateTime.CompareTo(selectedDateTime))

						' The first DateTime found is always taken. After that, only a strictly
						' later date (MostRecent) or a strictly earlier date (LeastRecent)
						' replaces it, so ties keep the earliest item in the sequence. For dates
						' T, T-1h, T with MostRecent, the first T wins: T-1h compares below it and
						' the second T compares equal.
						If selectedItem Is Nothing OrElse (selectionMethod = TemporalSelectionMethodEnum.MostRecent AndAlso relationship > 0) _
						 OrElse (selectionMethod = TemporalSelectionMethodEnum.LeastRecent AndAlso relationship < 0) Then

							selectedItem = item
							selectedDateTime = dateTime
						End If
					End If
				Next

				Return selectedItem
			End If
		End Function
#End Region
#End Region

#Region "Constructors"
		Public Sub New()
		End Sub


		Public Sub New(ByVal dateTime As DateTime)
			mDateTime = dateTime
		End Sub


		Public Sub New(ByVal dateTime As DateTime, ByVal relationship As TemporalRelationshipEnum)
			mDateTime = dateTime
			mTemporalRelationship = relationship
		End Sub


		Public Sub New(ByVal dateTime As DateTime, ByVal relationship As TemporalRelationshipEnum, ByVal invert As Boolean)
			MyBase.New(invert)
			mDateTime = dateTime
			mTemporalRelationship = relationship
		End Sub
#End Region

#Region "Private Fields"
		''' <summary>
		''' MinValue is also the type's default value, so the parameterless constructor compares
		''' against DateTime.MinValue.
		''' </summary>
		Private mDateTime As DateTime = DateTime.MinValue
		Private mTemporalRelationship As TemporalRelationshipEnum
#End Region

#Region "Public Properties"
		Public Property DateTime() As DateTime Implements IDateTimeFilterNode.DateTime
			Get
				DateTime = mDateTime
			End Get
			Set(ByVal Value As DateTime)
				mDateTime = Value
			End Set
		End Property


		Public Property Relationship() As TemporalRelationshipEnum Implements IDateTimeFilterNode.Relationship
			Get
				Relationship = mTemporalRelationship
			End Get
			Set(ByVal Value As TemporalRelationshipEnum)
				mTemporalRelationship = Value
			End Set
		End Property


		''' <summary>
		''' Forwards to the base flag, so interface callers and the inherited validation share one
		''' stored value.
		''' </summary>
		Protected Overloads Property Invert() As Boolean Implements IDateTimeFilterNode.Invert
			Get
				Invert = MyBase.Invert
			End Get
			Set(ByVal Value As Boolean)

				MyBase.Invert = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		Public Overrides Function Validate(ByVal item As Object) As Boolean Implements IDateTimeFilterNode.Validate
			Return ValidateItem(item)
		End Function
#End Region

#Region "Protected Methods"
		''' <summary>
		''' Supplies the stored date to the base class as the value that items are compared against.
		''' </summary>
		Protected Overrides Function GetReferenceValue() As Object
			Return mDateTime
		End Function


		Protected Overrides Function GetValueRelationship() As Integer
			Return mTemporalRelationship
		End Function
#End Region

	End Class
End Namespace
