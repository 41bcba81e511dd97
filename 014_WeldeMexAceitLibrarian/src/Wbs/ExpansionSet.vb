' Holds a set of expansions that is read from and written to an "expansions" XML document, with
' its contents loaded lazily from the underlying source. Reading Expansions triggers LoadSource
' before the collection is handed out. SetXml rebuilds the collection from child "expansion"
' elements, and GetUnsignedXml writes them back out. IsModified combines a forced flag set by Copy
' with the property and aggregate trackers. Option Compare Text makes the element-name checks in
' SetXml ignore case.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.Xml
Imports WeldeMex.Aceit.Workspace

Namespace Wbs

    <Guid("B2E7AB8B-2810-4548-9011-99B846CADC8F"), ComVisible(True)> _
    Partial Public Class ExpansionSet
        Inherits Workspace.SignedXmlDataObjectBase
        Implements IExpansionSet
        Implements ISourceEvents

#Region "Member Variables"

        Private mLibrary As Library

        Private mIsSystem As Boolean

        Private mId As String

        Private mExpansions As ExpansionCollection

        Protected mPropertiesTracker As Util.Events.PropertiesTracker

        Protected mAggregatesTracker As Util.Events.AggregatesTracker

#End Region

#Region "Constructors"

        Public Sub New(ByVal original As ExpansionSet)
            ' Passes Nothing as the target library; Clone uses the same two-argument constructor
            ' but supplies a library.
            MyClass.New(original, Nothing)
        End Sub

#End Region

#Region "IDataSet Implementation"

        Public ReadOnly Property Library() As Library
            Get
                Return mLibrary
            End Get
        End Property

        Public ReadOnly Property IsSystem() As Boolean
            Get
                Return mIsSystem
            End Get
        End Property

#End Region

#Region "ISourceTracker Implementation"

        Public Event Reloading As ISourceEvents.ReloadingEventHandler Implements ISourceEvents.Reloading

        Public Overrides Property Source() As SourceBase
            Get
                Return MyBase.Source
            End Get
            Set(ByVal Value As SourceBase)
                MyBase.Source = Value
            End Set
        End Property

#End Region

#Region "IExpansionSet Implementation"

        Shadows Property Id() As String Implements IExpansionSet.Id
            Get
                Return mId
            End Get
            Set(ByVal value As String)
                ' The value is handed to the properties tracker instead of being written to mId
                ' here; IsModified consults that tracker's HasModifiedValues.
                mPropertiesTracker.SetValue(mId, value)
            End Set
        End Property

        ReadOnly Property Expansions() As ExpansionCollection Implements IExpansionSet.Expansions
            Get
                ' Loads the source first, so the first access returns a filled collection rather
                ' than an empty one.
                LoadSource()
                Return mExpansions
            End Get
        End Property

#End Region

#Region "IPropertiesTracker Implementation"

        Public Overrides ReadOnly Property IsModified() As Boolean Implements IExpansionSet.IsModified
            Get
                ' mForceModified is needed because Copy fills the set through SetXml, which
                ' suspends tracking, so neither tracker would otherwise report the copied content.
                Return mForceModified OrElse mPropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems
            End Get
        End Property

        Protected Overrides ReadOnly Property PropertiesTracker() As Util.Events.PropertiesTracker
            Get
                Return mPropertiesTracker
            End Get
        End Property

        Protected Overrides ReadOnly Property AggregatesTracker() As Util.Events.AggregatesTracker
            Get
                Return mAggregatesTracker
            End Get
        End Property

#End Region

#Region "IXmlSerializableEx Implementation"

        Public Overrides Function GetUnsignedXml() As String
            Dim buffer As New System.IO.StringWriter()
            Dim writer As New XmlTextWriter(buffer)
            writer.Formatting = Formatting.Indented
            ' The declaration and each expansion's XML are written raw, without escaping. Null or
            ' empty expansion XML is skipped, so an empty set produces only the root element.
            writer.WriteRaw("<?xml version=""1.0""?>")
            writer.WriteStartElement("expansions")
            If (Not mExpansions Is Nothing AndAlso mExpansions.Count > 0) Then
                For Each item As Expansion In mExpansions
                    Dim expansionXml As String = item.GetXml()
                    If Not expansionXml Is Nothing AndAlso expansionXml.Length > 0 Then
                        writer.WriteRaw(ControlChars.NewLine + expansionXml + ControlChars.NewLine)
                    End If
                Next
            End If
            writer.WriteEndElement()
            Return buffer.ToString()
        End Function

        Public Overrides Sub SetXml(ByVal xmlString As String)
            ' Suspending before Clear keeps the clearing and re-adding from counting as edits. The
            ' Finally block resumes tracking even if parsing throws, leaving whatever expansions
            ' were added before the failure.
            SuspendModificationTracking()
            Clear()
            Dim reader As New Util.Xml.ElementReader(xmlString)
            Try
                While reader.Read()
                    ' Only "expansion" elements whose parent is "expansions" are taken, so
                    ' elements of that name elsewhere in the document are ignored.
                    If reader.CurrentElement = "expansion" AndAlso _
                       reader.ParentElement = "expansions" Then
                        ' The whole element, tags included, is passed with this set as the owner
                        ' of the new Expansion.
                        mExpansions.Add(New Expansion(Me, reader.ReadOuterXml()))
                    End If
                End While
            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
                MyBase.ResumeModificationTracking()
            End Try
        End Sub

#End Region

#Region "Methods"

        Public Overloads Function Clone(ByVal targetLibrary As Library) As ExpansionSet
            Return New ExpansionSet(Me, targetLibrary)
        End Function

        Private mForceModified As Boolean
        Public Sub Copy(ByVal original As ExpansionSet)
            If (Not original Is Nothing) Then
                mIsSystem = original.IsSystem
                mId = original.Id
                ' Forces a deep load of the original so that its GetXml includes its expansions;
                ' GetUnsignedXml reads mExpansions without loading anything itself.
                original.LoadSource(False, True)
                SetXml(original.GetXml)
                mForceModified = True
            End If
        End Sub

#End Region

#Region "Low Level Methods"

        Protected Overrides Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
            ' Always requests a deep load, whatever the caller asked for.
            Return MyBase.OnLoadingSource(reloading, True)
        End Function

        Private Sub Clear()
            mExpansions.Clear()
        End Sub

#End Region

    End Class

End Namespace
