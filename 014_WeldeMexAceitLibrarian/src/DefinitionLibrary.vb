' Holds a named library of Definition objects alongside whatever the base Library manages.
' SubordinateSource turns each rtf source the base does not claim into a Definition keyed by the
' decoded file name. GetSubordinantDataObjects reverses that mapping, opening a file named from
' the encoded keyword for any definition lacking a matching source. The copy constructor clones
' each definition, so the copy shares no Definition objects with the original.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Workspace


<ComVisible( True ), Guid( "B775390D-49CD-4E85-9135-A0869B4212DB" )> _
Public Class DefinitionLibrary
	Inherits Library
	Implements IDefinitionLibrary


	' Fields
	Private mDefinitions As New DefinitionCollection
	''' <summary>
	''' The child-library search in DefinitionCollection compares against this same name written
	''' literally, so renaming it here would stop that lookup from finding the library.
	''' </summary>
	Friend Shared ReadOnly DefaultName As String = "Definitions"


	' Interface
	#Region " Constructors "

	Public Sub New()
		MyBase.new( DefaultName )
	End Sub


	Public Sub New( ByVal definitionLibrary As DefinitionLibrary )
		Me.New( definitionLibrary, Nothing )
	End Sub


	Public Sub New( ByVal definitionLibrary As DefinitionLibrary, ByVal owner As Object )
		MyBase.New( definitionLibrary, owner )

		' Copy the contents of the specified library
		For Each childDefinition As Definition In definitionLibrary.Definitions
			' Nothing entries are skipped; each kept definition is copied through Clone, which
			' duplicates its keyword and content.
			If Not childDefinition Is Nothing Then
				mDefinitions.Add( childDefinition.Clone() )
			End If
		Next
	End Sub


	Public Sub New( ByVal name As String )
		MyBase.new( name )
	End Sub


	Public Sub New( ByVal name As String, ByVal owner As Object )
		MyBase.new( name, owner )
	End Sub


	Public Sub New( ByVal source As SourceBase )
		MyBase.new( source )
	End Sub


	Friend Sub New( ByVal isSystem As Boolean )
		MyBase.New( DefaultName, isSystem )
	End Sub


	Friend Sub New( ByVal isSystem As Boolean, ByVal owner As Object )
		MyBase.New( DefaultName, isSystem, owner )
	End Sub


	Friend Sub New( ByVal name As String, ByVal isSystem As Boolean )
		MyBase.New( name, isSystem )
	End Sub


	Friend Sub New( ByVal name As String, ByVal isSystem As Boolean, ByVal owner As Object )
		MyBase.New( name, isSystem, owner )
	End Sub


	Friend Sub New( ByVal source As SourceBase, ByVal isSystem As Boolean )
		MyBase.New( source, isSystem )
	End Sub


	Friend Sub New( ByVal source As SourceBase, ByVal isSystem As Boolean, ByVal parent As Object )
		MyBase.New( source, isSystem, parent )
	End Sub

	#End Region

	#Region " Properties "

	Public ReadOnly Property Definitions() As DefinitionCollection Implements IDefinitionLibrary.Definitions
		Get
			' Ensure the library has been loaded
			LoadSource()

			Return mDefinitions
		End Get
	End Property


	Public Overloads Overrides Property Source() As SourceBase
		Get
			Return MyBase.Source
		End Get
		Set( ByVal Value As SourceBase )
			MyBase.Source = Value
		End Set
	End Property

	#End Region

	#Region " Methods "

	Public Overloads Overrides Function Clone( ByVal owner As Library ) As Library
		Return New DefinitionLibrary( Me, owner )
	End Function

	Protected Overloads Overrides Function LibraryFactory( ByVal source As SourceBase ) As Library
		' Child libraries are built as definition libraries with this library's system flag and
		' with this library as parent.
		Return New DefinitionLibrary( source, IsSystem, Me )
	End Function

	Protected Overloads Overrides Function SubordinateSource( ByVal source As SourceBase ) As Boolean
		' Sources the base class accepts take precedence. Otherwise a source is accepted only when
		' its extension equals "rtf", case-insensitively under Option Compare Text, and any other
		' source falls through to return False.
		If MyBase.SubordinateSource( source ) Then
			Return True

		ElseIf Not source Is Nothing AndAlso Files.GetExtension( source.Name ) = "rtf" Then
			' Add a child definition for this source
			mDefinitions.Add( New Definition( Files.DecodeName( source.Name, Nothing ), source ) )
			Return True
		End If
	End Function

	Protected Overloads Overrides Function GetSubordinantDataObjects() As System.Collections.ICollection
		' Get the standard collections
		Dim items As New ArrayList( MyBase.GetSubordinantDataObjects() )
		items.AddRange( mDefinitions )

		' Connect the child objects to their storage
		Dim asFile As FileSource = TryCast( Source, FileSource )
		' Only folder and archive file sources can open named children; other sources leave each
		' definition's Source as it is. The items list holds the same Definition references, so
		' Sources assigned in this loop show in the returned collection.
		If asFile IsNot Nothing AndAlso (asFile.Type = SourceTypeEnum.Folder OrElse asFile.Type = SourceTypeEnum.Archive) Then
			For Each childDefinition As Definition In mDefinitions
				' Ensure the source has been connected
				If childDefinition.Source Is Nothing OrElse IsFileLibraryDifferent( childDefinition.Source ) Then
					' The composite source inherited by the library must be applied
					childDefinition.Source = asFile.Open( Files.EncodeName( childDefinition.Keyword, "rtf" ), SourceTypeEnum.File )
				End If
			Next
		End If

		' Return the aggregation
		Return items
	End Function

	#End Region

End Class
