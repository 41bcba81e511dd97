Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Xml
	''' <summary>Helper class to make reading and writing XML streams easier.</summary>
	Public Class XmlDatabase

		Public Enum ModeEnum
			Read = 1
			Write = 2
		End Enum

#Region " Constructor / Disposer "

		''' <summary>
		''' Read mode wraps the stream in a reader positioned on the first content element before
		''' the root element is built. Write mode wraps the stream in an indented writer. Any other
		''' mode value throws ArgumentException.
		''' </summary>
		Public Sub New(ByVal stream As Stream, ByVal mode As ModeEnum, ByVal isBuffered As Boolean)
			If stream Is Nothing Then Throw New ArgumentNullException()
			If mode = ModeEnum.Read Then
				mMode = mode
				Dim contentReader As XmlReader, settings As New XmlReaderSettings()
				' Characters outside the XML range are passed through while reading instead of
				' raising an exception.
				settings.CheckCharacters = False
				settings.IgnoreWhitespace = True
				' The StreamReader picks its encoding from a byte order mark when one is present.
				contentReader = XmlReader.Create(New StreamReader(stream, True), settings)
				contentReader.MoveToContent()
				mReader = contentReader
				mRootElement = New XmlDatabaseElement(Me, Nothing, isBuffered)
			ElseIf mode = ModeEnum.Write Then
				mMode = mode
				' Output uses Encoding.Default, whose code page depends on the runtime and the
				' machine.
				Dim textWriter As New XmlTextWriter(stream, Encoding.Default)
				textWriter.Formatting = Formatting.Indented
				mWriter = textWriter
				mRootElement = New XmlDatabaseElement(Me, Nothing, isBuffered)
			Else
				Throw New ArgumentException()
			End If
		End Sub

#End Region

#Region " Attributes "

		Public ReadOnly Property RootElement() As XmlDatabaseElement
			Get
				Return mRootElement
			End Get
		End Property
		Public ReadOnly Property ActiveElement() As XmlDatabaseElement
			Get
				Return mActiveElement
			End Get
		End Property
		Public ReadOnly Property Mode() As ModeEnum
			Get
				Return mMode
			End Get
		End Property
		Friend ReadOnly Property Reader() As XmlReader
			Get
				Return mReader
			End Get
		End Property
		Friend ReadOnly Property Writer() As XmlWriter
			Get
				Return mWriter
			End Get
		End Property

		Private mMode As ModeEnum
		Private mReader As XmlReader = Nothing
		Private mWriter As XmlTextWriter = Nothing
		Private mRootElement As XmlDatabaseElement = Nothing
		Private mActiveElement As XmlDatabaseElement = Nothing
		''' <summary>
		''' Holds the elements entered before the current one. The first push stores Nothing, so
		''' leaving the outermost element sets ActiveElement back to Nothing.
		''' </summary>
		Private mElementStack As New Stack()

#End Region

#Region " Methods "

		Public Sub Close()
			If mMode = ModeEnum.Write Then
				' The loop ends only when ActiveElement becomes Nothing, so each element's Close
				' must lead to LeaveElement or this call never returns.
				Do Until mActiveElement Is Nothing
					mActiveElement.Close()
				Loop
				mWriter.Close()
			ElseIf mMode = ModeEnum.Read Then
				mReader.Close()
			End If
		End Sub

		Friend Sub EnterElement(ByVal element As XmlDatabaseElement)
			mElementStack.Push(mActiveElement)
			mActiveElement = element
		End Sub
		Friend Sub LeaveElement()
			' Popping an empty stack throws InvalidOperationException, so LeaveElement calls must
			' match EnterElement calls one for one.
			mActiveElement = CType(mElementStack.Pop(), XmlDatabaseElement)
		End Sub
		Friend Function IsInElement(ByVal element As XmlDatabaseElement) As Boolean
			' True for the current element or any enclosing element still on the stack.
			Return mActiveElement Is element OrElse mElementStack.Contains(element)
		End Function

#End Region

	End Class
End Namespace
