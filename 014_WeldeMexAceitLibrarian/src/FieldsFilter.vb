' Text filter node that supplies every field value of an item for comparison, rather than a single
' value, through a FieldsProvider shared by all instances.
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util.Filtering


Public Class FieldsFilter
	Inherits TextFilterNode
	Implements IItemValuesProvider

	''' <summary>
	''' Its FieldId is never set, which does not matter because GetValues ignores it.
	''' </summary>
	Private Shared sValueProvider As New FieldsProvider


	#Region " Constructors "

	Public Sub New()
		MyBase.New()
		'Do nothing for now
	End Sub

	Public Sub New( ByVal text As String )
		MyBase.new( text )
	End Sub

	Public Sub New( ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean )
		MyBase.New( text, textualRelationship, caseInsensitive )
	End Sub

	Public Sub New( ByVal text As String, ByVal textualRelationship As TextualRelationshipEnum, ByVal caseInsensitive As Boolean, ByVal invert As Boolean )
		MyBase.New( text, textualRelationship, caseInsensitive, invert )
	End Sub

	#End Region

	#Region " Methods "

	''' <summary>
	''' Unlike the other filters' GetValue, this method is public; a non-IFields item yields
	''' Nothing.
	''' </summary>
	Public Function GetValues( ByVal item As Object ) As System.Collections.ICollection Implements IItemValuesProvider.GetValues
		Return sValueProvider.GetValues( item )
	End Function

	#End Region

End Class
