Option Explicit On
Option Infer Off
Option Strict On

Imports System.Text
Imports System.IO
Imports System.Windows.Forms

Namespace Forms
	''' <summary>
	''' Use a standard <see cref="TextWriter"/> to write to a <see cref="TextBox"/>.<para/>
	''' To be used with messaging Listeners, and perhaps others.  Allows code to be developed once,
	''' and have its messaging work for both console and UI.
	''' </summary>
	Public Class TextBoxWriter
		Inherits TextWriter

		Private mTextBox As TextBox

		Public Sub New(ByVal textBox As TextBox)
			If textBox IsNot Nothing Then
				mTextBox = textBox
			Else
				Throw New ArgumentNullException("textBox")
			End If
		End Sub

		Public Overrides ReadOnly Property Encoding As Encoding
			Get
				Return System.Text.Encoding.Default
			End Get
		End Property

		''' <summary>
		''' TextWriter overloads that are not overridden end up here, one character at a time.
		''' </summary>
		Public Overrides Sub Write(value As Char)
			If mTextBox IsNot Nothing Then
				mTextBox.AppendText(value)
			End If
		End Sub

		''' <summary>
		''' Appends the line in one call and always ends it with CrLf, whatever NewLine is set to.
		''' </summary>
		Public Overrides Sub WriteLine(line As String)
			If (mTextBox IsNot Nothing) Then
				mTextBox.AppendText(line + ControlChars.CrLf)
			End If
		End Sub

		''' <summary>
		''' After Close, writes are silently dropped, because every write checks for a missing text
		''' box.
		''' </summary>
		Public Overrides Sub Close()
			mTextBox = Nothing
		End Sub

	End Class

End Namespace
