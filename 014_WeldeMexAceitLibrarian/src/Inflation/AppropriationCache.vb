Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Workspace

Namespace Inflation

  ''' <summary>
  ''' Holds appropriations that were used and kept, separate from the active inflation tables.
  ''' Lookups check this cache first and fall back to the active tables only when asked. The inflate
  ''' methods add anything found only in the tables to the cache, so later calls find it there.
  ''' </summary>
  <Guid("25688F3D-5A92-4786-B06C-4CA1BC095BF7")> _
  <ComVisible(True)> _
  Public Class AppropriationCache
    Inherits AppropriationSetBase
    Implements IAppropriationCache

#Region "   Private Data "

    Private m_ActiveTables As New InflationTableCollection

#End Region

#Region "   Constructors "

    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal name As String)
      MyBase.New(name)
    End Sub
    Public Sub New(ByVal name As String, ByVal source As SourceBase)
      MyBase.New(name, source)
    End Sub
    Public Sub New(ByVal source As SourceBase)
      MyBase.New(source)
    End Sub

#End Region

#Region "   ASPR Interface Properties "

    Public Overrides Property Name As String Implements IAppropriationCache.Name
      Get
        Return MyBase.Name
      End Get
      Set(ByVal value As String)
        MyBase.Name = value
      End Set
    End Property

    Public Overloads Overrides Property Source As SourceBase Implements IAppropriationCache.Source
      Get
        Return MyBase.Source
      End Get
      Set(ByVal value As SourceBase)
        MyBase.Source = value
      End Set
    End Property

    ''' <summary>
    ''' Gets the collection of active tables
    ''' </summary>
    ''' <value>The active tables.</value>
    ''' <returns>The active tables.</returns>
    ''' <remarks>This collection is readonly, but the member tables are directly editable.</remarks>
    Public ReadOnly Property ActiveTables As InflationTableCollection Implements IAppropriationCache.ActiveTables
      Get
        ' The same collection instance is returned on every call. Changes made to its tables
        ' affect all later lookups and Refresh.
        Return m_ActiveTables
      End Get
    End Property

    ''' <summary>
    ''' Gets the collection of inactive Appropriations
    ''' </summary>
    ''' <param name="includeActiveTables">TRUE to include the set of <i>Appropriations</i>
    ''' from the currently active tables.</param>
    ''' <value>The inactive <c>Appropriations</c></value>
    ''' <returns>The collection of inactive <c>Appropriations</c></returns>
    Public ReadOnly Property Appropriations(ByVal includeActiveTables As Boolean) As AppropriationCollection Implements IAppropriationCache.Appropriations
      Get
        If (includeActiveTables = False) Then
          ' Without active tables, this is just the base set of cached appropriations.
          Return MyBase.Appropriations
        End If

        ' Get the inactive set, and add to it those active appropriations
        ' not already in the set
        Dim allAppropriations As New AppropriationCollection(Me, Data)

        ' Cached entries are added first. Each active table then adds only codes not yet present,
        ' so the cache wins over the tables, and an earlier table wins over a later one for the
        ' same code.
        For Each table As InflationTable In ActiveTables
          For Each Appropriation As Appropriation In table.Appropriations
            ' Duplicates are detected by code alone.
            If (allAppropriations.Find(Appropriation.Code) Is Nothing) Then
              allAppropriations.Add(Appropriation)
            End If
          Next            'NEXT Appropriation
        Next              'NEXT table

        Return allAppropriations
      End Get
    End Property

#End Region

#Region "   ASPR Interface Read-Only Properties "

    Public Overrides ReadOnly Property IsModified As Boolean Implements IAppropriationCache.IsModified
      Get
        Return MyBase.IsModified
      End Get
    End Property

#End Region

#Region "   ASPR Interface Methods "

    Public Function GetAppropriations(ByVal includeActive As Boolean) As AppropriationCollection
      Return Appropriations(includeActive)
    End Function

    Public Overrides Sub SetXml(ByVal xmlString As String) Implements IAppropriationCache.SetXml
      MyBase.SetXml(xmlString)
    End Sub

    Public Overrides Function GetUnsignedXml() As String Implements IAppropriationCache.GetUnsignedXml
      Return MyBase.GetUnsignedXml
    End Function

    Public Overrides Sub LoadSource(ByVal reload As Boolean, ByVal deep As Boolean) Implements IAppropriationCache.LoadSource
      MyBase.LoadSource(reload, deep)
    End Sub

    Public Overrides Sub UpdateSource() Implements IAppropriationCache.UpdateSource
      MyBase.UpdateSource()
    End Sub

    Public Overrides Sub Commit() Implements IAppropriationCache.Commit
      MyBase.Commit()
    End Sub

#Region "       Appropriation Search Methods "

    Public Function FindAppropriation(ByVal code As Integer) As Appropriation
      ' Searches only the cache. Use the overload taking includeActiveTables to fall back to the
      ' active tables.
      Return FindAppropriationByCode(code, False, Nothing)
    End Function

    Public Function FindAppropriation(ByVal code As Integer, ByVal includeActiveTables As Boolean) As _
				Appropriation
      Return FindAppropriationByCode(code, includeActiveTables, Nothing)
    End Function

    Public Function FindAppropriationByCode(ByVal code As Integer, ByVal includeActiveTables As Boolean, ByRef foundInCache As _
				Boolean) As Appropriation Implements IAppropriationCache.FindAppropriationByCode
      Dim appropData As Appropriation = Appropriation.Find(Data, code)
      If appropData IsNot Nothing Then
        ' foundInCache is only ever set to True, never reset to False. Callers must start it at
        ' False to tell a cache hit from an active-table hit.
        foundInCache = True
        Return appropData
      End If

      ' find in active tables
      If (includeActiveTables) Then
        ' Tables are searched in collection order, and the first match wins. A hit here leaves
        ' foundInCache untouched.
        For Each table As InflationTable In ActiveTables
          appropData = Appropriation.Find(table.Appropriations, code)
          If (appropData IsNot Nothing) Then
            Return appropData
          End If
        Next
      End If
      Return Nothing
    End Function

    Public Function FindAppropriation(ByVal term As String) As Appropriation
      Return FindAppropriationByTerm(term, False, Nothing)
    End Function

    Public Function FindAppropriation(ByVal term As String, ByVal includeActiveTables As Boolean) As _
				Appropriation
      Return FindAppropriationByTerm(term, includeActiveTables, Nothing)
    End Function

    Public Function FindAppropriationByTerm(ByVal term As String, _
      ByVal includeActiveTables As Boolean, _
      ByRef foundInCache As Boolean _
      ) As Appropriation Implements IAppropriationCache.FindAppropriationByTerm
      ' Same search order and foundInCache rule as FindAppropriationByCode, matched by term.
      Dim appropData As Appropriation = Appropriation.Find(Data, term)
      If appropData IsNot Nothing Then
        foundInCache = True
        Return appropData
      End If

      ' find in active tables
      If (includeActiveTables) Then
        For Each table As InflationTable In ActiveTables
          appropData = Appropriation.Find(table.Appropriations, term)
          If (appropData IsNot Nothing) Then
            Return appropData
          End If
        Next
      End If
      Return Nothing
    End Function

    Public Function FindAppropriation(ByVal id As String, ByRef type As AppropriationTypeEnum) As Appropriation
      Return FindAppropriation(id, type, False, Nothing)
    End Function

    Public Function FindAppropriation(ByVal id As String, ByRef type As AppropriationTypeEnum, ByVal includeActiveTables As Boolean) _
				As _
				Appropriation
      Return FindAppropriation(id, type, includeActiveTables, Nothing)
    End Function

    Public Function FindAppropriation(ByVal id As String, _
      ByRef type As AppropriationTypeEnum, _
      ByVal includeActiveTables As Boolean, _
      ByRef foundInCache As Boolean _
      ) As Appropriation Implements IAppropriationCache.FindAppropriation

      ' Same search order and foundInCache rule as FindAppropriationByCode, with type passed
      ' through by reference.
      Dim appropData As Appropriation = Appropriation.Find(Data, id, type)
      If appropData IsNot Nothing Then
        foundInCache = True
        Return appropData
      End If

      ' find in active tables
      If (includeActiveTables) Then
        For Each table As InflationTable In ActiveTables
          appropData = Appropriation.Find(table.Appropriations, id, type)
          If (appropData IsNot Nothing) Then
            Return appropData
          End If
        Next
      End If
      Return Nothing
    End Function

    Public Function HasAppropriationCode(ByVal code As Integer) As Boolean Implements IAppropriationCache.HasAppropriationCode
      ' Checks the cache only. A code present only in an active table gives False here, even
      ' though InflateByCode would find it.
      Return (FindAppropriationByCode(code, False, Nothing) IsNot Nothing)
    End Function

    Public Function HasAppropriationTerm(ByVal term As String) As Boolean Implements IAppropriationCache.HasAppropriationTerm
      ' Checks the cache only, as HasAppropriationCode does.
      Return (FindAppropriationByTerm(term, False, Nothing) IsNot Nothing)
    End Function

    Public Function HasAppropriation(ByVal id As String, ByRef type As AppropriationTypeEnum) As Boolean Implements _
				IAppropriationCache.HasAppropriation
      ' Checks the cache only, as HasAppropriationCode does.
      Return (FindAppropriation(id, type, False, Nothing) IsNot Nothing)
    End Function

#End Region

#Region "       Inflation Methods "

    ''' <summary>
    ''' Inflates the specified input value, starting at the base year and moving forward to
    ''' the target year
    ''' </summary>
    ''' <param name="Code">The code.</param>
    ''' <param name="value">The input value.</param>
    ''' <param name="fromYear">From year.</param>
    ''' <param name="toYear">To year.</param>
    ''' <returns>A <c>Double</c> value</returns>
    '''<exception cref="AppropriationNotFoundException"></exception>
    ''' <remarks>If the <c>Appropriation</c> with the specified code does not reside in this
    '''   object, then an attempt will be made to retrieve it from an active table. This operation 
    '''   will raise an error if the given <c>Appropriation</c> code can not be found in any 
    '''   active table.</remarks>
    Public Function InflateByCode(ByVal code As Integer, _
      ByVal value As Double, _
      ByVal fromYear As Short, _
      ByVal [toYear] As Short, _
      ByVal method As InflationMethodEnum _
      ) As Double Implements IAppropriationCache.InflateByCode
      ' Starts False, so it stays False when the item comes from an active table or is not found.
      Dim foundInCache As Boolean
      ' Search the active tables too. A code missing from both the cache and the tables raises
      ' AppropriationNotFoundException rather than returning a value.
      Dim AppropriationData As Appropriation = FindAppropriationByCode(code, True, foundInCache)
      If (AppropriationData Is Nothing) Then
        Throw New AppropriationNotFoundException(String.Format("Appropriation code '{0}' not " & _
          "found", code.ToString))
      End If

      If foundInCache = False Then
        ' Keep the active-table appropriation in the cache so later lookups are served without
        ' scanning the tables. It stays there until Refresh replaces or purges it, or Reset clears
        ' it.
        AddItem(AppropriationData)
      End If

      ' The inflation itself is delegated to the appropriation, using the requested method and
      ' years.
      Return AppropriationData.Inflate(value, fromYear, [toYear], method)
    End Function

    ''' <summary>
    ''' Inflates the specified input value, starting at the base year and moving forward to
    ''' the target year
    ''' </summary>
    ''' <param name="Term">The term.</param>
    ''' <param name="value">The input value.</param>
    ''' <param name="fromYear">From year.</param>
    ''' <param name="toYear">To year.</param>
    ''' <returns>A <c>Double</c> value</returns>
    '''<exception cref="AppropriationNotFoundException"></exception>
    ''' <remarks>If the <c>Appropriation</c> with the specified term does not reside in this
    '''   object, then an attempt will be made to retrieve it from an active table. This operation 
    '''   will raise an error if the given <c>Appropriation</c> term can not be found in any 
    '''   active table.</remarks>
    Public Function InflateByTerm(ByVal term As String, _
      ByVal value As Double, _
      ByVal fromYear As Short, _
      ByVal [toYear] As Short, _
      ByVal method As InflationMethodEnum _
      ) As Double Implements IAppropriationCache.InflateByTerm
      ' An empty term is rejected here, before any lookup, so it never reaches the search or the
      ' not-found message.
      If term Is Nothing OrElse term.Length = 0 Then Throw New ArgumentException("Term must be specified", "term")

      Dim foundInCache As Boolean
      Dim AppropriationData As Appropriation = FindAppropriationByTerm(term, True, foundInCache)
      If (AppropriationData Is Nothing) Then
        Throw New AppropriationNotFoundException(String.Format("Appropriation term '{0}' not " & _
          "found", term))
      End If

      If foundInCache = False Then
        AddItem(AppropriationData)
      End If

      Return AppropriationData.Inflate(value, fromYear, [toYear], method)
    End Function

    ''' <summary>
    ''' Inflates the specified input value, starting at the base year and moving forward to
    ''' the target year
    ''' </summary>
    ''' <param name="id">The appropriation code or term.</param>
    ''' <param name="type">The current type of the inflated code or term.</param>
    ''' <param name="value">The input value.</param>
    ''' <param name="fromYear">From year.</param>
    ''' <param name="toYear">To year.</param>
    ''' <param name="method">The inflation method to be used in the calculation.</param>
    ''' <returns>A <c>Double</c> value</returns>
    '''<exception cref="AppropriationNotFoundException"></exception>
    ''' <remarks>If the <c>Appropriation</c> with the specified term or code does not reside 
    ''' in this object, then an attempt will be made to retrieve it from an active table. This 
    ''' operation  will raise an error if the given <c>Appropriation</c> term or code can not 
    ''' be found in any  active table.</remarks>
    Public Function Inflate(ByVal id As String, _
      ByRef type As AppropriationTypeEnum, _
      ByVal value As Double, _
      ByVal fromYear As Short, _
      ByVal toYear As Short, _
      ByVal method As InflationMethodEnum _
      ) As Double Implements IAppropriationCache.Inflate
      ' An empty id is rejected before the lookup. This keeps the not-found messages below limited
      ' to ids that were actually given.
      If id Is Nothing OrElse id.Length = 0 Then Throw New ArgumentException("Code or term must be specified", "id")

      Dim foundInCache As Boolean
      ' A match from an active table is added to the cache below, as in InflateByCode.
      Dim appropData As Appropriation = FindAppropriation(id, type, True, foundInCache)

      If (appropData Is Nothing) Then
        ' The message follows type as it stands after the lookup call.
        If (type = AppropriationTypeEnum.Code) Then
          Throw New AppropriationNotFoundException(String.Format("Appropriation code '{0}' not " & _
            "found", id))
        ElseIf (type = AppropriationTypeEnum.Term) Then
          Throw New AppropriationNotFoundException(String.Format("Appropriation term '{0}' not " & _
            "found", id))
        End If

        ' Reached when type is neither Code nor Term.
        Throw New AppropriationNotFoundException(String.Format("Appropriation '{0}' not found", _
          id))
      End If

      If foundInCache = False Then
        AddItem(appropData)
      End If
      Return appropData.Inflate(value, fromYear, toYear, method)
    End Function

#End Region

#Region "       Other Methods "

    ''' <summary>
    ''' Updates Appropriation data from all active InflationTables
    ''' </summary>
    ''' <remarks>Any <c>Appropriation</c> that is newer in an active table is updated and the latest
    ''' revision is left in the cache.</remarks>
    ''' <returns>TRUE if one or more cached <c>Appropriation</c> has been replaced with a data item
    ''' from an active table</returns>
    Public Function Refresh() As Boolean
      Return Refresh(False)
    End Function

    ''' <summary>
    ''' Updates Appropriation data from all active InflationTables
    ''' </summary>
    ''' <param name="purge">TRUE to purge the outdated values found by removing them completely.</param>
    ''' <returns>TRUE if one or more cached <c>Appropriation</c> has been replaced with a data item
    ''' from an active table</returns>
    Public Function Refresh(ByVal purge As Boolean) As Boolean Implements IAppropriationCache.Refresh
      Dim appropData As WeldeMex.Aceit.Util.Collections.GenericCollection(Of Appropriation)
      Dim modified As Boolean = False

      ' Refresh works on the cached set only and never adds codes that exist solely in the active
      ' tables.
      appropData = MyBase.Appropriations

      ' Iterate over a snapshot, because the loop removes and adds items in the live collection
      ' and would break its enumerator. Entries added here are not revisited in this pass.
      For Each Appropriation As Appropriation In New ArrayList(appropData)
        ' The candidate is the first active table's entry for this code, in table order. A later
        ' table holding a higher revision of the same code is not considered.
        Dim activeAppropriation As Appropriation = GetActiveAppropriation(Appropriation.Code)

        If (activeAppropriation IsNot Nothing) Then
          ' Replace only on a strictly newer revision. A cached revision 3 against active revision
          ' 5 is replaced; 5 against 5, or 6 against 5, keeps the cached entry.
          If (activeAppropriation.Revision > Appropriation.Revision) Then
            modified = True
            appropData.Remove(Appropriation)
            ' With purge, the outdated entry is dropped and nothing takes its place. A later
            ' inflate call by code or term will then fetch the active entry again and re-add it.
            If purge = False Then
              appropData.Add(activeAppropriation)
            End If
          End If
        End If
      Next

      ' True whenever any entry was removed, whether it was replaced or purged.
      Return modified
    End Function

    ''' <summary>Purge all <c>AppropriationData</c> from the cache.</summary>
    Public Sub Reset() Implements IAppropriationCache.Reset
      ' Clears only the cached appropriations. The active tables and their contents are left as
      ' they are.
      ClearItems()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
        ' The active tables are disposed only on an explicit Dispose. They should not be used
        ' through this cache afterwards.
        m_ActiveTables.Dispose()
      End If
      MyBase.Dispose(disposing)
    End Sub

    Private Function GetActiveAppropriation(ByVal code As Integer) As Appropriation
      ' First match in table order wins, which is the same order the Find methods use.
      For Each table As InflationTable In ActiveTables
        Dim Appropriation As Appropriation = Appropriation.Find(table.Appropriations, code)
        If (Appropriation IsNot Nothing) Then
          Return Appropriation
        End If
      Next

      Return Nothing
    End Function

#End Region

#End Region

  End Class

  <Guid("A4BE2CF5-8835-4D80-9437-286EE9DA5A4D")> _
  <ComVisible(True)> _
  Public Class AppropriationCollection
    Inherits GenericCollection(Of Appropriation)
    Implements IAppropriationCollection

#Region "   Constructors "

    Public Sub New(ByVal owner As IInflationTable)
      MyBase.New(owner)
    End Sub

    Public Sub New(ByVal owner As AppropriationSetBase)
      MyBase.New(owner)
    End Sub

    Public Sub New(ByVal owner As AppropriationSetBase, ByVal items As IEnumerable)
      MyBase.New(owner, items)
    End Sub

#End Region

#Region "   ASPR Interface Properties "

    Public Overloads Overrides ReadOnly Property Item(ByVal index As Integer) As Appropriation _
				Implements IAppropriationCollection.Item
      Get
        Return MyBase.Item(index)
      End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer Implements IAppropriationCollection.Count, ICollection.Count
      Get
        Return MyBase.Count
      End Get
    End Property

#End Region

#Region "   ASPR Interface Methods "

#Region "       Collection Methods "

    Public Overrides Function Add(ByVal appropriation As Appropriation) As Integer _
				Implements IAppropriationCollection.Add
      Return MyBase.Add(appropriation)
    End Function

    Public Overrides Function Remove(ByVal appropriation As Appropriation) As Integer _
				Implements IAppropriationCollection.Remove
      Return MyBase.Remove(appropriation)
    End Function

    Public Overrides Function RemoveAt(ByVal index As Integer) As Appropriation _
				Implements IAppropriationCollection.RemoveAt
      Return MyBase.RemoveAt(index)
    End Function

    Public Overrides Sub Clear() Implements IAppropriationCollection.Clear
      MyBase.Clear()
    End Sub

    Public Overrides Function IndexOf(ByVal appropriation As Appropriation) As Integer _
				Implements IAppropriationCollection.IndexOf
      Return MyBase.IndexOf(appropriation)
    End Function

#End Region

#Region "       Find Methods "

    Public Function Find(ByVal code As Integer) As Appropriation
      ' Delegates to the shared Appropriation.Find, so matching rules are the same as in the
      ' cache's own lookups.
      Return Appropriation.Find(Me, code)
    End Function

    Public Function Find(ByVal term As String) As Appropriation
      Return Appropriation.Find(Me, term)
    End Function

    Public Function Find(ByVal id As String, ByRef type As AppropriationTypeEnum) As Appropriation Implements _
				IAppropriationCollection.Find
      Return Appropriation.Find(Me, id, type)
    End Function

#End Region

#End Region

  End Class

End Namespace
