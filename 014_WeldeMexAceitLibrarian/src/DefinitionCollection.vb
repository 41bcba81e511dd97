Option Compare Text
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Workspace


<ComVisible( True ), Guid( "5513A9CF-9CC6-4BE4-A950-7274729C7E6C" )> _
Public Class DefinitionCollection
	Inherits GenericCollection( Of Definition )
	Implements IDefinitionCollection


	' Interface
	#Region " Constructors "

	'Default and Copy constructors are implemented by the base class; they are recreated here to avoid
	' an Obsolete warning when using the default constructor.
	Public Sub New()
		MyBase.New()
		' Do nothing for now
	End Sub


	Public Sub New( ByVal items As System.Collections.IEnumerable )
		' Call the base class
		MyBase.New( items )
	End Sub


	''' <summary>
	''' Only a DefinitionLibrary yields items. Any other library gives Nothing.
	''' </summary>
	Private Shared Function GetDefinitions( ByVal library As Library ) As System.Collections.ICollection
		If TypeOf library Is DefinitionLibrary Then
			Return CType( library, DefinitionLibrary ).Definitions
		End If
	End Function
	''' <summary>
	''' Uses the library itself if it is a definition library. Otherwise it uses the first direct
	''' child that is a DefinitionLibrary named "Definitions", compared case-insensitively under
	''' Option Compare Text. This must match DefinitionLibrary.DefaultName. Deeper descendants are
	''' not searched, and a null library gives Nothing.
	''' </summary>
	Private Shared Function GetDefinitionLibrary( ByVal library As Library ) As Library
		If TypeOf library Is DefinitionLibrary Then
			' The context is already a definition library; return it
			Return library

		ElseIf Not library Is Nothing Then
			' Search the children of the source library for the definitions library
			For Each childLibrary As Library In library.Libraries
				If TypeOf childLibrary Is DefinitionLibrary AndAlso childLibrary.Name = "Definitions" Then
					Return childLibrary
				End If
			Next

			' Return nothing if no definition library was found
		End If
	End Function
	''' <summary>
	''' Same as the depth overload, with toDepth -1 and no ancestor search.
	''' </summary>
	Public Sub New( ByVal librariesProvider As ILibrariesProvider )
		MyBase.New( Library.GetItems( librariesProvider, -1, False, AddressOf GetDefinitions, AddressOf GetDefinitionLibrary ) )
	End Sub

	''' <summary>
	''' Uses toDepth -1, as the keyword-only overload does.
	''' </summary>
	Public Sub New( ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean )
		MyBase.New( Library.GetItems( librariesProvider, -1, searchAncestors, AddressOf GetDefinitions, AddressOf GetDefinitionLibrary ) )
	End Sub

	''' <summary>
	''' Ancestors are not searched.
	''' </summary>
	Public Sub New( ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer )
		MyBase.New( Library.GetItems( librariesProvider, toDepth, False, AddressOf GetDefinitions, AddressOf GetDefinitionLibrary ) )
	End Sub

	Public Sub New( ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean )
		MyBase.New( Library.GetItems( librariesProvider, toDepth, searchAncestors, AddressOf GetDefinitions, AddressOf GetDefinitionLibrary ) )
	End Sub

	#End Region

	#Region " Properties "

	Public Overloads Overrides ReadOnly Property Item( ByVal index As Integer ) As Definition Implements IDefinitionCollection.Item
		Get
			Return MyBase.Item( index )
		End Get
	End Property


	Public Overloads Overrides ReadOnly Property Count() As Integer Implements IDefinitionCollection.Count
		Get
			Return MyBase.Count
		End Get
	End Property

	''' <summary>
	''' The first definition with the keyword, or Nothing. Case-insensitive under Option Compare Text.
	''' </summary>
	Public Function Find( ByVal keyword As String ) As Definition Implements IDefinitionCollection.Find
		For Each definition As Definition In Me
			If definition.Keyword = keyword Then Return definition
		Next
		Return Nothing
	End Function

	#End Region

End Class
