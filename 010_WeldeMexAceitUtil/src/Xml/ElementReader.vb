' Walks XML forward-only through an XmlReader, stopping at each start element and each text node
' while keeping the current and parent element names on a stack. Read drives everything: a start
' element pushes the previous current name, and an end element pops it back, so CurrentElement and
' ParentElement follow the nesting. ReadOuterXml and ReadInnerXml consume a whole element and set
' a flag that the next Read uses to skip one advance and unwind the stack. Dispose closes the
' underlying reader, even one the caller passed in.
Imports System.IO
Imports System.Xml

Namespace Xml
Public Class ElementReader
    Implements IDisposable
#Region " Private Variables "
    Private mXmlReader As XmlReader
    ''' <summary>
    ''' For each open element, holds the name of its parent (Nothing at root level), so popping on
    ''' an end element restores the enclosing name.
    ''' </summary>
    Private mElementStack As New Stack
    Private mCurrentElement As String
    Private mParentElement As String

    ''' <summary>
    ''' Set for a self-closing element, which yields no EndElement node, so the next Read must pop
    ''' for it.
    ''' </summary>
    Private mIsEmptyElement As Boolean
    ''' <summary>
    ''' Set after ReadOuterXml or ReadInnerXml, which already leave the reader on the following
    ''' node.
    ''' </summary>
    Private mHasReadOuterXml As Boolean
    Private mText As String
#End Region

#Region " Constructors "
    ''' <summary>
    ''' An empty or Nothing string leaves the reader Nothing, so Read returns False and NodeType
    ''' reports None.
    ''' </summary>
    Public Sub New(ByVal xmlString As String)
        If xmlString IsNot Nothing AndAlso xmlString.Length > 0 Then
            Dim textReader As New XmlTextReader(New StringReader(xmlString))
            ' Turns off resolution of external resources such as DTDs.
            textReader.XmlResolver = Nothing
            Me.mXmlReader = textReader
        End If
    End Sub

    Public Sub New(ByVal xmlReader As XmlReader)
        Me.mXmlReader = xmlReader
    End Sub
#End Region

#Region " Properities - read only "
    Public ReadOnly Property ParentElement() As String
        Get
            Return Me.mParentElement
        End Get
    End Property

    Public ReadOnly Property CurrentElement() As String
        Get
            Return Me.mCurrentElement
        End Get
    End Property

    Public ReadOnly Property NodeType() As XmlNodeType
        Get
            If Me.mXmlReader IsNot Nothing Then
                Return Me.mXmlReader.NodeType
            End If

            Return XmlNodeType.None
        End Get
    End Property

    Public ReadOnly Property [Namespace]() As String
        Get
            If Me.mXmlReader IsNot Nothing Then
                Return Me.mXmlReader.NamespaceURI
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return Me.mText
        End Get
    End Property
#End Region

#Region " Read Element "
    Public Function Read() As Boolean
        If Me.mXmlReader Is Nothing Then
            Return False
        End If

        Me.mText = Nothing
        ' Both flags are copied and cleared so they affect only this call.
        Dim hasReadOuterXml As Boolean = Me.mHasReadOuterXml
        Dim isEmptyElement As Boolean = Me.mIsEmptyElement

        Me.mHasReadOuterXml = False
        Me.mIsEmptyElement = False

        ' Example: for <a><b/></a>, after b returns with the empty flag set, this call reads the
        ' end of a. It first pops for b, making current a and parent Nothing. It then pops again
        ' for the end tag.
        While hasReadOuterXml OrElse Me.mXmlReader.Read()
            If hasReadOuterXml OrElse isEmptyElement Then
                mCurrentElement = PopElement()
                mParentElement = PeekElement()
            End If

            If Me.mXmlReader.NodeType = XmlNodeType.Element Then
                mParentElement = mCurrentElement
                ' Pushes the previous current name, which becomes the parent of the new element.
                mElementStack.Push(mParentElement)

                mCurrentElement = Me.mXmlReader.Name
                Me.mIsEmptyElement = Me.mXmlReader.IsEmptyElement

                Return True
            Else
                If Me.mXmlReader.NodeType = XmlNodeType.Text Then
                    Me.mText = Me.mXmlReader.Value
                    Return True
                Else
                    If Me.mXmlReader.NodeType = XmlNodeType.EndElement Then
                        mCurrentElement = PopElement()
                        mParentElement = PeekElement()
                    End If
                End If
            End If

            hasReadOuterXml = False
            isEmptyElement = False
        End While

        ' Reached only when the reader runs out of nodes.
        Return False
    End Function
#End Region

#Region " Content Extraction "
    Public Function ReadOuterXml() As String
        If Me.NodeType <> XmlNodeType.Element Then
            Throw New InvalidOperationException()
        End If

        Dim s As String = Me.mXmlReader.ReadOuterXml()
        Me.mHasReadOuterXml = True

        Return s
    End Function


    ''' <summary>
    ''' Unlike ReadOuterXml, this returns Nothing instead of throwing when the reader is not on an
    ''' element.
    ''' </summary>
    Public Function ReadInnerXml() As String
        If Me.NodeType <> XmlNodeType.Element Then
            Return Nothing
        End If

        Dim s As String = Me.mXmlReader.ReadInnerXml()
        Me.mHasReadOuterXml = True

        Return s
    End Function
#End Region

#Region " Attribute Collection "
    Public Function GetAttributes() As AttributesCollection
        ' Attributes are only available while the reader sits on a start element. Otherwise this
        ' returns Nothing.
        If Me.NodeType = XmlNodeType.Element Then
            Return New AttributesCollection(Me.mXmlReader)
        End If

        Return Nothing
    End Function
#End Region

#Region " IDisposable Members "
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Me.mXmlReader IsNot Nothing Then
                Me.mXmlReader.Close()
                Me.mXmlReader = Nothing
            End If
        End If
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Returns Nothing on an empty stack rather than throwing, which happens at root level.
    ''' </summary>
    Private Function PeekElement() As String
        If Me.mElementStack.Count > 0 Then
            Return CStr(Me.mElementStack.Peek())
        End If

        Return Nothing
    End Function

    Private Function PopElement() As String
        If Me.mElementStack.Count > 0 Then
            Return CStr(Me.mElementStack.Pop())
        End If

        Return Nothing
    End Function

#End Region
End Class
End Namespace
