' Models a WBS library as a Library that holds one WbsFile and a collection of expansion sets
' keyed by name. When the base class opens a source, SubordinateSource sends the "library.wbs"
' entry to the WbsFile and turns each ".expansions" entry into an ExpansionSet, while
' LibraryFactory turns child sources into definition or nested WBS libraries. Every constructor
' registers both members with AggregatesTracker, and the public collection properties call
' LoadSource before returning, so content is read on first access. When the library's own source
' is a folder or archive, GetSubordinantDataObjects gives each aggregate a file source inside it,
' and Sign pushes the signing key down to them. Option Compare Text makes every string comparison
' here case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Files
Imports WeldeMex.Aceit.Workspace

Namespace Wbs

''' <summary>
''' Represents a Work Breakdown Structure library.
''' Contains expansions, variables, phases, subjects, ... .
''' </summary>
<ComVisible(True)> _
<Guid("8CD18C8B-5D4F-4B45-B5B1-92C03B3245F9")> _
Public Class WbsLibrary
    Inherits Library
    Implements IWbsLibrary

    ''' <summary>
    ''' Used as the name by the parameterless constructor and by the Friend constructors that take
    ''' only isSystem.
    ''' </summary>
    Friend Shared ReadOnly DefaultName As String = "WBS"

    Public Overloads Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider) As LibraryCollection
        ' Overloads without toDepth pass -1 and overloads without searchAncestors pass False; the
        ' type argument limits every result to WbsLibrary instances.
        Return New LibraryCollection(librariesProvider, -1, False, GetType(WbsLibrary))
    End Function

    Public Overloads Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean) As LibraryCollection
        Return New LibraryCollection(librariesProvider, -1, searchAncestors, GetType(WbsLibrary))
    End Function

    Public Overloads Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer) As LibraryCollection
        Return New LibraryCollection(librariesProvider, toDepth, False, GetType(WbsLibrary))
    End Function

    Public Overloads Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As LibraryCollection
        Return New LibraryCollection(librariesProvider, toDepth, searchAncestors, GetType(WbsLibrary))
    End Function

    Public Sub New()
        MyClass.New(DefaultName)
    End Sub

    ''' <summary>Makes a copy of wbsLibrary with library as parent.</summary>
    Public Sub New(ByVal wbsLibrary As WbsLibrary)
        ' The copy gets Nothing as its owner.
        MyClass.New(wbsLibrary, Nothing)
    End Sub

    ''' <summary>Makes a copy of wbsLibrary with owner as parent.</summary>
    Public Sub New(ByVal wbsLibrary As WbsLibrary, ByVal owner As Object)
        MyBase.New(wbsLibrary, owner)
        ' The WbsFile content is copied before the expansion sets, and the sets are cloned with
        ' this new library as their owner.
        mWbsFile.Copy(wbsLibrary.mWbsFile)
        ' Reading the ExpansionSets property runs LoadSource on the source library, so its sets
        ' are loaded before they are cloned; Nothing entries and clones that come back Nothing are
        ' skipped, and each copy is keyed by its Id.
        For Each xSet As ExpansionSet In wbsLibrary.ExpansionSets
            If xSet IsNot Nothing Then
                Dim xSetCopy As ExpansionSet = xSet.Clone(Me)
                If xSetCopy IsNot Nothing Then
                    mExpansionSets.Add(xSetCopy.Id, xSetCopy)
                End If
            End If
        Next
        ' Registration comes after the copying so the tracker receives the filled WbsFile and
        ' collection.
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library.</summary>
    Public Sub New(ByVal name As String)
        MyBase.new(name)
        ' Every constructor ends with these same two registrations; a new constructor must repeat
        ' them, or the tracker will not know about the WbsFile and expansion sets.
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library.</summary>
    Public Sub New(ByVal name As String, ByVal owner As Object)
        MyBase.new(name, owner)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Opens a library from source.</summary>
    Public Sub New(ByVal source As SourceBase)
        MyBase.new(source)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library.</summary>
    Friend Sub New(ByVal isSystem As Boolean)
        MyBase.new(DefaultName, isSystem)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library.</summary>
    Friend Sub New(ByVal isSystem As Boolean, ByVal owner As Object)
        MyBase.new(DefaultName, isSystem, owner)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library with name.</summary>
    Friend Sub New(ByVal name As String, ByVal isSystem As Boolean)
        MyBase.new(name, isSystem)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Creates an empty library with name.</summary>
    Friend Sub New(ByVal name As String, ByVal isSystem As Boolean, ByVal owner As Object)
        MyBase.new(name, isSystem, owner)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Opens a library from source.</summary>
    Friend Sub New(ByVal source As SourceBase, ByVal isSystem As Boolean)
        MyBase.New(source, isSystem)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub

    ''' <summary>Opens a library from source.</summary>
    Friend Sub New(ByVal source As SourceBase, ByVal isSystem As Boolean, ByVal parent As Object)
        MyBase.New(source, isSystem, parent)
        AggregatesTracker.AddAggregates(mWbsFile)
        AggregatesTracker.AddAggregates(mExpansionSets)
    End Sub


    ''' <summary>
    ''' In VB, field initializers run right after the MyBase.New call and before the rest of the
    ''' constructor body, so both fields exist when the copy and the AggregatesTracker calls use
    ''' them.
    ''' </summary>
    Private mWbsFile As New WbsFile(Me)
    Private mExpansionSets As New ExpansionSetCollection

    ''' <summary>Expansion sets.</summary>
    Public ReadOnly Property ExpansionSets As ExpansionSetCollection
        Get
            ' Loads the library from its source on demand; every content property calls this
            ' first, so callers never see an unloaded collection.
            LoadSource()
            Return mExpansionSets
        End Get
    End Property

    ''' <summary>Expansions (from both the wbs and definitions files).</summary>
    Public ReadOnly Property Expansions As ExpansionCollection Implements IWbsLibrary.Expansions
        Get
            LoadSource()
            Return mWbsFile.Expansions
        End Get
    End Property

    ''' <summary>Variables (from both the wbs and definitions files).</summary>
    Public ReadOnly Property Variables As VariableCollection
        Get
            LoadSource()
            Return mWbsFile.Variables
        End Get
    End Property

    ''' <summary>Phases (from both the wbs and definitions files).</summary>
    Public ReadOnly Property Phases As PhaseCollection Implements IWbsLibrary.Phases
        Get
            LoadSource()
            Return mWbsFile.Phases
        End Get
    End Property

    ''' <summary>Subjects (from both the wbs and definitions files).</summary>
    Public ReadOnly Property Subjects As SubjectCollection Implements IWbsLibrary.Subjects
        Get
            LoadSource()
            Return mWbsFile.Subjects
        End Get
    End Property

    ''' <summary>
    ''' Overridden only to bind the interface member IWbsLibrary.IsModified; the value comes from
    ''' the base class.
    ''' </summary>
    Public Overrides ReadOnly Property IsModified As Boolean Implements IWbsLibrary.IsModified
        Get
            Return MyBase.IsModified
        End Get
    End Property

    Public Overloads Overrides Sub Sign(ByVal signingKey As ISigningKey)
        ' The base class signs first, then the key is pushed down to the WbsFile and to each
        ' expansion set. A key is assigned only when the aggregate has none or has a key with a
        ' different Id, so a matching key already in place is left alone.
        MyBase.Sign(signingKey)

        'Set the signing key on all sub aggregated data.
        If mWbsFile IsNot Nothing Then
            If mWbsFile.SigningKey Is Nothing OrElse mWbsFile.SigningKey.Id <> signingKey.Id Then
                mWbsFile.SigningKey = signingKey
            End If
        End If
        For Each xSet As ExpansionSet In mExpansionSets.Values
            If xSet.SigningKey Is Nothing OrElse xSet.SigningKey.Id <> signingKey.Id Then
                xSet.SigningKey = signingKey
            End If
        Next
    End Sub

    Public Overrides Function Clone(ByVal owner As Library) As Library
        ' Cloning goes through the copy constructor, so the WbsFile and expansion sets are copied
        ' along with the base data.
        Return New WbsLibrary(Me, owner)
    End Function

    ''' <summary>
    ''' Overriden in order to open expansion sets as subordinate sources.
    ''' </summary>
    Protected Overrides Function SubordinateSource(ByVal source As SourceBase) As Boolean

        ' The checks run in order: the base class gets the first chance, then the exact name
        ' "library.wbs", then any ".expansions" extension. Because of Option Compare Text,
        ' "Library.WBS" also matches. False means none of the checks matched.
        If MyBase.SubordinateSource(source) Then
            Return True

        ElseIf source IsNot Nothing AndAlso source.Name = "library.wbs" Then
            mWbsFile.Source = source
            Return True

        ElseIf source IsNot Nothing AndAlso GetExtension(source.Name) = "expansions" Then
            Dim xEncodedName As String = TrimExtension(source.Name)
            Dim xLabel As String = Nothing
            ' DecodeName also returns a label through its ByRef argument, and that label is
            ' discarded here; only the decoded name becomes the collection key and the set's name.
            Dim xName As String = DecodeName(xEncodedName, xLabel)
            ' GetSubordinantDataObjects rebuilds the file name by encoding each set's Id with the
            ' "expansions" extension, which mirrors the trim-and-decode done here.
            mExpansionSets.Add(xName, New ExpansionSet(source, xName, Me))
            Return True

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overriden to open the definitions library.
    ''' </summary>
    Protected Overrides Function LibraryFactory(ByVal source As SourceBase) As Library
        ' A child source whose name without its extension is "definitions" (in any letter case)
        ' becomes a DefinitionLibrary. Any other child becomes a nested WbsLibrary that shares
        ' this library's IsSystem flag and has this library as its parent.
        If TrimExtension(source.Name) = "definitions" Then
            Return New DefinitionLibrary(source, IsSystem, Me)
        Else
            Return New WbsLibrary(source, IsSystem, Me)
        End If
    End Function

    ''' <summary>
    ''' Overriden in order to return expansion set aggregates.
    ''' </summary>
    Protected Overrides Function GetSubordinantDataObjects() As ICollection
        ' The list holds the base class's objects, then the WbsFile, then every expansion set, in
        ' that order.
        Dim xArrayList As New ArrayList(MyBase.GetSubordinantDataObjects())
        xArrayList.Add(mWbsFile)
        xArrayList.AddRange(mExpansionSets.Values)

        Dim xSource As SourceBase = Source
        ' Sources are attached only when this library sits in a folder or archive FileSource; for
        ' any other source, the aggregates keep whatever sources they already have.
        If TypeOf xSource Is FileSource AndAlso (xSource.Type = SourceTypeEnum.Folder OrElse xSource.Type = SourceTypeEnum.Archive) Then
            Dim xFileSource As FileSource = DirectCast(xSource, FileSource)
            If mWbsFile IsNot Nothing Then
                ' A fresh "library.wbs" entry is opened when the WbsFile has no source or
                ' IsFileLibraryDifferent reports true; this is the same fixed name that
                ' SubordinateSource recognizes when reading.
                If mWbsFile.Source Is Nothing OrElse IsFileLibraryDifferent(mWbsFile.Source) Then mWbsFile.Source = xFileSource.Open("library.wbs", SourceTypeEnum.File)
            End If
            For Each xSet As ExpansionSet In mExpansionSets.Values
                ' Each set's entry name is built from its Id and the "expansions" extension, so a
                ' set added under a new Id gets its own file the next time this runs.
                If xSet.Source Is Nothing OrElse IsFileLibraryDifferent(xSet.Source) Then xSet.Source = xFileSource.Open(EncodeName(xSet.Id, "expansions"), SourceTypeEnum.File)
            Next
        End If

        Return xArrayList
    End Function

End Class

End Namespace
