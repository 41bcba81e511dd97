Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Xml

Namespace Wbs

  ''' <summary>Phase descriptions keyed by phase code, read from and written as &lt;phase code="" description=""/&gt;.</summary>
  <ComVisible(True)>
  Public Class PhaseCollection
    Inherits GenericDictionary(Of String, String)
    Implements IPhaseCollection

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
      MyBase.New(Library.GetItems(librariesProvider, toDepth, searchAncestors, AddressOf GetPhases))
    End Sub

    Public Overrides ReadOnly Property Count As Integer Implements IPhaseCollection.Count
      Get
        Return MyBase.Count
      End Get
    End Property

    Public ReadOnly Property Description(ByVal code As String) As String Implements IPhaseCollection.Description
      Get
        Return MyBase.Item(code)
      End Get
    End Property

    Public Function GetCodes() As IList Implements IPhaseCollection.GetCodes
      Return New ArrayList(Keys)
    End Function

    Public Overloads Sub Add(ByVal attributes As AttributesCollection)
      MyBase.Add(attributes.Item("code"), attributes.Item("description"))
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter)
      For Each code As String In Keys
        writer.WriteStartElement("phase")
        writer.WriteAttributeString("code", code)
        writer.WriteAttributeString("description", MyBase.Item(code))
        writer.WriteEndElement()
      Next
    End Sub

    Private Shared Function GetPhases(ByVal library As Library) As IDictionary
      If TypeOf library Is WbsLibrary Then Return DirectCast(library, WbsLibrary).Phases
      Return Nothing
    End Function

  End Class

  ''' <summary>Subject descriptions keyed by subject keyword, read from and written as &lt;subject keyword="" description=""/&gt;.</summary>
  <ComVisible(True)>
  Public Class SubjectCollection
    Inherits GenericDictionary(Of String, String)
    Implements ISubjectCollection

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
      MyBase.New(Library.GetItems(librariesProvider, toDepth, searchAncestors, AddressOf GetSubjects))
    End Sub

    Public Overrides ReadOnly Property Count As Integer Implements ISubjectCollection.Count
      Get
        Return MyBase.Count
      End Get
    End Property

    Public ReadOnly Property Description(ByVal keyword As String) As String Implements ISubjectCollection.Description
      Get
        Return MyBase.Item(keyword)
      End Get
    End Property

    Public Function GetKeywords() As IList Implements ISubjectCollection.GetKeywords
      Return New ArrayList(Keys)
    End Function

    Public Overloads Sub Add(ByVal attributes As AttributesCollection)
      MyBase.Add(attributes.Item("keyword"), attributes.Item("description"))
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter)
      For Each keyword As String In Keys
        writer.WriteStartElement("subject")
        writer.WriteAttributeString("keyword", keyword)
        writer.WriteAttributeString("description", MyBase.Item(keyword))
        writer.WriteEndElement()
      Next
    End Sub

    Private Shared Function GetSubjects(ByVal library As Library) As IDictionary
      If TypeOf library Is WbsLibrary Then Return DirectCast(library, WbsLibrary).Subjects
      Return Nothing
    End Function

  End Class

  ''' <summary>Expansion sets keyed by Id.</summary>
  <ComVisible(True)>
  Public Class ExpansionSetCollection
    Inherits GenericDictionary(Of String, ExpansionSet)
    Implements IExpansionSetCollection

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
      MyBase.New(Library.GetItems(librariesProvider, toDepth, searchAncestors, AddressOf GetExpansionSets))
    End Sub

    Default Public Overrides Property Item(ByVal id As String) As ExpansionSet Implements IExpansionSetCollection.Item
      Get
        Return MyBase.Item(id)
      End Get
      Set(ByVal value As ExpansionSet)
        MyBase.Item(id) = value
      End Set
    End Property

    Private Shared Function GetExpansionSets(ByVal library As Library) As IDictionary
      If TypeOf library Is WbsLibrary Then Return DirectCast(library, WbsLibrary).ExpansionSets
      Return Nothing
    End Function

  End Class

End Namespace
