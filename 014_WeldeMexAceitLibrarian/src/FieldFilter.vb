' Text filter node that compares against one chosen field of each item. The field ID lives in a
' FieldsProvider owned by this instance, and each constructor taking a field ID sets it on that
' provider after the base constructor has stored the text settings.
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util.Filtering


Public Class FieldFilter
	Inherits TextFilterNode
	Implements IItemValueProvider


	' Fields
	Private mValueProvider As New FieldsProvider


	' Methods
	#Region " Constructors "

	''' <summary>
	''' The provider's field ID stays at the enum's default value until FieldId is assigned.
	''' </summary>
	Public Sub New()
		MyBase.New()
		'Do nothing for now
	End Sub


	Public Sub New( ByVal fieldId As FieldIdEnum, ByVal text As String )
		MyBase.new( text )
		mValueProvider.FieldId = fieldId
	End Sub


	Public Sub New( ByVal fieldId As FieldIdEnum, ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean )
		MyBase.New( text, textualRelationship, caseInsensitive )
		mValueProvider.FieldId = fieldId
	End Sub


	Public Sub New( ByVal fieldId As FieldIdEnum, ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean, ByVal invert As Boolean )
		MyBase.New( text, textualRelationship, caseInsensitive, invert )
		mValueProvider.FieldId = fieldId
	End Sub

	#End Region

	#Region " Properties "

	''' <summary>
	''' Reads and writes pass straight to the provider, so a change takes effect on the next
	''' GetValue call.
	''' </summary>
	Public Property FieldId() As FieldIdEnum
		Get
			Return mValueProvider.FieldId
		End Get
		Set( ByVal Value As FieldIdEnum )
			mValueProvider.FieldId = Value
		End Set
	End Property

	#End Region


	' Methods
	#Region " Methods "

	Private Function GetValue( ByVal item As Object ) As Object Implements IItemValueProvider.GetValue
		Return mValueProvider.GetValue( item )
	End Function

	#End Region


End Class
