' Text filter node whose compared value for each item is the definition keyword, taken from a
' provider shared by all instances; the constructors only forward text, relationship, case and
' inversion settings to TextFilterNode.
Option Explicit On
Option Strict On

Imports WeldeMex.Aceit.Util.Filtering


Public Class DefinitionFilter
	Inherits TextFilterNode
	Implements IItemValueProvider

	Private Shared sValueProvider As New DefinitionKeywordProvider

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
	''' Private, so reachable only through the IItemValueProvider interface.
	''' </summary>
	Private Function GetValue( ByVal item As Object ) As Object Implements IItemValueProvider.GetValue
		Return sValueProvider.GetValue( item )
	End Function

	#End Region


End Class
