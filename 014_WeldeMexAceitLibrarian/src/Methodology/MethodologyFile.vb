' Reads and writes a methodology document as XML: cer items and cer groups under a cers element,
' plus an optional signature. SetXml rebuilds the collection with modification tracking suspended.
' GetUnsignedXml writes the collection back and then resets the aggregates tracker, so serializing
' counts as saving. IsModified combines that tracker with a forced flag that Copy sets. Option
' Compare Text makes the element-name comparisons below case-insensitive.
Option Compare Text

Imports WeldeMex.Aceit.Util.Xml

Namespace Methodology

    Partial Public Class MethodologyFile
        Inherits WeldeMex.Aceit.Workspace.SignedXmlDataObjectBase

#Region "Members"

        Private mLibrary As Library
        Private mAggregatesTracker As WeldeMex.Aceit.Util.Events.AggregatesTracker
        ''' <summary>
        ''' When True, IsModified reports True even after GetUnsignedXml has reset the tracker.
        ''' </summary>
        Private mForceModified As Boolean

#End Region ' Members

#Region "Constructors"

        Public Sub New(MethodologyFile As MethodologyFile)
            Me.New(MethodologyFile, Nothing)
        End Sub

#End Region ' Constructors

#Region "Properties"

        Public ReadOnly Property Library() As Library
            Get
                Return mLibrary
            End Get
        End Property

        Public ReadOnly Property Cers As CerCollection
            Get
                ' Makes sure the source is loaded, without forcing a reload, before the collection
                ' is handed out.
                LoadSource(False, True)
                Return mCers
            End Get
        End Property

        Public Overrides ReadOnly Property IsModified As Boolean
            Get
                Return mForceModified OrElse mAggregatesTracker.HasModifiedItems
            End Get
        End Property

#End Region ' Properties

#Region "Functions"

        Public Overrides Sub SetXml(xmlString As String)
            ' Clearing and re-adding items is not recorded as edits. The Finally block resumes
            ' tracking even if parsing throws.
            SuspendModificationTracking()
            Clear()
            Dim xmlReader As ElementReader = Nothing
            xmlReader = New ElementReader(xmlString)
            Try
                While xmlReader.Read
                    ' Only direct children of cers are taken, and each item is built from its own
                    ' outer XML.
                    If xmlReader.CurrentElement = "cer-item" AndAlso xmlReader.ParentElement = "cers" Then
                        mCers.Add(New Cer(mLibrary, xmlReader.ReadOuterXml))
                    ElseIf xmlReader.CurrentElement = "cer-group" AndAlso xmlReader.ParentElement = "cers" Then
                        mCers.Add(New CerGroup(mLibrary, xmlReader.ReadOuterXml))
                    ElseIf xmlReader.CurrentElement = "Signature" AndAlso xmlReader.ParentElement = "methodology" Then
                        ' The signature is taken from the whole document string, not from this
                        ' element alone. Reading the element's outer XML then moves the reader
                        ' past it.
                        AttachSignature(xmlString)
                        xmlReader.ReadOuterXml()
                    End If
                End While
            Finally
                xmlReader?.Dispose()
                ResumeModificationTracking()
            End Try
        End Sub

        Public NotOverridable Overrides Function GetUnsignedXml() As String
            Dim wr As New System.IO.StringWriter
            Dim xmlWriter As New System.Xml.XmlTextWriter(wr)
            xmlWriter.Formatting = System.Xml.Formatting.Indented

            xmlWriter.WriteRaw("<?xml version=""1.0""?>")
            xmlWriter.WriteStartElement("methodology")

            Dim xmlString As String

            ' With no cers, the output is just an empty methodology element.
            If mCers IsNot Nothing AndAlso mCers.Count > 0 Then
                xmlWriter.WriteStartElement("cers")
                For Each child In mCers
                    xmlString = child.GetXml
                    ' A child that yields Nothing or an empty string is skipped, so cers can be
                    ' written with no content.
                    If xmlString IsNot Nothing AndAlso xmlString.Length > 0 Then xmlWriter.WriteRaw(vbCrLf & xmlString & vbCrLf)
                Next
                xmlWriter.WriteEndElement()
            End If
            xmlWriter.WriteEndElement() ' Methodology

            ' After this, IsModified is False unless mForceModified is set.
            mAggregatesTracker.Reset()
            Return wr.ToString

        End Function

        Public Function Clone(library As Library) As MethodologyFile
            Return New MethodologyFile(Me, library)
        End Function

        Public Sub Copy(methodologyFile As MethodologyFile)
            If methodologyFile IsNot Nothing Then
                methodologyFile.LoadSource(False, True)
                ' Reading the source's XML resets its tracker, so its modified state is kept.
                Dim sourceModified As Boolean = methodologyFile.IsModified
                SetXml(methodologyFile.GetXml)
                If sourceModified Then methodologyFile.mForceModified = True
                ' The target is always marked modified, because SetXml ran with tracking suspended
                ' and so recorded no edits.
                mForceModified = True
            End If
        End Sub

        Protected Overrides Function OnLoadingSource(reloading As Boolean, deep As Boolean) As Boolean
            ' The load is always deep, whatever depth the caller asked for.
            Return MyBase.OnLoadingSource(reloading, True)
        End Function

        Private Sub Clear()

            mCers.Clear()

        End Sub

#End Region ' Functions

        Protected Overrides ReadOnly Property AggregatesTracker As Util.Events.AggregatesTracker
            Get
                Return mAggregatesTracker
            End Get
        End Property

    End Class

End Namespace
