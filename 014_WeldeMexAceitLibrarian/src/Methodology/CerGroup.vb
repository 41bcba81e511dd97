' Models a group of CERs: a CerBase that owns a child CerCollection, which may contain Cer items
' and further nested groups. Values and PhaseCodes are the deduplicated union of the children's
' values, computed on first read and cached. The group's XML is a cer-group element with its child
' elements nested inside it. SetXml first clears the group, then rebuilds it from the element's
' attributes and its direct cer-group and cer-item children. Under Option Compare Text, the
' element-name comparisons ignore case.
Option Compare Text
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.XPath
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Data
Imports WeldeMex.Aceit.Util.Events
Imports WeldeMex.Aceit.Util.Xml

Namespace Methodology
    <Guid("76C4E02B-A975-45B2-91BD-5ABA2ED8059C")> _
    <ComVisible(True)> _
    Public Class CerGroup
        Inherits CerBase

#Region "New"
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal library As Library)
            MyBase.New(library)
        End Sub
        ''' <summary>
        ''' SetXml runs after MyBase.New, by which point the field initializers have already created
        ''' mCers and its tracker.
        ''' </summary>
        Public Sub New(ByVal library As Library, ByVal xmlString As String)
            MyBase.New(library)
            SetXml(xmlString)
        End Sub
        Public Sub New(ByVal parent As CerBase)
            MyBase.New(parent)
        End Sub
        Public Sub New(ByVal parent As CerBase, ByVal xmlString As String)
            MyBase.New(parent)
            SetXml(xmlString)
        End Sub
        Public Sub New(ByVal parent As CerBase, ByVal description As String, ByVal definitionKeyword As String)
            MyBase.New(parent, description, definitionKeyword)
        End Sub
        ''' <summary>
        ''' The given items are added exactly as supplied; nothing here changes their parent.
        ''' </summary>
        Public Sub New(ByVal parent As CerBase, ByVal description As String, ByVal definitionKeyword As String, _
                       ByVal cers As ICollection)
            MyBase.New(parent, description, definitionKeyword)
            mCers.AddRange(cers)
        End Sub
#End Region

#Region "ICerGroup"
        ''' <summary>
        ''' Collected lazily in child order, skipping children whose Values is Nothing and any code
        ''' Strings.FindCaseInsensitive already finds. The cache is reset only by Clear, and SetXml
        ''' calls Clear.
        ''' </summary>
        Public Overrides ReadOnly Property Values() As StringCollection
            Get
                If mSubjectKeywords Is Nothing Then
                    mSubjectKeywords = New StringCollection
                    For Each cer As CerBase In Cers
                        If Not cer.Values Is Nothing Then
                            For Each subjectCode As String In cer.Values
                                If Strings.FindCaseInsensitive(mSubjectKeywords, subjectCode) < 0 Then
                                    mSubjectKeywords.Add(subjectCode)
                                End If
                            Next
                        End If
                    Next
                End If
                Return mSubjectKeywords
            End Get
        End Property

        ''' <summary>
        ''' Cached union of the children's phase codes, built and reset the same way as Values.
        ''' </summary>
        Public Overrides ReadOnly Property PhaseCodes() As StringCollection
            Get
                If mPhaseCodes Is Nothing Then
                    mPhaseCodes = New StringCollection
                    For Each cer As CerBase In Cers
                        If Not cer.PhaseCodes Is Nothing Then
                            For Each phaseCode As String In cer.PhaseCodes
                                If Strings.FindCaseInsensitive(mPhaseCodes, phaseCode) < 0 Then
                                    mPhaseCodes.Add(phaseCode)
                                End If
                            Next
                        End If
                    Next
                End If
                Return mPhaseCodes
            End Get
        End Property

        Public ReadOnly Property Cers() As CerCollection
            Get
                Return mCers
            End Get
        End Property
#End Region

#Region "ICollectionBinding"
        ''' <summary>
        ''' The group counts as modified when its own tracked properties changed or when the
        ''' aggregates tracker over mCers reports modified items.
        ''' </summary>
        Public Overrides ReadOnly Property IsModified() As Boolean
            Get
                Return (PropertiesTracker.HasModifiedValues OrElse mAggregatesTracker.HasModifiedItems)
            End Get
        End Property

        Protected Overrides ReadOnly Property AggregatesTracker() As AggregatesTracker
            Get
                Return mAggregatesTracker
            End Get
        End Property

#End Region

#Region "Xml"
        ''' <summary>
        ''' Each child's XML goes in raw and unescaped, wrapped in line breaks, in Cers order,
        ''' between the cer-group start and end tags.
        ''' </summary>
        Public Overrides Function GetXml() As String
            Dim buf As New StringWriter
            Dim writer As New XmlTextWriter(buf)
            writer.Formatting = Formatting.Indented
            writer.WriteStartElement("cer-group")
            GetAttributes.Write(writer)
            For Each cer As CerBase In Cers
                writer.WriteRaw(vbCrLf & cer.GetXml & vbCrLf)
            Next
            writer.WriteEndElement()
            Return buf.ToString
        End Function
        ''' <summary>
        ''' Only the outermost cer-group supplies attributes. Nested cer-group and cer-item elements
        ''' become children only when their parent element is a cer-group. Each child is built from
        ''' its own outer XML, so nested groups rebuild themselves recursively.
        ''' </summary>
        Public Overrides Sub SetXml(ByVal xmlString As String)
            Clear()
            Using reader As New ElementReader(xmlString)
                While reader.Read
                    If reader.CurrentElement = "cer-group" AndAlso _
                       reader.ParentElement = String.Empty Then
                        ' It's the starting element
                        SetAttributes(reader.GetAttributes)
                    ElseIf reader.CurrentElement = "cer-group" AndAlso _
                           reader.ParentElement = "cer-group" Then
                        mCers.Add(New CerGroup(Me, reader.ReadOuterXml))
                    ElseIf reader.CurrentElement = "cer-item" AndAlso _
                        reader.ParentElement = "cer-group" Then
                        mCers.Add(New Cer(Me, reader.ReadOuterXml))
                    End If
                End While
            End Using
        End Sub
#End Region

#Region "CerBase"
        ''' <summary>
        ''' Drops both cached unions so they are recomputed from the new children, and empties mCers
        ''' in place so the tracker built on it keeps watching the same collection.
        ''' </summary>
        Protected Overrides Sub Clear()
            MyBase.Clear()
            mPhaseCodes = Nothing
            mSubjectKeywords = Nothing
            mCers.Clear()
        End Sub
#End Region

#Region "Privates"
        Private mCers As New CerCollection
        ''' <summary>
        ''' Declared after mCers because field initializers run in declaration order, so mCers
        ''' already exists when the tracker is constructed over it.
        ''' </summary>
        Private mAggregatesTracker As New AggregatesTracker(Me, AddressOf OnModified, mCers)
        Private mSubjectKeywords As StringCollection
        Private mPhaseCodes As StringCollection
#End Region
    End Class
End Namespace
