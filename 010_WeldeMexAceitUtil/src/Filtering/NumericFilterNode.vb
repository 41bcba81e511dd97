' Filters items by comparing a value against a stored numeric reference under a numeric
' relationship, with optional inversion. The Number setter admits only values whose runtime type
' appears in a shared table of numeric types, or any enum, and every constructor that takes a
' number goes through that setter. Validation itself is inherited: the GetReferenceValue and
' GetValueRelationship overrides feed the stored number and relationship to the base class.
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.SelectionHelpers

Namespace Filtering
	<GuidAttribute("B1C2BE0E-CE62-4099-B3E5-3C998252ED23"), ComVisibleAttribute(True)> _
		Public Class NumericFilterNode
		Inherits ComparativeFilterNodeBase
		Implements INumericFilterNode

#Region "Constructors"
		''' <summary>
		''' Leaves Number as Nothing, since the setter check only runs on assignment.
		''' </summary>
		Public Sub New()
		End Sub


		Public Sub New(ByVal number As Object)
			Me.Number = number
		End Sub


		Public Sub New(ByVal number As Object, ByVal relationship As NumericRelationshipEnum)
			Me.Number = number
			mNumericRelationship = relationship
		End Sub


		Public Sub New(ByVal number As Object, ByVal relationship As NumericRelationshipEnum, ByVal invert As Boolean)
			MyBase.New(invert)
			Me.Number = number
			mNumericRelationship = relationship
		End Sub
#End Region

#Region "Private Static Fields"
		''' <summary>
		''' Types are matched by the exact runtime type, not by assignability, except that any enum
		''' value is accepted. DateTime, TimeSpan and Char count as numeric here.
		''' </summary>
		Private Shared sNumericTypes As ArrayList

		''' <summary>
		''' Runs once before the type is first used, so the table is filled before any constructor
		''' calls the Number setter.
		''' </summary>
		Shared Sub New()
			sNumericTypes = New ArrayList
			sNumericTypes.Add(GetType(Integer))
			sNumericTypes.Add(GetType(Double))
			sNumericTypes.Add(GetType(Decimal))
			sNumericTypes.Add(GetType([Enum]))
			sNumericTypes.Add(GetType(Byte))
			sNumericTypes.Add(GetType(Char))
			sNumericTypes.Add(GetType(DateTime))
			sNumericTypes.Add(GetType(TimeSpan))
			sNumericTypes.Add(GetType(Short))
			sNumericTypes.Add(GetType(Single))
			sNumericTypes.Add(GetType(UShort))
			sNumericTypes.Add(GetType(UInteger))
			sNumericTypes.Add(GetType(Long))
			sNumericTypes.Add(GetType(ULong))
		End Sub
#End Region

#Region "Private Fields"
		Private mNumber As Object
		Private mNumericRelationship As NumericRelationshipEnum
#End Region

#Region "Protected Shared Methods"
		Protected Shared Function IsNumeric(ByVal value As Object) As Boolean
			' IndexOf compares Type objects for equality, so an SByte, or a String such as "5", is
			' rejected. A specific enum's runtime type never equals System.Enum, so the TypeOf
			' test is what admits enum values.
			Return (value IsNot Nothing AndAlso (sNumericTypes.IndexOf(value.GetType) >= 0 OrElse TypeOf value Is System.Enum))
		End Function
#End Region

#Region "Public Properties"
		''' <summary>
		''' Gets/Sets the number being used as a reference
		''' </summary>
		Public Property Number() As Object Implements INumericFilterNode.Number
			Get
				Number = mNumber
			End Get
			Set(ByVal Value As Object)
				If IsNumeric(Value) = True Then
					mNumber = Value
				Else
					' Nothing and non-numeric values leave the current number unchanged and throw.
					Throw New ArgumentException("value must be numeric")
				End If
			End Set
		End Property

		''' <summary>
		''' Gets/Sets the numeric relationship of the filter
		''' </summary>
		Public Property Relationship() As NumericRelationshipEnum Implements INumericFilterNode.Relationship
			Get
				Relationship = mNumericRelationship
			End Get
			Set(ByVal Value As NumericRelationshipEnum)
				mNumericRelationship = Value
			End Set
		End Property

		Protected Shadows Property Invert() As Boolean Implements INumericFilterNode.Invert
			Get
				Invert = MyBase.Invert
			End Get
			Set(ByVal Value As Boolean)

				MyBase.Invert = Value
			End Set
		End Property
#End Region

#Region "Public Methods"
		Public Overrides Function Validate(ByVal item As Object) As Boolean Implements INumericFilterNode.Validate
			Return ValidateItem(item)
		End Function
#End Region

#Region "Protected Methods"
		Protected Overrides Function GetReferenceValue() As Object
			Return mNumber
		End Function


		''' <summary>
		''' The enum value widens to its Integer code for the base class.
		''' </summary>
		Protected Overrides Function GetValueRelationship() As Integer
			Return mNumericRelationship
		End Function
#End Region

	End Class
End Namespace
