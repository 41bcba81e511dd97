' Holds a WBS document as four collections (expansions, variables, phases and subjects), filling
' them by parsing XML and writing them back out as XML with no signature element. SetXml empties
' the collections and sends each recognized child element to its collection while modification
' tracking is suspended. GetUnsignedXml rebuilds the document from the same collections in a fixed
' order. The collection getters call LoadSource first, so reading one may trigger loading. Option
' Compare Text makes the element-name tests in SetXml case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Xml
Imports WeldeMex.Aceit.Util.Xml
Imports WeldeMex.Aceit.Workspace
Imports WeldeMex.Aceit.Util.Events

Namespace Wbs
    ''' <summary>
    ''' A class representing a wbs data file.
    ''' </summary>
    Partial Public Class WbsFile
        Inherits SignedXmlDataObjectBase

#Region " Private Fields "
        Private mLibrary As Library
        Private mExpansions As ExpansionCollection
        Private mVariables As VariableCollection
        Private mPhases As PhaseCollection
        Private mSubjects As SubjectCollection

        Private mAggregatesTracker As AggregatesTracker
        ''' <summary>
        ''' Set by Copy so the file reports itself modified even though SetXml ran with tracking
        ''' suspended.
        ''' </summary>
        Private mForceModified As Boolean
#End Region

#Region " Constructors "
        Public Sub New(ByVal wbsFile As WbsFile)
            ' The CType gives Nothing a Library type, which selects the two-argument constructor,
            ' so the copy is bound to no library.
            MyClass.New(wbsFile, CType(Nothing, Library))
        End Sub
#End Region

#Region " Public Properties "
        Public ReadOnly Property Library() As Library
            Get
                Return mLibrary
            End Get
        End Property

        Public ReadOnly Property Expansions() As ExpansionCollection
            Get
                ' LoadSource runs before the field is returned, so callers see loaded contents
                ' rather than an empty collection.
                LoadSource()
                Return mExpansions
            End Get
        End Property

        Public ReadOnly Property Variables() As VariableCollection
            Get
                LoadSource()
                Return mVariables
            End Get
        End Property

        Public ReadOnly Property Phases() As PhaseCollection
            Get
                LoadSource()
                Return mPhases
            End Get
        End Property

        Public ReadOnly Property Subjects() As SubjectCollection
            Get
                LoadSource()
                Return mSubjects
            End Get
        End Property

        Public Overrides ReadOnly Property IsModified() As Boolean
            Get
                ' True when either the flag set by Copy is on or the tracker holds a modified
                ' item.
                Return mForceModified OrElse mAggregatesTracker.HasModifiedItems
            End Get
        End Property

        Protected Overrides ReadOnly Property AggregatesTracker() As AggregatesTracker
            Get
                Return mAggregatesTracker
            End Get
        End Property
#End Region

#Region " Public Methods "
        Public Overrides Sub SetXml(ByVal xmlString As String)
            ' Tracking is suspended so that the adds made while parsing do not count as edits; the
            ' Finally block resumes it even if parsing throws.
            SuspendModificationTracking()
            Clear()

            Dim reader As New ElementReader(xmlString)
            Try
                While reader.Read()
                    ' The root matches only when it has no parent. Because each test also checks
                    ' the parent, an element such as "expansion" outside "expansions" falls
                    ' through all branches and is skipped.
                    If reader.CurrentElement = "wbs" AndAlso reader.ParentElement = String.Empty Then
                        'ignore this root node
                    ElseIf reader.CurrentElement = "expansion" AndAlso reader.ParentElement = "expansions" Then
                        ' Expansions and variables are built from their full outer XML and the
                        ' owning Library.
                        mExpansions.Add(New Expansion(Library, reader.ReadOuterXml()))
                    ElseIf reader.CurrentElement = "variable" AndAlso reader.ParentElement = "variables" Then
                        mVariables.Add(New Variable(Library, reader.ReadOuterXml()))
                    ElseIf reader.CurrentElement = "phase" AndAlso reader.ParentElement = "phases" Then
                        ' Phases and subjects keep only the element's attributes, so any child
                        ' content is not carried into the collection.
                        mPhases.Add(reader.GetAttributes())
                    ElseIf reader.CurrentElement = "subject" AndAlso reader.ParentElement = "subjects" Then
                        mSubjects.Add(reader.GetAttributes())
                    ElseIf reader.CurrentElement = "Signature" AndAlso reader.ParentElement = "wbs" Then
                        ' AttachSignature receives the whole document string, not just this
                        ' element.
                        AttachSignature(xmlString)
                        ' Reading the outer XML consumes the Signature subtree, so its child
                        ' elements never reach the branches above.
                        reader.ReadOuterXml()
                    End If
                End While

            Finally
                reader.Dispose()
                ResumeModificationTracking()
            End Try
        End Sub

        Public NotOverridable Overrides Function GetUnsignedXml() As String
            'create a new string writer
            Dim xmlOut As New System.IO.StringWriter()

            'declare a new text writer
            Dim writer As New XmlTextWriter(xmlOut)
            writer.Formatting = Formatting.Indented

            'write out the xml declaration
            writer.WriteRaw("<?xml version=""1.0""?>")

            ' Sections are written in the order expansions, variables, phases, subjects, and a
            ' null or empty collection writes no wrapper element.
            writer.WriteStartElement(("wbs"))

            If (mExpansions IsNot Nothing AndAlso mExpansions.Count > 0) Then
                writer.WriteStartElement("expansions")

                Dim xml As String
                For Each expansion As Expansion In mExpansions
                    xml = expansion.GetXml()
                    If (xml IsNot Nothing AndAlso xml.Length > 0) Then
                        ' WriteRaw inserts the child XML unescaped. An empty result is skipped, so
                        ' an expansion that yields no XML leaves nothing behind.
                        writer.WriteRaw(vbNewLine & xml & vbNewLine)
                    End If
                Next
                writer.WriteEndElement()
            End If

            If (mVariables IsNot Nothing AndAlso mVariables.Count > 0) Then
                writer.WriteStartElement("variables")

                Dim variableXml As String
                For Each variable As Variable In mVariables
                    variableXml = variable.GetXml()
                    If (variableXml IsNot Nothing AndAlso variableXml.Length > 0) Then
                        writer.WriteRaw(vbNewLine & variableXml & vbNewLine)
                    End If
                Next
                writer.WriteEndElement()
            End If


            If (mPhases IsNot Nothing AndAlso mPhases.Count > 0) Then
                writer.WriteStartElement("phases")
                ' The phase collection writes its own entries inside the wrapper opened just
                ' before.
                mPhases.WriteXml(writer)
                writer.WriteEndElement()
            End If

            If (mSubjects IsNot Nothing AndAlso mSubjects.Count > 0) Then
                writer.WriteStartElement("subjects")
                mSubjects.WriteXml(writer)
                writer.WriteEndElement()
            End If

            writer.WriteEndElement()

            Return xmlOut.ToString()

        End Function

        Public Function Clone(ByVal library As Library) As WbsFile
            ' Builds the copy through the constructor that takes a Library, so the clone belongs
            ' to the given library.
            Return New WbsFile(Me, library)
        End Function

        Public Sub Copy(ByVal wbsFile As WbsFile)
            If wbsFile Is Nothing Then
                Return
            End If

            ' Loads the source deeply before its XML is read, so the copy reflects the loaded
            ' contents and not an unloaded state.
            wbsFile.LoadSource(False, True)
            SetXml(wbsFile.GetXml())
            ' Needed because SetXml suspends tracking, which would otherwise leave the copied data
            ' reported as unmodified.
            mForceModified = True 'mark the object as modified

        End Sub

#End Region

#Region " Protected and Private "
        Protected Overrides Function OnLoadingSource(ByVal reloading As Boolean, ByVal deep As Boolean) As Boolean
            ' Ignores the caller's deep value and always passes True to the base.
            Return MyBase.OnLoadingSource(reloading, True)
        End Function

        Private Sub Clear()
            mExpansions.Clear()
            mVariables.Clear()
            mPhases.Clear()
            mSubjects.Clear()
        End Sub

#End Region

    End Class

End Namespace
