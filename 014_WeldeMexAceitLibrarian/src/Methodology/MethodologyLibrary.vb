' A library type that pairs the base Library behaviour with its own MethodologyFile, which holds
' the library's CERs and is backed by a source named library.methodology. Every constructor ends
' by registering that file with AggregatesTracker, either directly or through the constructor it
' chains to. IsModified and Sign cover both the library and the file. When sources are scanned, a
' source named library.methodology is taken as the file's source, and other child sources become
' DefinitionLibrary or nested MethodologyLibrary instances. Option Compare Text makes these name
' tests case-insensitive.
Option Compare Text

Imports System.Collections
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Cryptography

Namespace Methodology

  ''' <summary>
  ''' Represents a methodology library.
  ''' </summary>
  <Guid("4B7871A7-7EAF-4195-B775-2A742E72F780")>
  <ComVisible(True)>
  Public Class MethodologyLibrary
    Inherits Library
    Implements IMethodologyLibrary

    ''' <summary>
    ''' When the caller omits them, the overloads use toDepth = -1 and searchAncestors = False. Each
    ''' overload passes GetType(MethodologyLibrary) so the collection is limited to this type.
    ''' </summary>
    Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider) As LibraryCollection
      Return New LibraryCollection(librariesProvider, -1, False, GetType(MethodologyLibrary))
    End Function

    Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean) As LibraryCollection
      Return New LibraryCollection(librariesProvider, -1, searchAncestors, GetType(MethodologyLibrary))
    End Function

    Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer) As LibraryCollection
      Return New LibraryCollection(librariesProvider, toDepth, False, GetType(MethodologyLibrary))
    End Function

    Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As LibraryCollection
      Return New LibraryCollection(librariesProvider, toDepth, searchAncestors, GetType(MethodologyLibrary))
    End Function

    ''' <summary>
    ''' Name used by the parameterless constructor and by the constructors that take only the
    ''' isSystem flag.
    ''' </summary>
    Friend Shared ReadOnly DefaultName As String = "Methodology"

#Region " Constructor "

    Public Sub New()
      Me.New(DefaultName)
    End Sub

    Public Sub New(ByVal methodologyLibrary As MethodologyLibrary)
      Me.New(methodologyLibrary, Nothing)
    End Sub

    Public Sub New(ByVal methodologyLibrary As MethodologyLibrary, ByVal owner As Object)
      MyBase.New(methodologyLibrary, owner)
      ' VB runs field initializers after MyBase.New, so mMethodologyFile is already this
      ' instance's own new file here. The other library's file contents are copied into it, and
      ' the two objects are not shared.
      Me.mMethodologyFile.Copy(methodologyLibrary.mMethodologyFile)
      ' The file is registered after the copy. Each constructor repeats this step because every
      ' instance has its own file.
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Public Sub New(ByVal name As String)
      MyBase.New(name)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Public Sub New(ByVal name As String, ByVal owner As Object)
      MyBase.New(name, owner)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Public Sub New(ByVal source As Workspace.SourceBase)
      MyBase.New(source)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal isSystem As Boolean)
      MyBase.New(DefaultName, isSystem)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal isSystem As Boolean, ByVal owner As Object)
      MyBase.New(DefaultName, isSystem, owner)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal name As String, ByVal isSystem As Boolean)
      MyBase.New(name, isSystem)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal name As String, ByVal isSystem As Boolean, ByVal owner As Object)
      MyBase.New(name, isSystem, owner)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal source As Workspace.SourceBase, ByVal isSystem As Boolean)
      MyBase.New(source, isSystem)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

    Friend Sub New(ByVal source As Workspace.SourceBase, ByVal isSystem As Boolean, ByVal parent As Object)
      MyBase.New(source, isSystem, parent)
      Me.AggregatesTracker.AddAggregates(mMethodologyFile)
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Cers As CerCollection
      Get
        ' Loads the library source first, so the CERs are read after loading and not from whatever
        ' the file held before.
        Me.LoadSource()
        Return mMethodologyFile.Cers
      End Get
    End Property

    Public Overrides ReadOnly Property IsModified As Boolean Implements IMethodologyLibrary.IsModified
      Get
        ' Modified when either the base library or the methodology file reports a change.
        Return MyBase.IsModified OrElse mMethodologyFile.IsModified
      End Get
    End Property

    ''' <summary>
    ''' Private, so only callers using IMethodologyLibrary reach it, and it returns the base
    ''' collection unchanged.
    ''' </summary>
    Private ReadOnly Property Libraries As LibraryCollection Implements IMethodologyLibrary.Libraries
      Get
        Return MyBase.Libraries
      End Get
    End Property

#End Region

#Region " Sign "

    Overrides Sub Sign(ByVal signingKey As ISigningKey)
      MyBase.Sign(signingKey)
      If Not mMethodologyFile Is Nothing Then
        ' The key is reassigned only when the file has none or has one with a different Id.
        ' Signing again with the same key leaves the file untouched.
        If mMethodologyFile.SigningKey Is Nothing OrElse mMethodologyFile.SigningKey.Id <> signingKey.Id Then
          mMethodologyFile.SigningKey = signingKey
        End If
      End If
    End Sub

    Public Overrides Function Clone(ByVal owner As Library) As Library
      ' Uses the copy constructor, so the clone gets a copied methodology file and the given
      ' owner.
      Return New MethodologyLibrary(Me, owner)
    End Function

#End Region

#Region " Source Management "

    Protected Overrides Function LibraryFactory(ByVal source As Workspace.SourceBase) As Library
      ' Compared case-insensitively after the extension is trimmed. For example, Definitions.xml
      ' becomes a DefinitionLibrary and anything else becomes a nested MethodologyLibrary. Both
      ' inherit this library's IsSystem flag and take it as parent.
      If Files.TrimExtension(source.Name) = "definitions" Then
        Return New DefinitionLibrary(source, Me.IsSystem, Me)
      Else
        Return New MethodologyLibrary(source, Me.IsSystem, Me)
      End If
    End Function

    Protected Overrides Function SubordinateSource(ByVal source As Workspace.SourceBase) As Boolean
      ' The base class gets the first claim. Only if it declines is the name library.methodology,
      ' in any letter case, bound to the file as its source and reported as claimed.
      If MyBase.SubordinateSource(source) Then
        Return True
      ElseIf source IsNot Nothing AndAlso source.Name = "library.methodology" Then
        Me.mMethodologyFile.Source = source
        Return True
      Else
        Return False
      End If
    End Function

    Protected Overrides Function GetSubordinantDataObjects() As System.Collections.ICollection
      ' Copies the base list into a new ArrayList and appends the methodology file, so the file is
      ' included in the returned data objects.
      Dim dataObjects As New System.Collections.ArrayList(MyBase.GetSubordinantDataObjects())
      dataObjects.Add(Me.mMethodologyFile)
      Dim source As Workspace.SourceBase = Me.Source
      If TypeOf source Is Workspace.FileSource Then
        ' Only Archive and Folder file sources open the methodology file here. Other source types
        ' leave its source as it was.
        If source.Type = Workspace.SourceTypeEnum.Archive OrElse source.Type = Workspace.SourceTypeEnum.Folder Then
          Dim fileSource As Workspace.FileSource = CType(source, Workspace.FileSource)
          If Not Me.mMethodologyFile Is Nothing Then
            ' Reopens only when the file has no source yet or IsFileLibraryDifferent reports a
            ' difference. Otherwise the existing source is kept.
            If mMethodologyFile.Source Is Nothing OrElse Me.IsFileLibraryDifferent(mMethodologyFile.Source) Then
              Me.mMethodologyFile.Source = fileSource.Open("library.methodology", Workspace.SourceTypeEnum.File)
            End If
          End If
        End If
      End If
      Return dataObjects
    End Function

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Passes Me to the file at construction. Because it is a field initializer, it runs before the
    ''' body of every constructor.
    ''' </summary>
    Private mMethodologyFile As New MethodologyFile(Me)

#End Region

  End Class

End Namespace
