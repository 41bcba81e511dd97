Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Methodology
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml

Namespace Methodology
''' <summary>
''' Abstract base for cers. It holds description, definition keyword and the position in a parent
''' chain. Subclasses supply the keyword and phase code lists and decide how those lists are loaded.
''' </summary>
<ComVisible(True)> <Guid("6A26EA2D-D078-4C64-A1CE-30751264C5A1")> _
Public MustInherit Class CerBase
	Inherits WeldeMex.Aceit.Util.Events.ModifiedObjectBase
	Implements IDescription
	Implements IDefinitionKeyword
	Implements WeldeMex.Aceit.Librarian.Wbs.ISubjectKeywords
	Implements WeldeMex.Aceit.Librarian.Wbs.IPhaseCodes
	Implements ICerBase

	''' <summary>
	''' Initializes a new instance of the CerBase class.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		''' Instantiate a properties tracker.
		mPropertiesTracker = New PropertiesTracker(Me, AddressOf OnModified)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the CerBase class for a given library.
	''' </summary>
	''' <param name="library">A library for which to instantiate a cer object</param>
	''' <remarks></remarks>
	Public Sub New(ByVal library As Library)
		''' Store property values.
		mLibrary = library
		''' Instantiate a properties tracker.
		mPropertiesTracker = New PropertiesTracker(Me, AddressOf OnModified)
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the CerBase class for a given parent.
	''' </summary>
	''' <param name="parent">Parent of this instance</param>
	''' <remarks></remarks>
	Public Sub New(ByVal parent As CerBase)
		''' Instantiate a properties tracker.
		mPropertiesTracker = New PropertiesTracker(Me, AddressOf OnModified)
		' Assigning through the Parent property also sets the indenture level and the library.
		Me.Parent = parent
	End Sub
	
	''' <summary>
	''' Initializes a new instance of the CerBase class for a given parent
	''' with a description and a definition keyword.
	''' </summary>
	''' <param name="parent">Parent for this instance</param>
	''' <param name="description">Description of this instance</param>
	''' <param name="definitionKeyword">Keyword that defines this instance</param>
	''' <remarks></remarks>
	Public Sub New(ByVal parent As CerBase, ByVal description As String, _
	   ByVal definitionKeyword As String)
		' Chains to the parent constructor, then stores description and keyword directly in their
		' fields, bypassing the tracker.
		Me.New(parent)
		''' Store description and keyword.
		mDescription = description
		mDefinitionKeyword = definitionKeyword
	End Sub
	
	Public Property Parent() As CerBase
		Get
			Return mParent
		End Get
		Set(ByVal Value As CerBase)
			' The level is one more than the parent's at the moment of assignment, e.g. root 0,
			' child 1, grandchild 2. It is not updated if the parent later changes. Clearing the
			' parent resets the level to 0 and drops the library, including one given by the
			' library constructor.
			mParent = Value
			If Not Value Is Nothing Then
				mIndentureLevel = Value.IndentureLevel + 1
				mLibrary = Parent.Library
			Else
				mIndentureLevel = 0
				mLibrary = Nothing
			End If
		End Set
	End Property
	
	Public ReadOnly Property Library() As Library Implements ICerBase.Library
		Get
			Return mLibrary
		End Get
	End Property
	
	Public ReadOnly Property IndentureLevel() As Integer Implements ICerBase.IndentureLevel
		Get
			Return mIndentureLevel
		End Get
	End Property
	
	Public Property Description() As String Implements IDescription.Value, ICerBase.Description
		Get
			Return mDescription
		End Get
		Set(ByVal value As String)
			' Set the property and raise events iff it has changed.
			PropertiesTracker.SetValue(mDescription, value)
		End Set
	End Property
	
	Public Property DefinitionKeyword() As String Implements IDefinitionKeyword.Value, ICerBase.DefinitionKeyword
		Get
			Return mDefinitionKeyword
		End Get
		Set(ByVal value As String)
			' Set the property and raise events iff it has changed.
			PropertiesTracker.SetValue(mDefinitionKeyword, value)
		End Set
	End Property
	
	Protected Overrides ReadOnly Property PropertiesTracker() As WeldeMex.Aceit.Util.Events.PropertiesTracker
		Get
			Return mPropertiesTracker
		End Get
	End Property
	
	''' <summary>
	''' Returns the xml attributes for this instance.
	''' </summary>
	''' <remarks></remarks>
	Protected Overridable Function GetAttributes() As AttributesCollection
		''' Create a new attributes collection.
		GetAttributes = New AttributesCollection
		' Subject keywords and phase codes are saved as single space-joined strings, e.g.
		' {"A","B"} gives "A B". An empty list gives Nothing.
		GetAttributes.Set("description", Description, True)
		GetAttributes.Set("definition-keyword", DefinitionKeyword, True)
		GetAttributes.Set("subject-keywords", GetSpaceDelimitedString(Values), True)
		GetAttributes.Set("phase-codes", GetSpaceDelimitedString(PhaseCodes), True)
	End Function
	
	''' <summary>
	''' Sets this instance with attributes values provided
	''' in the given collection
	''' </summary>
	''' <remarks></remarks>
	Protected Overridable Sub SetAttributes(ByVal attributes As WeldeMex.Aceit.Util.Xml.AttributesCollection)
		''' Set description.
		mDescription = attributes("description")
		''' Set DefinitionKeyword.
		mDefinitionKeyword = attributes("definition-keyword")
		''' Set subject keywords.
		SetSubjectKeywords(attributes("subject-keywords"))
		''' Set phase codes.
		SetPhaseCodes(attributes("phase-codes"))
	End Sub
	
	''' <summary>
	''' Clears only description and keyword. Subclasses clear their own collections.
	''' </summary>
	Protected Overridable Sub Clear()
		''' Clears the collection.
		mDescription = Nothing
		mDefinitionKeyword = Nothing
	End Sub
	
	''' <summary>
	''' Unless a subclass overrides these, the base ignores the subject-keywords and phase-codes
	''' attributes on load.
	''' </summary>
	Protected Overridable Sub SetSubjectKeywords(ByVal xmlKeywords As String)
		''' Does nothing unless overridden.
	End Sub
	
	Protected Overridable Sub SetPhaseCodes(ByVal xmlCodes As String)
		''' Does nothing unless overridden.
	End Sub
	
	''' <summary>
	''' Values and PhaseCodes are StringCollection, so GetAttributes always binds to this overload.
	''' </summary>
	Private Function GetSpaceDelimitedString(ByVal collection As StringCollection) As String
		''' Return nothing if the collection is nothing or empty.
		If Not collection Is Nothing AndAlso collection.Count > 0 Then
			''' Copy the collection values to a string array.
			Dim values(collection.Count - 1) As String
			''' Get the string values of this collection.
			collection.CopyTo(values, 0)
			''' Return the values delimited by spaces.
			GetSpaceDelimitedString = String.Join(" ", values)
		End If
	End Function
	
	''' <summary>
	''' The elements must be strings, because CopyTo fills a String array.
	''' </summary>
	Private Function GetSpaceDelimitedString(ByVal collection As ICollection) As String
		''' Return nothing if the collection is nothing or empty.
		If Not collection Is Nothing AndAlso collection.Count > 0 Then
			''' Copy the collection values to a string array.
			Dim values(collection.Count - 1) As String
			''' Get the string values of this collection.
			collection.CopyTo(values, 0)
			''' Return the values delimited by spaces.
			GetSpaceDelimitedString = String.Join(" ", values)
		End If
	End Function
	
	''' <summary>
	''' Joins with single spaces and no leading space: "a","b" gives "a b". No items gives Nothing.
	''' </summary>
	Private Function GetSpaceDelimitedString(ByVal values As IEnumerable) As String
		''' Return nothing if the collection is nothing.
		If Not values Is Nothing Then
			Dim value As String
			''' Get the string values of this collection.
			For Each value In values
				If Not GetSpaceDelimitedString Is Nothing Then
					GetSpaceDelimitedString &= " " & value
				Else
					GetSpaceDelimitedString &= value
				End If
			Next
		End If
	End Function

	''' <summary>
	''' The subject keyword list. GetAttributes reads it when saving.
	''' </summary>
	Public MustOverride ReadOnly Property Values As StringCollection Implements WeldeMex.Aceit.Librarian.Wbs.ISubjectKeywords.Values

	Public MustOverride ReadOnly Property PhaseCodes As StringCollection Implements WeldeMex.Aceit.Librarian.Wbs.IPhaseCodes.Values

	Public MustOverride Function GetXml() As String

	Public MustOverride Sub SetXml(ByVal xmlString As String)
	
	''' ============================================================
	''' Member data.
	''' ============================================================

	Private mParent As CerBase
	Private mLibrary As Library
	Private mDescription As String
	Private mDefinitionKeyword As String
	Private mIndentureLevel As Integer
	Private mPropertiesTracker As PropertiesTracker
	
End Class
End Namespace
