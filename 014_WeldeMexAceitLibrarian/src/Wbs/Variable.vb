Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Xml

Namespace Wbs

  ''' <summary>A WBS variable (an ACEIT parameter): name, description, definition keyword and fields.</summary>
  <ComVisible(True)>
  Public Class Variable
    Inherits ModifiedObjectBase
    Implements IVariable

    Public Sub New()
    End Sub

    Public Sub New(ByVal library As Library, ByVal xmlString As String)
      mLibrary = library
      SetXml(xmlString)
    End Sub

    Public ReadOnly Property Library As Library Implements IVariable.Library
      Get
        Return mLibrary
      End Get
    End Property

    Public Property Name As String Implements IVariable.Name
      Get
        Return mName
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mName, value)
      End Set
    End Property

    Public Property Description As String Implements IVariable.Description
      Get
        Return mDescription
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mDescription, value)
      End Set
    End Property

    Public Property DefinitionKeyword As String Implements IVariable.DefinitionKeyword
      Get
        Return mDefinitionKeyword
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mDefinitionKeyword, value)
      End Set
    End Property

    ''' <summary>Setting Nothing or an empty string removes the field, as for a cer.</summary>
    Default Public Property Field(ByVal fieldId As FieldIdEnum) As String Implements IVariable.Field
      Get
        Return mFields(fieldId)
      End Get
      Set(ByVal value As String)
        If value IsNot Nothing AndAlso value.Length > 0 Then
          mFields(fieldId) = value
        Else
          mFields.Remove(fieldId)
        End If
      End Set
    End Property

    Public Overrides ReadOnly Property IsModified As Boolean Implements IVariable.IsModified
      Get
        Return mPropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems
      End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesTracker As PropertiesTracker
      Get
        Return mPropertiesTracker
      End Get
    End Property

    Protected Overrides ReadOnly Property AggregatesTracker As AggregatesTracker
      Get
        Return mAggregatesTracker
      End Get
    End Property

    Public Function GetXml() As String
      Dim writer As New StringWriter()
      Dim xmlWriter As New XmlTextWriter(writer)
      xmlWriter.Formatting = Formatting.Indented
      xmlWriter.WriteStartElement("variable")
      Dim attributes As New AttributesCollection
      attributes.Set("name", mName, True)
      attributes.Set("description", mDescription, True)
      attributes.Set("definition-keyword", mDefinitionKeyword, True)
      attributes.Copy(mFields.GetAttributes, False)
      attributes.Write(xmlWriter)
      xmlWriter.WriteEndElement()
      Return writer.ToString
    End Function

    Public Sub SetXml(ByVal xmlString As String)
      Me.SuspendModificationTracking()
      mName = Nothing
      mDescription = Nothing
      mDefinitionKeyword = Nothing
      mFields.Clear()
      Dim elementReader As New ElementReader(xmlString)
      Try
        Do While elementReader.Read()
          If elementReader.CurrentElement = "variable" AndAlso elementReader.ParentElement = String.Empty Then
            Dim attributes As AttributesCollection = elementReader.GetAttributes
            mName = attributes.Item("name")
            mDescription = attributes.Item("description")
            mDefinitionKeyword = attributes.Item("definition-keyword")
            mFields.Events = False
            mFields.SetAttributes(attributes)
            mFields.Events = True
          End If
        Loop
      Finally
        elementReader.Dispose()
        Me.ResumeModificationTracking()
      End Try
    End Sub

    Private mLibrary As Library
    Private mName As String
    Private mDescription As String
    Private mDefinitionKeyword As String
    Private mFields As New FieldCollection
    Private mPropertiesTracker As New PropertiesTracker(Me, AddressOf OnModified)
    Private mAggregatesTracker As New AggregatesTracker(Me, AddressOf OnModified, mFields)

  End Class

  ''' <summary>The variables of one WBS file, or of every WBS library a provider reaches.</summary>
  <ComVisible(True)>
  Public Class VariableCollection
    Inherits GenericCollection(Of Variable)
    Implements IVariableCollection

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal librariesProvider As ILibrariesProvider, ByVal toDepth As Integer, ByVal searchAncestors As Boolean)
      MyBase.New(Library.GetItems(librariesProvider, toDepth, searchAncestors, AddressOf GetVariables))
    End Sub

    Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As Variable Implements IVariableCollection.Item
      Get
        Return MyBase.Item(index)
      End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer Implements IVariableCollection.Count
      Get
        Return MyBase.Count
      End Get
    End Property

    Public Function Find(ByVal variableName As String) As Variable Implements IVariableCollection.Find
      For Each variable As Variable In Me
        If variable IsNot Nothing AndAlso variable.Name = variableName Then Return variable
      Next
      Return Nothing
    End Function

    Private Shared Function GetVariables(ByVal library As Library) As ICollection
      If TypeOf library Is WbsLibrary Then Return DirectCast(library, WbsLibrary).Variables
      Return Nothing
    End Function

  End Class

End Namespace
