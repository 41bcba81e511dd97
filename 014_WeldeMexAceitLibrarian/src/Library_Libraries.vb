Option Compare Text

Imports System.IO
Imports System.Collections
Imports System.ComponentModel

Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Workspace
Imports WeldeMex.Aceit.Util.Cryptography
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Events
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Librarian.Wbs
Imports WeldeMex.Aceit.Librarian.Inflation
Imports WeldeMex.Aceit.Librarian.Methodology

#Region " Library "

''' <summary>
'''   <see cref="Library">Libraries</see> are a way to manage and organize the various data objects
'''   defined by the <see cref="Aceit.Librarian">Librarian</see> component that are
'''   used for ROM ("rough order of magnitude") estimates.
''' </summary>
''' <remarks>
'''   <para>
'''     Note: Throughout the documentation of this class, the term <b>workspace</b> is used
'''     frequently in reference to either a folder or other hierarchical structure where
'''     libraries might have been saved.  The distinction between workspace and library
'''     is important as it is a common source of confusion.  A <b>workspace</b> is
'''     just a hierarchical structure (usually a file system like folder or directory) that
'''     is used to hold and manage saved components of ACEIT or other
'''     data.  A <see cref="Library"/> is a logical grouping of ROM type objects,
'''     which, when saved is made up of folders and potentially numerous files.
'''     So while a library might occupy any number of folders in a workspace, folders
'''     are only conceived as libraries if they contain the appropriate files
'''     recognized as library definition files.
'''   </para>
'''   <para>
'''     The following is a description of the concept of libraries and how they
'''     might be interrelated.  The structure is hierarchical allowing child libraries
'''     to inherit from or are constrained by their direct parents, which allows
'''     definitions to be constrained, expanded or clarified as needed.  An abstraction of
'''     the interface of the libraries class goes something like this.  We create the
'''     concept of a top level parent that is defined as a structure that holds the
'''     following information regarding proper system configuration:
'''     <list type="bullet">
'''       <item>
'''         <see cref="Aceit.Librarian.Inflation.InflationFile">Inflation file</see> which defines start year,
'''         end year, filing type, data year, use factors, activation flag, etc.
'''       </item>
'''       <item>
'''         <see cref="Aceit.Librarian.Definition">Definition of the library</see>
'''       </item>
'''     </list>
'''   </para>
'''   <para>
'''     By definition then, a top level parent can be considered 'locked down.'  By this
'''     we mean that all of the members of the parent are set and not subject
'''     to tampering.  To cope with this concept of locking down a parent library and
'''     its contents at the child level we simply create an edit capability which
'''     brings all of its members up to the child level.  This then allows the
'''     child library to inherit everything from its parent.  The child library effectively
'''     ends up with a 'copy' of its parents:
'''     <list type="bullet">
'''       <item>
'''         inflation file.
'''       </item>
'''       <item>
'''         definition of the library.
'''       </item>
'''       <item>
'''         ground rules.
'''       </item>
'''       <item>
'''         system equation items.
'''       </item>
'''       <item>
'''         templates.
'''       </item>
'''       <item>
'''         WBS library items.
'''       </item>
'''       <item>plus anything else ...</item>
'''     </list>
'''   </para>
'''   <para>
'''     Conceptually then the child library is a 'working copy' or a 'modification' of the
'''     parent library.  Further, any of the modifications, when the library
'''     is applied to a system equation can be applied to those parent items
'''     only, to all of the current items, or to new items.  This concept
'''     goes further to allow the leafs that descend from these libraries
'''     to be 'open' to any combinations of inheritance and/or modification.
'''     The intent of this philosophy is that the original parent-library
'''     parent-library item (ground-rules, wbs, inflation items, etc.)
'''     is as clean and pure as possible and less constrained than
'''     the leafs below it.  So why not just make the decedents
'''     always inherit from their parent with no unique entries?
'''     Because this could cause a cascade problem of items in each
'''     of these entities.  Without loosing its value, you eventually
'''     could arrive at the point where you have an unwieldy collection
'''     of items.  In such instances it is important that as a library
'''     is edited that only what is unique is included at the newly
'''     edited level.  This philosophy allows any leaf item to be considered
'''     'locked down' or 'open' between those relative to the parents,
'''     siblings and children in a hierarchy.
'''   </para>
'''   <para>
'''     At any point in the library hierarchy then, we are stating that
'''     no one concept is more important than any other.  For example,
'''     we simply can't assert that the WBS defines a system equation
'''     and hence is 'locked down' (per se) making the leafs open to
'''     tampering.  Make no mistake, the key word in an SE application
'''     is 'system'.  The WBS library definitely aids in creating the
'''     SE, but could not make MOE, its own ROMs and all the other
'''     items in the SE.  Simply an integration of libraries would not
'''     make an SE in itself either.  Something else (that which ties
'''     all of the rest together) must define an SE.
'''     Because we preclude the ability to open up nodes on the SE
'''     tree and rip it apart, we define the system SE to be the root
'''     node of logical equations in which the rest of the elements
'''     must be subordinant to.
''' </para>
''' </remarks>
<Guid("6277E4D4-57AC-4019-A075-388F58AD8B8F")> _
<ComVisible(True)> _
Partial Public Class Library : Inherits DataObjectBase
      Implements ILibrary, Workspace.ISourceEvents, ILibrariesProvider, IHasSource, IHierarchicalObject

#Region " Delegates "

      ''' <summary>
      ''' These delegates let one walk serve any item type. The collection and dictionary forms
      ''' read one library's items. GetItemLibraryDelegate maps an ancestor to the library whose
      ''' items are taken. IsRelevantLibraryDelegate filters the libraries searched downward.
      ''' </summary>
      Public Delegate Function GetItemCollectionDelegate(ByVal library As Library) As ICollection
      Public Delegate Function GetItemDictionaryDelegate(ByVal library As Library) As IDictionary
      Public Delegate Function GetItemLibraryDelegate(ByVal library As Library) As Library
      Public Delegate Function IsRelevantLibraryDelegate(ByVal library As Library) As Boolean

#End Region ' Delegates

#Region " Class Methods "
      Public Shared Function IsBaseLibrary(ByVal library As Library) As Boolean
          ' Exact type match, so the specialised libraries built by LibraryFactory, such as
          ' InflationLibrary, return False. A Nothing library throws.
          Return library.GetType Is GetType(Library)
      End Function

      ''' <summary>
      ''' Brings back a collection of all of the library items of a specified type in any of the libraries supplied for this class if there is a folder present with the same name as the items.
      ''' </summary>
      ''' <param name="librariesProvider">Will attempt to pull all of the items in the libraries owned by this component.</param>
      ''' <param name="toDepth">Will look at this depth.</param>
      ''' <param name="searchAncestors">If true will look in the parent folders if there are no libraries defined in the default folders.</param>
      ''' <param name="getItemCollection">Returns the items of a single library.</param>
      ''' <returns>Collection of library items.</returns>
      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal getItemCollection As GetItemCollectionDelegate) As ICollection
          ' Defaults: every library is relevant, and each ancestor supplies its own items.
          Return GetItems(librariesProvider, toDepth, searchAncestors, getItemCollection, AddressOf LibraryIsRelevant, AddressOf GetLibraryIdentity)
      End Function

      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal getItemCollection As GetItemCollectionDelegate, ByVal isRelevantLibrary As IsRelevantLibraryDelegate) As ICollection
          Return GetItems(librariesProvider, toDepth, searchAncestors, getItemCollection, isRelevantLibrary, AddressOf GetLibraryIdentity)
      End Function

      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal getItemCollection As GetItemCollectionDelegate, ByVal getItemLibrary As GetItemLibraryDelegate) As ICollection
          Return GetItems(librariesProvider, toDepth, searchAncestors, getItemCollection, AddressOf LibraryIsRelevant, getItemLibrary)
      End Function

      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, _
                                      ByVal toDepth As Integer, ByVal searchAncestors As Boolean, _
                                      ByVal getItemCollection As GetItemCollectionDelegate, _
                                      ByVal isRelevantLibrary As IsRelevantLibraryDelegate, _
                                      ByVal getItemLibrary As GetItemLibraryDelegate) As ICollection
          ' Library is tested first because it also implements ILibrariesProvider. Treated as a
          ' plain provider, only its children would be searched and its own items skipped. A
          ' Nothing provider falls through, and the function returns Nothing rather than an
          ' empty collection.
          If TypeOf librariesProvider Is Library Then
              Return GetItemsFromLibrary(New ArrayList, _
                                         CType(librariesProvider, Library), _
                                         toDepth, searchAncestors, isRelevantLibrary, _
                                         getItemCollection, getItemLibrary)
          ElseIf Not librariesProvider Is Nothing Then
              Return GetItemsFromLibraries(New ArrayList, librariesProvider.Libraries, _
                                           toDepth, searchAncestors, isRelevantLibrary, _
                                           getItemCollection, getItemLibrary)
          End If
      End Function

      ''' <summary>
      ''' Looks through any of the libraries within the libraries provider with a name the same as the folders specified by the key value pair and then sets the value specified in the folder of libraries.
      ''' </summary>
      ''' <returns>Dictionary of items.</returns>
      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal getItemDictionary As GetItemDictionaryDelegate) As IDictionary
          ' Default: every library is relevant.
          Return GetItems(librariesProvider, toDepth, searchAncestors, getItemDictionary, AddressOf LibraryIsRelevant)
      End Function

      Public Shared Function GetItems(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal getItemDictionary As GetItemDictionaryDelegate, ByVal isRelevantLibrary As IsRelevantLibraryDelegate) As IDictionary
          ' Same dispatch as the collection form: a library searches itself and below, any other
          ' provider searches each of its libraries, and Nothing returns Nothing.
          If TypeOf librariesProvider Is Library Then
              Return GetItemsFromLibrary(New ArrayList, _
                                         CType(librariesProvider, Library), _
                                         toDepth, searchAncestors, isRelevantLibrary, _
                                         getItemDictionary)
          ElseIf Not librariesProvider Is Nothing Then
              Return GetItemsFromLibraries(New ArrayList, librariesProvider.Libraries, _
                                           toDepth, searchAncestors, isRelevantLibrary, _
                                           getItemDictionary)
          End If
      End Function


#Region " Extremely Unfriendly, Generalized Functions "
      ' *******************************************************************************************
      ' *******************************************************************************************
      ' These methods use the concept of delegation to reduce the number of functions to a reasonable level.
      ' if you want to understand this very complicated class please see the help file.

      Private Shared Function GetItemsFromLibraries(ByVal processedLibraries As ArrayList, _
                                                    ByVal libraries As LibraryCollection, _
                                                    ByVal toDepth As Integer, _
                                                    ByVal searchAncestors As Boolean, _
                                                    ByVal isRelevantLibrary As IsRelevantLibraryDelegate, _
                                                    ByVal getItemCollection As GetItemCollectionDelegate, _
                                                    ByVal getItemLibrary As GetItemLibraryDelegate) As ICollection
          Dim items As New ArrayList
          For Each library As Library In libraries
              ' A library that fails isRelevantLibrary is skipped together with all its
              ' descendants, since its children are reached only through it.
              If isRelevantLibrary.Invoke(library) Then
                  AddCollectionToArrayList(items, GetItemsFromLibrary(processedLibraries, _
                                                                      library, toDepth, _
                                                                      False, isRelevantLibrary, _
                                                                      getItemCollection, getItemLibrary))
              End If
          Next
          ' Ancestors are walked in a second pass, after every listed library and its
          ' descendants have been marked processed, so an ancestor already collected as one of
          ' them is not added again. This pass does not consult isRelevantLibrary.
          If searchAncestors Then
              For Each library As Library In libraries
                  AddCollectionToArrayList(items, GetItemsFromAncestors(processedLibraries, _
                                       library, getItemCollection, getItemLibrary))
              Next
          End If
          Return items
      End Function

      Private Shared Function GetItemsFromLibraries(ByVal processedLibraries As ArrayList, _
                                                    ByVal libraries As LibraryCollection, _
                                                    ByVal toDepth As Integer, _
                                                    ByVal searchAncestors As Boolean, _
                                                    ByVal isRelevantLibrary As IsRelevantLibraryDelegate, _
                                                    ByVal getItemDictionary As GetItemDictionaryDelegate) As IDictionary
          ' Libraries later in the list overwrite same-keyed entries from earlier ones.
          Dim items As New Hashtable
          For Each library As Library In libraries
              If isRelevantLibrary.Invoke(library) Then
                  MergeDictionaryIntoHashtable(items, GetItemsFromLibrary(processedLibraries, _
                                                                           library, toDepth, _
                                                                           False, isRelevantLibrary, _
                                                                           getItemDictionary))
              End If
          Next
          If searchAncestors Then
              For Each library As Library In libraries
                  MergeDictionaryIntoHashtable(items, GetItemsFromAncestors(processedLibraries, library, getItemDictionary))
              Next
          End If
          Return items
      End Function

      Private Shared Function GetItemsFromLibrary(ByVal processedLibraries As ArrayList, _
                                                  ByVal library As Library, _
                                                  ByVal toDepth As Integer, _
                                                  ByVal searchAncestors As Boolean, _
                                                  ByVal isRelevantLibrary As IsRelevantLibraryDelegate, _
                                                  ByVal getItemCollection As GetItemCollectionDelegate, _
                                                  ByVal getItemLibrary As GetItemLibraryDelegate) As ICollection
          Dim items As New ArrayList
          ' toDepth counts levels starting with this library. A negative value never reaches
          ' zero, so the walk has no limit. A value of 1 takes only this library, and 0 takes
          ' nothing from it. With A over B over C and toDepth 2, B is asked with 1, so the
          ' result is B's items then A's, and C is left out.
          If toDepth > 1 OrElse toDepth < 0 Then
              If Not library Is Nothing Then
                  ' Children are collected before this library's own items, and with
                  ' searchAncestors False, so ancestors are walked only from the top-level call.
                  AddCollectionToArrayList(items, GetItemsFromLibraries(processedLibraries, _
                                                                        library.Libraries, _
                                                                        toDepth - 1, _
                                                                        False, _
                                                                        isRelevantLibrary, _
                                                                        getItemCollection, getItemLibrary))
              End If
          End If
          If toDepth > 0 OrElse toDepth < 0 Then
              ' processedLibraries is shared by the whole walk. A library reached both as a
              ' descendant and as an ancestor, or through two lists, therefore contributes its
              ' items only once.
              If Not library Is Nothing AndAlso processedLibraries.IndexOf(library) < 0 Then
                  processedLibraries.Add(library)
                  AddCollectionToArrayList(items, getItemCollection.Invoke(library))
              End If
          End If
          ' Ancestors come last, after the children and this library. When library is Nothing
          ' the ancestor walk adds nothing.
          If searchAncestors Then
              AddCollectionToArrayList(items, GetItemsFromAncestors(processedLibraries, _
                                      library, getItemCollection, getItemLibrary))
          End If
          Return items
      End Function

      Private Shared Function GetItemsFromLibrary(ByVal processedLibraries As ArrayList, _
                                                  ByVal library As Library, _
                                                  ByVal toDepth As Integer, _
                                                  ByVal searchAncestors As Boolean, _
                                                  ByVal isRelevantLibrary As IsRelevantLibraryDelegate, _
                                                  ByVal getItemDictionary As GetItemDictionaryDelegate) As IDictionary
          Dim items As New Hashtable
          If toDepth > 1 OrElse toDepth < 0 Then
              If Not library Is Nothing Then
                  MergeDictionaryIntoHashtable(items, GetItemsFromLibraries(processedLibraries, library.Libraries, toDepth - 1, False, isRelevantLibrary, getItemDictionary))
              End If
          End If
          ' Children are merged first and this library after them, so on a duplicate key this
          ' library's value replaces a child's. Ancestors are merged last and replace both.
          If toDepth > 0 OrElse toDepth < 0 Then
              If Not library Is Nothing AndAlso processedLibraries.IndexOf(library) < 0 Then
                  processedLibraries.Add(library)
                  MergeDictionaryIntoHashtable(items, getItemDictionary.Invoke(library))
              End If
          End If
          If searchAncestors Then
              MergeDictionaryIntoHashtable(items, GetItemsFromAncestors(processedLibraries, library, getItemDictionary))
          End If
          Return items
      End Function

      Private Shared Function GetItemsFromAncestors(ByVal processedLibraries As ArrayList, _
                                                    ByVal descendantLibrary As Library, _
                                                    ByVal getItemCollection As GetItemCollectionDelegate, _
                                                    ByVal getItemLibrary As GetItemLibraryDelegate) As ICollection
          Dim items As New ArrayList

          If Not descendantLibrary Is Nothing Then
              Dim owner As Object = descendantLibrary.Owner

              ' Climbs owners until one is not a Library, so every ancestor up to the root is
              ' visited. The descendant itself is not included.
              Do While TypeOf owner Is Library
                  Dim library As Library = CType(owner, Library)
                  ' getItemLibrary picks which library supplies the items for this ancestor, and
                  ' the default returns the ancestor itself. The mapped library is the one
                  ' checked against processedLibraries.
                  Dim ancestorLibrary As Library = getItemLibrary.Invoke(library)
                  If Not ancestorLibrary Is Nothing AndAlso processedLibraries.IndexOf(ancestorLibrary) < 0 Then
                      processedLibraries.Add(ancestorLibrary)
                      AddCollectionToArrayList(items, getItemCollection.Invoke(ancestorLibrary))
                  End If
                  ' The ancestor is marked processed even when a different library supplied its
                  ' items, so a later step that reaches it skips it.
                  processedLibraries.Add(library)
                  owner = library.Owner
              Loop

          End If

          Return items
      End Function

      Private Shared Function GetItemsFromAncestors(ByVal processedLibraries As ArrayList, _
                                                    ByVal descendantLibrary As Library, _
                                                    ByVal getItemDictionary As GetItemDictionaryDelegate) As IDictionary
          Dim items As New Hashtable

          If Not descendantLibrary Is Nothing Then
              Dim owner As Object = descendantLibrary.Owner

              ' Same climb as the collection form, but the items come from each ancestor itself,
              ' with no mapping.
              Do While TypeOf owner Is Library
                  Dim library As Library = CType(owner, Library)
                  If processedLibraries.IndexOf(library) < 0 Then
                      processedLibraries.Add(library)
                      MergeDictionaryIntoHashtable(items, getItemDictionary.Invoke(library))
                  End If
                  processedLibraries.Add(library)
                  owner = library.Owner
              Loop

          End If

          Return items
      End Function

      ' Merges the dictionary into the hashtable.
      Private Shared Sub MergeDictionaryIntoHashtable(ByVal hashtable As Hashtable, ByVal dictionary As IDictionary)
          If Not dictionary Is Nothing Then
              For Each key As Object In dictionary.Keys
                  ' Assignment overwrites, so for a key present in several sources the last
                  ' merged value wins. A Nothing dictionary adds nothing.
                  hashtable(key) = dictionary(key)
              Next
          End If
      End Sub

      ' Adds the contents of the collection to the array list.
      Private Shared Sub AddCollectionToArrayList(ByVal arrayList As ArrayList, ByVal collection As ICollection)
          If Not collection Is Nothing Then
              ' Duplicate items are kept, since only whole libraries are deduplicated and not
              ' their items. A Nothing collection is ignored.
              arrayList.AddRange(collection)
          End If
      End Sub

      Private Shared Function LibraryIsRelevant(ByVal library As Library) As Boolean
          Return True
      End Function

      Private Shared Function GetLibraryIdentity(ByVal library As Library) As Library
          Return library
      End Function
#End Region ' Extremely Unfriendly, Generalized Functions

#End Region ' Class Methods

#Region " Construction "

  Public Sub New(ByVal library As Library)
    MyClass.New(library, Nothing)
  End Sub

    Friend Sub New(ByVal isSystem As Boolean)
        MyClass.New()
        mIsSystem = isSystem
    End Sub

    Friend Sub New(ByVal isSystem As Boolean, ByVal owner As Object)
        MyClass.New()
        mIsSystem = isSystem
        mOwner = owner
    End Sub

  Friend Sub New(ByVal name As String, ByVal isSystem As Boolean)
    MyClass.New(name)
    mIsSystem = isSystem
  End Sub

  Friend Sub New(ByVal name As String, ByVal isSystem As Boolean, ByVal owner As Object)
    MyClass.New(name)
    mIsSystem = isSystem
    mOwner = owner
  End Sub

  Friend Sub New(ByVal source As SourceBase, ByVal isSystem As Boolean)
    MyClass.New(source)
    mIsSystem = isSystem
  End Sub

  Friend Sub New(ByVal source As SourceBase, ByVal isSystem As Boolean, ByVal owner As Object)
    MyClass.New(source)
    mIsSystem = isSystem
    mOwner = owner
  End Sub

#End Region ' Construction

#Region "Events"

  Public Event Reloading As ISourceEvents.ReloadingEventHandler Implements ISourceEvents.Reloading

#End Region

#Region " Private Member Variables "

  Private mIsSystem As Boolean
  'if this library came from the system section of the database. user cannot change.

  Private mName As String

  Private mOwner As Object

  Private mDefinition As Definition

  Private mLibraries As LibraryCollection

  Private mPropertiesTracker As PropertiesTracker
  'holds the properties of the class

  Private mAggregatesTracker As AggregatesTracker
  'any child classes

#End Region ' Private Member Variables

#Region " Properties "

  Public ReadOnly Property IsSystem() As Boolean Implements ILibrary.IsSystem
    Get
        Return mIsSystem
    End Get
  End Property

  Public Overridable Property Name() As String Implements ILibrary.Name
    Get
        Return mName
    End Get
    Set(ByVal value As String)
        mPropertiesTracker.SetValue(mName, value)
    End Set
  End Property

  Public Overloads Overrides Property Source() As SourceBase Implements IHasSource.Source
    Get
      Return MyBase.Source
    End Get
    Set(ByVal value As SourceBase)
      MyBase.Source = value
    End Set
  End Property

  Public ReadOnly Property Owner() As Object Implements ILibrary.Owner
    Get
      Return mOwner
    End Get
  End Property

  Public ReadOnly Property Libraries() As LibraryCollection Implements ILibrary.Libraries, ILibrariesProvider.Libraries
    Get
      ' Reading Libraries or Definition loads the source on first use, so merely walking the
      ' hierarchy can read from the workspace.
      LoadSource(False, True)
      Return mLibraries
    End Get
  End Property

  Public ReadOnly Property Definition() As Definition Implements ILibrary.Definition
    Get
      LoadSource(False, True)
      Return mDefinition
    End Get
  End Property

  Public Overrides ReadOnly Property IsModified() As Boolean Implements ILibrary.IsModified
    Get
      ' A change to a property or to the list of child items counts as a modification.
      Return mPropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems
    End Get
  End Property

#Region " Contained Class Properties "

  Protected Overrides ReadOnly Property PropertiesTracker() As PropertiesTracker
    Get
      Return mPropertiesTracker
    End Get
  End Property

  Protected Overrides ReadOnly Property AggregatesTracker() As AggregatesTracker
    Get
      Return mAggregatesTracker
    End Get
  End Property

#End Region ' Contained Class Properties

  Private ReadOnly Property IHierarchicalObject_Children() As IHierarchicalCollection Implements IHierarchicalObject.Children
    Get
      Return Libraries
    End Get
  End Property

  Private ReadOnly Property IHierarchicalObject_Parent() As IHierarchicalObject Implements IHierarchicalObject.Parent
    Get
        Dim obj As IHierarchicalObject
        ' Nothing when the owner is not hierarchical, as for a library with no owner.
        If TypeOf mOwner Is IHierarchicalObject Then
            obj = DirectCast(mOwner, IHierarchicalObject)
        End If
        Return obj
    End Get
  End Property

  Private ReadOnly Property IHierarchicalObject_Siblings() As IHierarchicalCollection Implements IHierarchicalObject.Siblings
      Get
          Dim col As IHierarchicalCollection
          ' Returns the owner's whole list, or Nothing when the owner provides no libraries.
          If TypeOf mOwner Is ILibrariesProvider Then
              col = DirectCast(mOwner, ILibrariesProvider).Libraries
          End If
          Return col
      End Get
  End Property

#End Region ' Properties

#Region " Methods "

  Public Overridable Sub Sign(ByVal signingKey As ISigningKey)
    ' Walks the field, so no load is triggered here, and only children already loaded are
    ' signed.
    For Each library As Library In mLibraries
      library.Sign(signingKey)
    Next
  End Sub

  Public Function Clone() As Library
    Return Clone(Nothing)
  End Function

    '''<summary>
    ''' Creates a duplicate of the library.
    ''' </summary>
  Public Overridable Function Clone(ByVal owner As Library) As Library
      Return New Library(Me, owner)
  End Function

    ''' <summary>
      ''' Commits the changes to the source.  This is insufficient for many children of 
      ''' the DataObjectBase class and needs to be overridden.
      ''' </summary>
  Public Overrides Sub Commit()
      MyBase.Commit()

      'don't care about latest state so...
      'Because the should_event fires only when modified are committed 
      'when you have tried to delete something but cancel on the close you are going to get back 
      'into a condition that you have a copy of the library on the list before its deleted 
      'so the key is to reset the aggregates tracker list back to an exact copy 
      'of the children of the collection and here you have the perfect way to do it.
      mAggregatesTracker.Reset()
      mPropertiesTracker.Reset()
  End Sub

  ''' <summary>
  '''   Load the library from the containing Source.
  ''' </summary>
  '''<param name="reloading">Passed on to the base class.</param>
  '''<param name="deep">Passed on to the base class.</param>
  Protected NotOverridable Overloads Overrides Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
    ' The tracker is off while loaded children are added. The Finally turns it back on at every
    ' exit, including the early Return and exceptions.
    mAggregatesTracker.Disable()
    Try
        If MyBase.OnLoadingSource(reloading, deep) Then

            'if the base class returns true that means it was already loaded or has already done the work.
            Return True
        End If
        'if the base class returned false then this more specialized one needs to do the work.

        ' Load the library here.
        If Not MyBase.Source Is Nothing Then
            ' Only folder children become sub-libraries. library.rtf is claimed as the
            ' definition first, and other files are passed over. With no source this loop is
            ' skipped and the function returns False.
            For Each subSource As SourceBase In MyBase.Source.Children
                'make sure I don't try to load any of the stuff that is owned by the library.
                If SubordinateSource(subSource) Then Continue For
                'don't let anyone else try and load the definition of the library as it is trying to be loaded.

                If subSource.Type = SourceTypeEnum.Archive OrElse _
                   subSource.Type = SourceTypeEnum.Folder Then
                    'this is the source of a sub-library.  it should be loaded here.

                    Dim library As Library = LibraryFactory(subSource)
                    If Not library Is Nothing Then
                        ' Added to the field rather than through Libraries, whose getter calls
                        ' LoadSource and would re-enter the load already under way.
                        mLibraries.Add(library)
                    End If
                End If
            Next
            'I load the definition of the library in my class readers.

            'all done
            Return True
        End If
    Finally
        mAggregatesTracker.Enable()
    End Try
  End Function

  ''' <summary>
  '''   Update the containing source (if any) by getting all of the source items that are from all of the data objects
  '''   and pushing them into the Source.children 
  ''' </summary>
  Protected NotOverridable Overloads Overrides Sub OnUpdatingSource()
    ' MyBase.Source must be set before updating, because a Nothing source throws here.
    Dim sourceCollection As SourceCollection = MyBase.Source.Children
    mAggregatesTracker.Disable()
    Try
      ' Loading happens before the clear, so children not yet read from the workspace are read
      ' in and rebuilt instead of being lost.
      LoadSource(False, True)
      ' The children list is rebuilt only from the data objects held, so a source whose library
      ' is no longer held, such as a removed library's folder, is left out.
      sourceCollection.Clear()
      ' GetSubordinantDataObjects runs once, before the first pass, and gives new or renamed
      ' children a source, so those children are seen here with one.
      For Each dataSource As DataObjectBase In GetSubordinantDataObjects()
          Dim subSource As SourceBase = dataSource.Source
          If subSource Is Nothing Then Continue For
          ' An empty definition keeps no file in the folder.
          If dataSource Is mDefinition _
          AndAlso (mDefinition.Content Is Nothing OrElse mDefinition.Content.Length = 0) Then Continue For
          'if I don't have a source I have nothing to look at.  It's not a problem because I am not loading or modifying the value
          'so it will register as nothing changed.

        dataSource.UpdateSource()
          ' The IndexOf check keeps a source from being listed twice.
          If sourceCollection.IndexOf(subSource) < 0 Then sourceCollection.Add(subSource)
      Next
    Finally
      mAggregatesTracker.Enable()
    End Try
  End Sub

  Protected Overridable Function LibraryFactory(ByVal source As SourceBase) As Library
      Dim libraryName As String = Files.TrimExtension(source.Name)
      ' Option Compare Text makes these name tests case-insensitive. Unmatched names become a
      ' plain Library. Every child inherits this library's IsSystem flag and gets Me as its
      ' owner.
      If libraryName = Inflation.InflationLibrary.DefaultName Then
          Return New Inflation.InflationLibrary(source, mIsSystem, Me)
      ElseIf libraryName = Methodology.MethodologyLibrary.DefaultName Then
          Return New Methodology.MethodologyLibrary(source, mIsSystem, Me)
      ElseIf libraryName = Wbs.WbsLibrary.DefaultName Then
          Return New Wbs.WbsLibrary(source, mIsSystem, Me)
      ElseIf libraryName = DefinitionLibrary.DefaultName Then
          Return New DefinitionLibrary(source, mIsSystem, Me)
      Else
          Return New Library(source, mIsSystem, Me)
      End If
  End Function

  ''' <summary>
  ''' Here, I am deciding which of my sources am I not going to load.
  ''' </summary>
  ''' <returns>True if I want to subord. this source.</returns>
  Protected Overridable Function SubordinateSource(ByVal source As SourceBase) As Boolean
      ' Matched case-insensitively under Option Compare Text. Answering True also hands the file
      ' to the definition as its source. Every other source returns False and is left to the
      ' caller.
      If source.Type = SourceTypeEnum.File AndAlso source.Name = "library.rtf" Then
          mDefinition.Source = source
          Return (True)
      End If
  End Function

  ''' <summary>
  ''' Gets a list of all of the data objects that are owned by the current library.
  ''' </summary>
  Protected Overridable Function GetSubordinantDataObjects() As ICollection
      ' Child libraries come first and the definition last, and OnUpdatingSource updates the
      ' sources in this order.
      Dim result As New ArrayList(mLibraries) 'libraries are a data object.
      result.Add(mDefinition)

      ' Make sure that each child library has a source registered.
      '   The following is very important.  The children need to be able to drop themselves holistically and not have
      '   the parent dictate how they will look.  The index will denote the order that they will be dropped.
      If TypeOf Me.Source Is FileSource Then
          ' Sources are assigned only under a folder FileSource. In any other case a new child
          ' keeps a Nothing source and is skipped when updating.
          Select Case Me.Source.Type
              Case SourceTypeEnum.Folder, SourceTypeEnum.Archive
                  Dim folderSource As FileSource = CType(Me.Source, FileSource)

                  For Each childLibrary As Library In mLibraries
                      ' Under Option Compare Text a rename that only changes letter case
                      ' compares equal, so the existing source is kept.
                      If childLibrary.Source Is Nothing _
                      OrElse childLibrary.Source.Name <> childLibrary.Name Then
                          ' not saved yet, or name changed
                          childLibrary.Source = folderSource.Open(files.EncodeName(childLibrary.Name), SourceTypeEnum.Folder)
                      End If
                  Next

                  ' a definition with content but no source gets a new source,
                  ' a definition source without content is removed from the folder
                  If mDefinition.Source Is Nothing _
                  AndAlso Not mDefinition.Content Is Nothing _
                  AndAlso mDefinition.Content.Length > 0 Then
                      ' new library definition for this library
                      mDefinition.Source = folderSource.Open("library.rtf", SourceTypeEnum.File)

                  ElseIf Not mDefinition.Source Is Nothing _
                       AndAlso (mDefinition.Content Is Nothing OrElse mDefinition.Content.Length = 0) Then
                      ' made empty, or was empty
                      folderSource.Children.Remove(mDefinition.Source)
                  End If

          End Select
      End If

      Return result
  End Function

    ''' <summary>
    ''' if the filesource passed in is different than the base.source  value then return TRUE or if we are trying to load
    '''  another library type and it was not reporting that it was different then we would get into a recursion loop.
    ''' </summary>
    ''' <param name="fileSource">The source for this library that is going to be passed is the custom modifiable copy.</param>
    ''' <returns>then the library was changed by a tool.</returns>
  Protected Function IsFileLibraryDifferent(ByVal fileSource As SourceBase) As Boolean

      ' make sure that the library has not been modified
      Dim myFileSource As FileSource = Nothing
      ' Returns True only when this library sits in a folder FileSource and the argument is a
      ' file FileSource whose Path differs from that folder's FullName. Every other case falls
      ' through and returns False. The comparison is case-insensitive under Option Compare Text.
      If Not MyBase.Source Is Nothing AndAlso TypeOf MyBase.Source Is FileSource Then
          If MyBase.Source.Type = SourceTypeEnum.Folder OrElse MyBase.Source.Type = SourceTypeEnum.Archive Then
              myFileSource = CType(MyBase.Source, FileSource)
          End If
      End If

      Dim otherFileSource As FileSource = Nothing
      If Not fileSource Is Nothing AndAlso TypeOf fileSource Is FileSource Then
          If fileSource.Type = SourceTypeEnum.File Then otherFileSource = CType(fileSource, FileSource)
      End If

      'Now know that they are both FileSource types.
      If Not myFileSource Is Nothing AndAlso Not otherFileSource Is Nothing Then
          'if they are different I will return true that it was different.
          If otherFileSource.Path <> myFileSource.FullName Then Return True
      End If

  End Function

#Region " IDisposable Support "

  ''' <summary>
  '''   Releases unmanaged or large managed memory resources that the class holds.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
        'this just marks the collection's ability to generate proxies as no longer usable.  It doesn't remove the objects.
      mLibraries.Dispose()
    End If

    MyBase.Dispose(disposing)
  End Sub

#End Region

#End Region ' Methods

End Class ' Library

#End Region ' Library

#Region " LibrariesCollection "

''' <summary>
'''   This class contains a collection of <see cref="Library"/> objects.  It
'''   handles loading and unloading the objects from their context through the
'''   LoadAll method.  It also handles the loading of individual items and
'''   may customize the behavior of refreshing, saving, clearing, and removing
'''   the items in the collection.
''' </summary>
<Guid("A3F02BA4-83F2-4647-83BF-82325405046A")> _
<ComVisible(True)> _
Public Class LibraryCollection : Inherits GenericCollection(Of Library)
    Implements IHierarchicalCollection, ILibraryCollection, ILibrariesProvider

#Region " Construction "

  Public Sub New()
    MyBase.new()
  End Sub

  Public Sub New(ByVal items As IEnumerable)
    MyBase.new(items)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider)
    MyBase.New()
    ' -1 means no depth limit, so every descendant is taken.
    AddLibraries(librariesProvider, -1, False, Nothing)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal type As Type)
    MyBase.New()
    AddLibraries(librariesProvider, -1, False, type)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean)
    MyBase.New()
    AddLibraries(librariesProvider, -1, searchAncestors, Nothing)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal searchAncestors As Boolean, ByVal type As Type)
    MyBase.New()
    AddLibraries(librariesProvider, -1, searchAncestors, type)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer)
    MyBase.New()
    AddLibraries(librariesProvider, toDepth, False, Nothing)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal type As Type)
    MyBase.New()
    AddLibraries(librariesProvider, toDepth, False, type)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
    MyBase.New()
    AddLibraries(librariesProvider, toDepth, searchAncestors, Nothing)
  End Sub

  Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean, ByVal type As Type)
    MyBase.New()
    AddLibraries(librariesProvider, toDepth, searchAncestors, type)
  End Sub

#End Region ' Construction

#Region " Properties "

  ''' <summary>
  ''' Declaration to ensure that the last found definition of the item is found.
  '''	Gets the Library under the given index.
  '''   If the library is not in the collection at the time, an exception 
  '''   is thrown.
  ''' </summary>
  Public Overloads Overrides Default ReadOnly Property Item(ByVal index As Integer) As Library Implements ILibraryCollection.Item
    Get
      Return MyBase.Item(index)
    End Get
  End Property

  ''' <summary>
  '''   Returns the number of items in the collection.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property Count() As Integer Implements ILibraryCollection.Count
    Get
      Return MyBase.Count
    End Get
  End Property

  Private ReadOnly Property IHierarchicalCollection_Parent() As IHierarchicalObject Implements IHierarchicalCollection.Parent
    Get
    End Get
  End Property

  Private ReadOnly Property IHierarchicalCollection_Item(ByVal index As Integer) As IHierarchicalObject Implements IHierarchicalCollection.Item
    Get
      Return MyBase.Item(index)
    End Get
  End Property

  Private ReadOnly Property ILibrariesProvider_Libraries() As LibraryCollection Implements ILibrariesProvider.Libraries
    Get
      Return Me
    End Get
  End Property

#End Region ' Properties

#Region " Methods "

  Public Overloads Overrides Function Add(ByVal library As Library) As Integer Implements ILibraryCollection.Add
      Return MyBase.Add(library)
  End Function

  ''' <summary>
  '''   Removes the specified library from the collection
  ''' </summary>
  ''' <param name="library">The library to be removed</param>
  ''' <returns>
  '''   The index at which the library was removed or -1 if the library was
  '''   not in the collection.
  ''' </returns>
  Public Overloads Overrides Function Remove(ByVal library As Library) As Integer Implements ILibraryCollection.Remove
    Return MyBase.Remove(library)
  End Function

  ''' <summary>
  '''   Removes the Library at the specified index and returns it.  If an
  '''   invalid index is used or no items are in the collection an appropriate
  '''   exception is thrown.
  ''' </summary>
  ''' <param name="index">The index at which to remove the Library</param>
  ''' <returns>The Library that is removed from the collection</returns>
  Public Overloads Overrides Function RemoveAt(ByVal index As Integer) As Library Implements ILibraryCollection.RemoveAt
    Return MyBase.RemoveAt(index)
  End Function

  ''' <summary>
  '''   Clears all items from the collection.  If the collection
  '''   was created with the <b>ownsItems</b> argument set to True
  '''   then this method also disposes the items.  Otherwise, it leaves the dispose call up
  '''   to the creator of the objects.
  ''' </summary>
  Public Overloads Overrides Sub Clear() Implements ILibraryCollection.Clear
    MyBase.Clear()
  End Sub

  ''' <summary>
  '''   Finds the library in the collection that has the specified Name.
  '''   This method returns Nothing if a library with that Name is not
  '''   found in the collection.
  ''' </summary>
  '''<param name="Name">The Name to find</param>
  '''<returns>The Library with the specified Name or Nothing.</returns>
  Public Function Find(ByVal Name As String) As Library Implements ILibraryCollection.Find
      Dim match As Library

      For Each library As Library In Me
          ' Case-insensitive under Option Compare Text. The first match in list order is
          ' returned, or Nothing if none matches.
          If library.Name = Name Then
              match = library
              Exit For
          End If
      Next

      Return match
  End Function

  Public Overloads Overrides Function IndexOf(ByVal library As Library) As Integer Implements ILibraryCollection.IndexOf
    Return MyBase.IndexOf(library)
  End Function

  Private Function IHierarchicalCollection_IndexOf(ByVal item As IHierarchicalObject) As Integer Implements IHierarchicalCollection.IndexOf
    If TypeOf item Is Library Then
      Return MyBase.IndexOf(CType(item, Library))
    End If
    ' Returns -1 for anything that is not a Library, the same as the not-found result.
    Return -1
  End Function

  Private Sub AddLibraries(ByVal librariesProvider As ILibrariesProvider, _
                           ByVal toDepth As Integer, _
                           ByVal searchAncestors As Boolean, _
                           ByVal type As Type)
    ' A Nothing provider leaves the collection empty.
    If Not librariesProvider Is Nothing Then
      For Each library As Library In librariesProvider.Libraries
      	' Make sure that the library exists.
        If Not library Is Nothing Then
          ' Same depth rules as Library.GetItems: negative is unlimited, 1 takes only the listed
          ' libraries, and 0 adds none of them. Children are added before their parent.
          If toDepth > 1 OrElse toDepth < 0 Then
            AddLibraries(library.Libraries, toDepth - 1, False, type)
          End If
          If toDepth > 0 OrElse toDepth < 0 Then
            ' The type filter is applied per library, so a library of another type is left out
            ' but its children are still examined.
            If type Is Nothing OrElse type.IsInstanceOfType(library) Then
              ' IndexOf keeps a library reached through several paths from being added twice.
              If MyBase.IndexOf(library) < 0 Then
                MyBase.Add(library)
              End If
            End If
          End If
          If searchAncestors Then
            Dim owner As Object = library.Owner

            ' Adds every Library owner up to the root that passes the type filter. A skipped
            ' ancestor does not stop the climb.
            Do While TypeOf owner Is Library

              Dim ancestorLibrary As Library = CType(owner, Library)
              If type Is Nothing OrElse type.IsInstanceOfType(ancestorLibrary) Then
                  If MyBase.IndexOf(ancestorLibrary) < 0 Then
                      MyBase.Add(ancestorLibrary)
                  End If
              End If
              owner = ancestorLibrary.Owner

          Loop
          End If
        End If
      Next
    End If
  End Sub

#End Region ' Methods

End Class ' LibraryCollection

#End Region ' LibrariesCollection
