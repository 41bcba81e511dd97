Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml


''' <summary>
''' Field values keyed by FieldIdEnum, which convert to and from attributes named after the enum
''' members.
''' </summary>
Public Class FieldCollection
	Inherits GenericDictionary( Of FieldIdEnum, String )

	' Methods
	#Region " Constructors "

	Public Sub New()
		MyBase.New()
		'Do nothing for now
	End Sub

	#End Region

	#Region " Properties "

	Default Public Shadows Property Value( ByVal fieldId As FieldIdEnum ) As String
		Get
			Return MyBase.Item( fieldId )
		End Get
		Set( ByVal newValue As String )
			MyBase.Item( fieldId ) = newValue
		End Set
	End Property

	#End Region

	#Region " Methods "

	Public Overrides Sub Add( ByVal fieldId As FieldIdEnum, ByVal value As String )
		' Base method handles bad references
		MyBase.Add( fieldId, value )
	End Sub


	Public Overrides Function Remove( ByVal fieldId As FieldIdEnum ) As String
		' Base method handles bad references
		Return MyBase.Remove( fieldId )
	End Function


	Public Function GetAttributes() As AttributesCollection
		Dim attributes As New AttributesCollection

		' Add the attribute name and value for each field
		For Each fieldId As FieldIdEnum In Keys
			' The attribute name is the enum member's name, which is the same name SetAttributes
			' looks up.
			attributes( fieldId.ToString ) = Item( fieldId )
		Next

		' Return the result
		Return attributes
	End Function


	''' <summary>
	''' Reads every FieldIdEnum name except Undefined and skips attributes that are Nothing.
	''' Existing entries are not cleared first, so this adds to the current fields.
	''' </summary>
	Public Sub SetAttributes( ByVal attributes As AttributesCollection )
		For Each fieldName As String In System.Enum.GetNames( GetType( FieldIdEnum ) )

			' Get the field ID from its name
			Dim fieldId As FieldIdEnum = Util.Enum.ParseEnum( fieldName, FieldIdEnum.Undefined )

			' Add the field only if non-blank
			If fieldId <> FieldIdEnum.Undefined Then
				If Not attributes( fieldName ) Is Nothing Then
					MyBase.Add( fieldId, attributes( fieldName ) )
				End If
			End If
		Next
	End Sub

	#End Region

End Class
