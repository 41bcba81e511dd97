Option Compare Text

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Workspace

' The construction half of the partial class Library (Library_Libraries.vb holds the rest).
Partial Public Class Library

  ''' <summary>Creates an empty library with no name.</summary>
  Public Sub New()
    MyBase.New()
    Initialize()
  End Sub

  ''' <summary>Creates an empty library.</summary>
  Public Sub New(ByVal name As String)
    MyBase.New()
    Initialize()
    mName = name
  End Sub

  ''' <summary>Creates an empty library owned by owner.</summary>
  Public Sub New(ByVal name As String, ByVal owner As Object)
    MyClass.New(name)
    mOwner = owner
  End Sub

  ''' <summary>Opens a library from source; it is named after the source.</summary>
  Public Sub New(ByVal source As SourceBase)
    MyBase.New(source)
    Initialize()
    If source IsNot Nothing Then mName = Files.DecodeName(source.Name)
  End Sub

  ''' <summary>Makes a copy of library, its definition and its child libraries, with owner as parent.</summary>
  Public Sub New(ByVal library As Library, ByVal owner As Object)
    MyBase.New()
    Initialize()
    mOwner = owner
    If library IsNot Nothing Then
      mName = library.Name
      mIsSystem = library.IsSystem
      mDefinition.Content = library.Definition.Content
      For Each child As Library In library.Libraries
        mLibraries.Add(child.Clone(Me))
      Next
    End If
  End Sub

  Private Sub Initialize()
    mLibraries = New LibraryCollection()
    mDefinition = New Definition()
    mPropertiesTracker = New PropertiesTracker(Me, AddressOf OnModified)
    mAggregatesTracker = New AggregatesTracker(Me, AddressOf OnModified, mLibraries, mDefinition)
  End Sub

End Class
