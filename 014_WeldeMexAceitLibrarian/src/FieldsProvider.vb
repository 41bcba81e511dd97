' Extracts field data from IFields items: GetValue returns the one field selected by FieldId, and
' GetValues returns all field values regardless of FieldId.
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util


Public Class FieldsProvider
	Implements Util.Filtering.IItemValueProvider, Util.Filtering.IItemValuesProvider

	''' <summary>
	''' Left at the enum's default value by the parameterless constructor.
	''' </summary>
	Private mFieldId As FieldIdEnum


	#Region " Constructors "

	Public Sub New()
	End Sub

	Public Sub New( ByVal fieldId As FieldIdEnum )
		mFieldId = fieldId
	End Sub

	#End Region

	#Region " Properties "

	Public Property FieldId() As FieldIdEnum
		Get
			Return mFieldId
		End Get
		Set( ByVal Value As FieldIdEnum )
			mFieldId = Value
		End Set
	End Property

	#End Region


	#Region " Methods "

	Public Function GetValue( ByVal item As Object ) As Object Implements Util.Filtering.IItemValueProvider.GetValue
		If TypeOf item Is IFields Then
			Return CType( item, IFields )( mFieldId )

		ElseIf TypeOf item Is String Then
			Return item

		End If
	End Function

	Public Function GetValues( ByVal item As Object ) As System.Collections.ICollection Implements Util.Filtering.IItemValuesProvider.GetValues
		If TypeOf item Is IFields Then
			' Strings are not passed through here as they are in GetValue; any non-IFields item
			' yields Nothing.
			Return CType( item, IFields ).Values
		End If
	End Function

	#End Region

End Class
