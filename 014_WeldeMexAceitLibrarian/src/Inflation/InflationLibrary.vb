' Library that holds inflation sets of two kinds, appropriation sets and discount sets, on top of
' the shared Library base. Sets enter either by copying another library or through
' SubordinateSource, which turns each source with a recognized extension into a set of the
' matching type. Before saving, GetSubordinantDataObjects hands the sets to the base and opens
' file entries for them with the same extensions, so a saved library reloads with the same set
' types. Every constructor registers mInflationSets with the AggregatesTracker, and Sign passes
' the signing key down to the sets.
Option Compare Text

Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

    <Guid("0E79AAB7-DDD4-48A1-857E-E1CD4F02E47C")> _
    <ComVisible(True)> _
    Public Class InflationLibrary
        Inherits Library
        Implements IInflationLibrary

        ''' <summary>
        ''' Owned by this library; filled by the copy constructor or by SubordinateSource.
        ''' </summary>
        Protected mInflationSets As New InflationSetCollection

        ''' <summary>
        ''' Name used by the constructors that take no name.
        ''' </summary>
        Friend Shared ReadOnly DefaultName As String = "Inflation"

        ''' <summary>
        ''' Overloads without toDepth pass -1 and those without searchAncestors pass False; each
        ''' passes GetType(InflationLibrary) to the collection.
        ''' </summary>
        Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider) As LibraryCollection
            Return New LibraryCollection(librariesProvider, -1, False, GetType(InflationLibrary))
        End Function

        Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean) As LibraryCollection
            Return New LibraryCollection(librariesProvider, -1, searchAncestors, GetType(InflationLibrary))
        End Function

        Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer) As LibraryCollection
            Return New LibraryCollection(librariesProvider, toDepth, False, GetType(InflationLibrary))
        End Function

        Public Shared Function GetLibraries(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean) As LibraryCollection
            Return New LibraryCollection(librariesProvider, toDepth, searchAncestors, GetType(InflationLibrary))
        End Function

        Public Sub New()
            Me.New(DefaultName)
        End Sub

        Public Sub New(ByVal inflationLibrary As InflationLibrary)
            Me.New(inflationLibrary, Nothing)
        End Sub

        ''' <summary>
        ''' Copies each set with this library as its new owner. Reading
        ''' inflationLibrary.InflationSets calls LoadSource on the source library first, so its sets
        ''' are loaded before copying. Sets that are neither AppropriationSet nor DiscountSet are
        ''' not copied. Registration with AggregatesTracker comes after the loop, once the
        ''' collection is filled.
        ''' </summary>
        Public Sub New(ByVal inflationLibrary As InflationLibrary, ByVal owner As Object)
            MyBase.New(inflationLibrary, owner)
            For Each currentSet As InflationSet In inflationLibrary.InflationSets
                If TypeOf currentSet Is AppropriationSet Then
                    mInflationSets.Add(New AppropriationSet(DirectCast(currentSet, AppropriationSet), Me))
                ElseIf TypeOf currentSet Is DiscountSet Then
                    Me.mInflationSets.Add(New DiscountSet(DirectCast(currentSet, DiscountSet), Me))
                End If
            Next
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        ''' <summary>
        ''' Each remaining constructor differs only in the base constructor it calls; all register
        ''' mInflationSets the same way.
        ''' </summary>
        Public Sub New(ByVal name As String)
            MyBase.New(name)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Public Sub New(ByVal name As String, ByVal owner As Object)
            MyBase.New(name, owner)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Public Sub New(ByVal source As Workspace.SourceBase)
            MyBase.New(source)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal isSystem As Boolean)
            MyBase.New(DefaultName, isSystem)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal isSystem As Boolean, ByVal owner As Object)
            MyBase.New(DefaultName, isSystem, owner)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal name As String, ByVal isSystem As Boolean)
            MyBase.New(name, isSystem)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal name As String, ByVal isSystem As Boolean, ByVal owner As Object)
            MyBase.New(name, isSystem, owner)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal source As Workspace.SourceBase, ByVal isSystem As Boolean)
            MyBase.New(source, isSystem)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Friend Sub New(ByVal source As Workspace.SourceBase, ByVal isSystem As Boolean, ByVal parent As Object)
            MyBase.New(source, isSystem, parent)
            Me.AggregatesTracker.AddAggregates(mInflationSets)
        End Sub

        Public ReadOnly Property InflationSets() As InflationSetCollection Implements IInflationLibrary.InflationSets
            Get
                ' LoadSource runs before the collection is returned, so a read never skips
                ' loading.
                Me.LoadSource()
                Return mInflationSets
            End Get
        End Property

        ''' <summary>
        ''' Overridden only to attach the IInflationLibrary member; the value comes from the base.
        ''' </summary>
        Public Overrides ReadOnly Property IsModified() As Boolean Implements IInflationLibrary.IsModified
            Get
                Return MyBase.IsModified
            End Get
        End Property

        ''' <summary>
        ''' These private members map IInflationLibrary's Name and Libraries onto the base class.
        ''' </summary>
        Private Property IInflationLibrary_Name() As String Implements IInflationLibrary.Name
            Get
                Return MyBase.Name
            End Get
            Set(ByVal value As String)
                MyBase.Name = value
            End Set
        End Property

        Private ReadOnly Property IInflationLibrary_Libraries() As LibraryCollection Implements IInflationLibrary.Libraries
            Get
                Return MyBase.Libraries
            End Get
        End Property

        ''' <summary>
        ''' Signs the library, then gives each set the same key unless it already carries a key with
        ''' the same Id, so a set already signed with this key keeps its key object.
        ''' </summary>
        Public Overloads Overrides Sub Sign(ByVal signingKey As Util.Cryptography.ISigningKey)
            MyBase.Sign(signingKey)
            For Each currentSet As InflationSet In mInflationSets
                If currentSet.SigningKey Is Nothing OrElse currentSet.SigningKey.Id <> signingKey.Id Then
                    currentSet.SigningKey = signingKey
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deep copy through the copy constructor, with the given library as owner.
        ''' </summary>
        Public Overrides Function Clone(ByVal owner As Library) As Library
            Return New InflationLibrary(Me, owner)
        End Function

        ''' <summary>
        ''' Child libraries opened from a source inherit this library's IsSystem flag and take it as
        ''' parent.
        ''' </summary>
        Protected Overrides Function LibraryFactory(ByVal source As Workspace.SourceBase) As Library
            Return New InflationLibrary(source, Me.IsSystem, Me)
        End Function

        ''' <summary>
        ''' The base class decides first. Option Compare Text makes the extension tests
        ''' case-insensitive, so "Appropriations" and "appropriations" both match. The set name
        ''' is the decoded source name without its extension. A Nothing source, or any other extension, returns
        ''' False unless the base accepts it.
        ''' </summary>
        Protected Overrides Function SubordinateSource(ByVal source As Workspace.SourceBase) As Boolean
            If MyBase.SubordinateSource(source) Then
                Return True
            ElseIf Not source Is Nothing AndAlso Files.GetExtension(source.Name) = "appropriations" Then
                mInflationSets.Add(New AppropriationSet(Files.DecodeName(source.Name, Nothing), source, Me))
                Return True
            ElseIf Not source Is Nothing AndAlso Files.GetExtension(source.Name) = "discountrates" Then
                mInflationSets.Add(New DiscountSet(Files.DecodeName(source.Name, Nothing), source, Me))
                Return True
            End If
        End Function

        ''' <summary>
        ''' For folder and archive libraries, this opens an entry for each set
        ''' that has no source or whose source IsFileLibraryDifferent reports. The entry name is
        ''' built with the extension that SubordinateSource recognizes, so the set reloads as the
        ''' same type.
        ''' </summary>
        Protected Overrides Function GetSubordinantDataObjects() As System.Collections.ICollection
            ' Starts from the base's objects and appends every set, so the sets are saved
            ' alongside whatever the base saves.
            Dim subordinantDataObjects As New System.Collections.ArrayList(MyBase.GetSubordinantDataObjects())
            subordinantDataObjects.AddRange(mInflationSets)
            'Open sources now, so they can be saved with the library.
            Dim librarySource As Workspace.SourceBase = Me.Source
            If TypeOf librarySource Is FileSource AndAlso (librarySource.Type = SourceTypeEnum.Folder OrElse librarySource.Type = SourceTypeEnum.Archive) Then
                Dim fileLibrary As FileSource = DirectCast(librarySource, FileSource)
                For Each currentSet As InflationSet In mInflationSets
                    If currentSet.Source Is Nothing OrElse IsFileLibraryDifferent(currentSet.Source) Then
                        If TypeOf currentSet Is AppropriationSet Then
                            currentSet.Source = fileLibrary.Open(Files.EncodeName(currentSet.Name, "appropriations"), SourceTypeEnum.File)
                        ElseIf TypeOf currentSet Is DiscountSet Then
                            currentSet.Source = fileLibrary.Open(Files.EncodeName(currentSet.Name, "discountrates"), SourceTypeEnum.File)
                        End If
                    End If
                Next
            End If
            Return subordinantDataObjects
        End Function

    End Class

End Namespace
