' Represents a keyword with its text content, optionally backed by a SourceBase whose data is read
' and written as UTF-8. The Content getter and setter both call LoadSource before touching the
' content field. The overridden OnLoadingSource and OnUpdatingSource handlers move text between
' that field and the Source.
Option Compare Text
Option Strict On

Imports System.Runtime.InteropServices

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Workspace


<ComVisible( True ), Guid( "4E5B6703-65FE-4675-A38A-91436944F731" )> _
Public Class Definition
	Inherits DataObjectBase
	Implements IDefinition, IUniqueIdentifier

	' Fields
	Private mKeyword As String
	Private mContent As String
	''' <summary>
	''' Set to True by the keyword-and-content constructor, by Copy and by a changed Content;
	''' nothing in this class sets it back to False.
	''' </summary>
	Private mIsModified As Boolean


	' Interface
	#Region " Constructors "

	' ... Default
	Public Sub New()
		' Do nothing for now
	End Sub


	' ... Definition Object
	Public Sub New( ByVal definition As Definition )
		Copy( definition )
	End Sub


	' ... Keyword
	Public Sub New( ByVal keyword As String )
		mKeyword = keyword
	End Sub


	' ... Keyword and Content
	Public Sub New( ByVal keyword As String, ByVal content As String )
		mKeyword = keyword
		mContent = content
		' Content given directly has no stored copy yet, so the definition starts out modified;
		' the keyword-only and source constructors leave the flag False.
		mIsModified = True
	End Sub


	' ... Keyword and Source
	Public Sub New( ByVal keyword As String, ByVal source As SourceBase )
		MyBase.New( source )
		mKeyword = keyword
	End Sub


	' ... Source
	Public Sub New( ByVal source As SourceBase )
		MyBase.New( source )
	End Sub

	#End Region

	#Region " Properties "

	Public Property Keyword() As String Implements IDefinition.Keyword, IUniqueIdentifier.Value
		Get
			Return mKeyword
		End Get
		Set( ByVal Value As String )
			mKeyword = Value
		End Set
	End Property


	Public Overrides Property Source() As SourceBase
		Get
			Return MyBase.Source
		End Get
		Set( ByVal Value As SourceBase )
			MyBase.Source = Value
		End Set
	End Property


	Public Property Content() As String Implements IDefinition.Content
		Get
			' Load the Source if necessary
			LoadSource( False, True )

			Return mContent
		End Get
		Set( ByVal Value As String )
			' Load the Source first so that a later read does not replace the assigned text
			LoadSource( False, True )

			' String.Equals compares ordinally, so unlike the = operator under Option Compare Text
			' a change in letter case alone still counts as a modification.
			If Not String.Equals( mContent, Value ) Then
				mContent = Value
				mIsModified = True
			End If
		End Set
	End Property


	Public Overloads Overrides ReadOnly Property IsModified() As Boolean Implements IDefinition.IsModified
		Get
			Return mIsModified
		End Get
	End Property

	#End Region

	#Region " Methods "

	Public Function Clone() As Definition
		Return New Definition( Me )
	End Function

	Public Sub Copy( ByVal definition As Definition )
		If Not definition Is Nothing Then
			mKeyword = definition.Keyword
			' Reading Content loads the other definition's source first, so the copy receives the
			' stored text; the Source itself is not transferred.
			mContent = definition.Content
			mIsModified = True
		End If
	End Sub

	#End Region


	' Implementation
	#Region " Source Handlers "

	Protected Overrides Function OnLoadingSource( ByVal reloading As Boolean, ByVal deep As Boolean ) As Boolean
		If Not Source Is Nothing Then
			mContent = Source.GetData( System.Text.Encoding.UTF8 )
		End If
	End Function


	Protected Overrides Sub OnUpdatingSource()
		If Not Source Is Nothing Then
			Source.SetData( Content, System.Text.Encoding.UTF8 )
		End If
	End Sub

	#End Region

End Class
