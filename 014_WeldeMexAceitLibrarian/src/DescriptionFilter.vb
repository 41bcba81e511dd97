' Text filter node that compares against each item's description, obtained from a
' DescriptionProvider shared by every instance; the constructors only pass their text,
' relationship, case and inversion arguments to TextFilterNode.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util.Filtering


<ComVisible( True ), Guid( "08C0A1F9-CC4F-4341-AE17-5F67176FE5C4" )> _
Public Class DescriptionFilter
	Inherits TextFilterNode
	Implements IItemValueProvider

	''' <summary>
	''' The provider holds no state, so one shared instance serves all filters.
	''' </summary>
	Private Shared sValueProvider As New DescriptionProvider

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
	''' Private, so callers reach it only through IItemValueProvider.
	''' </summary>
	Private Function GetValue( ByVal item As Object ) As Object Implements IItemValueProvider.GetValue
		Return sValueProvider.GetValue( item )
	End Function

	#End Region


End Class
