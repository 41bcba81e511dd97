' One work breakdown structure expansion, made of ten string attributes that are stored as the
' attributes of a single expansion XML element. The public setters write through
' PropertiesTracker, which drives IsModified and OnModified. The attributes constructor, Clear and
' SetXml write the fields directly, and SetXml does so while modification tracking is suspended.
' ExpansionCollection is a typed collection whose lookups by description, and optionally by
' expansion ID, call the shared Expansion.Find. Under Option Compare Text those lookups ignore
' case.
Option Compare Text

Imports System.Collections
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Collections
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Xml

Namespace Wbs

  ''' <summary>
  ''' Represents a work breakdown structure expansion.
  ''' </summary>
  <Guid("DF982089-40AA-4DD2-AF23-D86AFBDDA9BF")>
  <ComVisible(True)>
  Public Class Expansion
    Inherits ModifiedObjectBase
    Implements IExpansion

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the attributes straight into the fields without the tracker, and sets no library or
    ''' expansion set.
    ''' </summary>
    Public Sub New(ByVal attributes As AttributesCollection)
      SetAttributes(attributes)
    End Sub

    Public Sub New(ByVal library As Library, ByVal xmlString As String)
      mLibrary = library
      SetXml(xmlString)
    End Sub

    ''' <summary>
    ''' A Nothing set leaves both Library and ExpansionSet as Nothing, but the XML is still parsed.
    ''' </summary>
    Public Sub New(ByVal expansionSet As ExpansionSet, ByVal xmlString As String)
      If Not expansionSet Is Nothing Then
        mExpansionSet = expansionSet
        ' The library comes from the owning set, so both references stay consistent.
        mLibrary = expansionSet.Library
      End If
      SetXml(xmlString)
    End Sub

#Region " Properties "

    Public ReadOnly Property Library As Library
      Get
        Return mLibrary
      End Get
    End Property

    Public ReadOnly Property ExpansionSet As ExpansionSet
      Get
        Return mExpansionSet
      End Get
    End Property
    Public Property Description As String Implements IExpansion.Description
      Get
        Return mDescription
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mDescription, value)
      End Set
    End Property


#End Region

    Public Overrides ReadOnly Property IsModified As Boolean Implements IExpansion.IsModified
      Get
        Return mPropertiesTracker.HasModifiedValues
      End Get
    End Property

    Public Property DefinitionKeyword As String Implements IExpansion.DefinitionKeyword
      Get
        Return Me.mDefinitionKeyword
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mDefinitionKeyword, value)
      End Set
    End Property

    Public Property UniqueId As String Implements IExpansion.UniqueId
      Get
        Return Me.mUniqueId
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mUniqueId, value)
      End Set
    End Property

    Public Property AppropriationId As String Implements IExpansion.AppropriationId
      Get
        Return Me.mAppropriationId
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mAppropriationId, value)
      End Set
    End Property

    Public Property ExpansionId As String Implements IExpansion.ExpansionId
      Get
        Return Me.mExpansionId
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mExpansionId, value)
      End Set
    End Property

    Public Property ExecCode As String Implements IExpansion.ExecCode
      Get
        Return Me.mExecCode
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mExecCode, value)
      End Set
    End Property

    Public Property WbsNumber As String Implements IExpansion.WbsNumber
      Get
        Return Me.mWbsNumber
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mWbsNumber, value)
      End Set
    End Property

    Public Property CesNumber As String Implements IExpansion.CesNumber
      Get
        Return Me.mCesNumber
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mCesNumber, value)
      End Set
    End Property

    Public Property SubjectKeyword As String Implements IExpansion.SubjectKeyword
      Get
        Return Me.mSubjectKeyword
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mSubjectKeyword, value)
      End Set
    End Property

    Public Property PhaseCode As String Implements IExpansion.PhaseCode
      Get
        Return Me.mPhaseCode
      End Get
      Set(ByVal value As String)
        mPropertiesTracker.SetValue(mPhaseCode, value)
      End Set
    End Property

    ''' <summary>
    ''' Gives ModifiedObjectBase members access to the same tracker that the setters use.
    ''' </summary>
    Protected Overrides ReadOnly Property PropertiesTracker As PropertiesTracker
      Get
        Return mPropertiesTracker
      End Get
    End Property

    ''' <summary>
    ''' Returns the first match in enumeration order, or Nothing when none matches or the collection
    ''' is Nothing. Each element must be an Expansion or Nothing because the loop casts it. Under
    ''' Option Compare Text, "labor" matches "Labor". VB also treats Nothing and "" as equal, so
    ''' searching for Nothing finds an empty description.
    ''' </summary>
    Public Overloads Shared Function Find(ByVal expansions As ICollection, ByVal description As String, ByVal expansionId As String) As Expansion
      If Not expansions Is Nothing Then
        For Each expansion As Expansion In expansions
          If Not expansion Is Nothing AndAlso expansion.Description = description AndAlso expansion.ExpansionId = expansionId Then Return expansion
        Next
      End If
    End Function

    ''' <summary>
    ''' Same rules as the overload above, but only the description is compared, so the first
    ''' expansion with that description is returned.
    ''' </summary>
    Public Overloads Shared Function Find(ByVal expansions As ICollection, ByVal description As String) As Expansion
      If Not expansions Is Nothing Then
        For Each expansion As Expansion In expansions
          If Not expansion Is Nothing AndAlso expansion.Description = description Then Return expansion
        Next
      End If
    End Function

#Region " Persistence "

    ''' <summary>
    ''' Writes one indented expansion element carrying the ten attributes and returns its text. This
    ''' is the form that SetXml reads back.
    ''' </summary>
    Public Function GetXml() As String
      Dim writer As New StringWriter()
      Dim xmlWriter As New XmlTextWriter(writer)

      xmlWriter.Formatting = Formatting.Indented
      xmlWriter.WriteStartElement("expansion")

      Me.GetAttributes.Write(xmlWriter)

      xmlWriter.WriteEndElement()
      Return writer.ToString
    End Function

    Public Sub SetXml(ByVal xmlString As String)
      ' Tracking stays suspended for the whole reload. The Finally block disposes the reader and
      ' resumes tracking even when reading throws.
      Me.SuspendModificationTracking()
      ' Clears first, so any attribute absent from the XML ends up Nothing instead of keeping its
      ' old value. If there is no root expansion element, every field stays Nothing.
      Me.Clear()
      Dim elementReader As New ElementReader(xmlString)
      Try
        Do While elementReader.Read()
          ' Only a top-level expansion element is read. Expansion elements nested deeper are
          ' skipped.
          If elementReader.CurrentElement = "expansion" AndAlso elementReader.ParentElement = String.Empty Then
            Me.SetAttributes(elementReader.GetAttributes)
          End If
        Loop
      Finally
        If Not elementReader Is Nothing Then elementReader.Dispose()
        Me.ResumeModificationTracking()
      End Try
    End Sub

    ''' <summary>
    ''' Resets only the ten attribute fields, without the tracker. The library and expansion set
    ''' references stay as they were.
    ''' </summary>
    Public Sub Clear()
      Me.mExpansionId = Nothing
      Me.mDescription = Nothing
      Me.mDefinitionKeyword = Nothing
      Me.mUniqueId = Nothing
      Me.mAppropriationId = Nothing
      Me.mWbsNumber = Nothing
      Me.mCesNumber = Nothing
      Me.mExecCode = Nothing
      Me.mSubjectKeyword = Nothing
      Me.mPhaseCode = Nothing
    End Sub

#End Region

#Region " Private Members "

    Private mLibrary As Library
    Private mExpansionSet As ExpansionSet
    Private mExpansionId As String
    Private mDescription As String
    Private mDefinitionKeyword As String
    Private mUniqueId As String
    Private mAppropriationId As String
    Private mWbsNumber As String
    Private mCesNumber As String
    Private mExecCode As String
    Private mSubjectKeyword As String
    Private mPhaseCode As String

    Private mPropertiesTracker As New PropertiesTracker(Me, AddressOf OnModified)

#End Region

#Region " Attributes "

    ''' <summary>
    ''' GetAttributes and SetAttributes must use the same ten keys. A key that is written but never
    ''' read back would be lost on a round trip through GetXml and SetXml.
    ''' </summary>
    Private Function GetAttributes() As AttributesCollection
      Dim attributes As New AttributesCollection
      attributes.Set("description", Me.mDescription, True)
      attributes.Set("expansion-id", Me.mExpansionId, True)
      attributes.Set("definition-keyword", Me.mDefinitionKeyword, True)
      attributes.Set("unique-id", Me.mUniqueId, True)
      attributes.Set("appropriation-id", Me.mAppropriationId, True)
      attributes.Set("wbs-number", Me.mWbsNumber, True)
      attributes.Set("ces-number", Me.mCesNumber, True)
      attributes.Set("exec-code", Me.mExecCode, True)
      attributes.Set("subject-keyword", Me.mSubjectKeyword, True)
      attributes.Set("phase-code", Me.mPhaseCode, True)
      Return attributes
    End Function

    Private Sub SetAttributes(ByVal attributes As AttributesCollection)
      Me.mExpansionId = attributes.Item("expansion-id")
      Me.mDescription = attributes.Item("description")
      Me.mDefinitionKeyword = attributes.Item("definition-keyword")
      Me.mUniqueId = attributes.Item("unique-id")
      Me.mAppropriationId = attributes.Item("appropriation-id")
      Me.mWbsNumber = attributes.Item("wbs-number")
      Me.mCesNumber = attributes.Item("ces-number")
      Me.mExecCode = attributes.Item("exec-code")
      Me.mSubjectKeyword = attributes.Item("subject-keyword")
      Me.mPhaseCode = attributes.Item("phase-code")
    End Sub

#End Region

  End Class

  <Guid("F7C95CB0-6A7A-4966-9821-F2DAA43215EF")>
  <ComVisible(True)>
  Public Class ExpansionCollection
    Inherits GenericCollection(Of Expansion)
    Implements IExpansionCollection

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal items As System.Collections.IEnumerable)
      MyBase.New(items)
    End Sub

#Region " ICollection Implementation "

    ''' <summary>
    ''' Item and Count just call the base class. They are overridden so IExpansionCollection can be
    ''' implemented.
    ''' </summary>
    Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As Expansion Implements IExpansionCollection.Item
      Get
        Return MyBase.Item(index)
      End Get
    End Property

    Public Overrides ReadOnly Property Count As Integer Implements IExpansionCollection.Count
      Get
        Return MyBase.Count
      End Get
    End Property

    ''' <summary>
    ''' Passes this collection as the ICollection to search, so the first match in collection order
    ''' is returned, or Nothing if there is none.
    ''' </summary>
    Public Overloads Function Find(ByVal description As String) As Expansion
      Return Expansion.Find(Me, description)
    End Function

    Public Overloads Function Find(ByVal description As String, ByVal expansionId As String) As Expansion
      Return Expansion.Find(Me, description, expansionId)
    End Function

#End Region

  End Class



End Namespace
