#Region " Imports "

Imports System.Collections.Specialized
Imports WeldeMex.Aceit.Util.Exceptions
Imports Exception = System.Exception

#End Region

#Region " SERVICES.UserException "

#Region " SERVICES.LoggedException "

''' <summary>
''' Gathers several problems into one exception so they reach the user together. The text comes
''' either from inner exceptions or from log entries, never from both.
''' </summary>
Public Class LoggedException
	Inherits UserException

#Region " UserException Overrides "

#Region " Constructors "

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(ByVal message As String, ByVal severity As ErrorSeverityEnum)
		MyBase.New(message, severity)
	End Sub

	Public Sub New(ByVal message As String, ByVal innerExceptions As List(Of Exception), _
				   ByVal severity As ErrorSeverityEnum)
		MyBase.New(message, severity)
		' The caller's list is copied, so changing it later does not affect this exception.
		Me.mInnerExceptions = New List(Of Exception)(innerExceptions)
	End Sub

	Public Sub New(ByVal message As String, ByVal innerExceptions() As Exception, _
				   ByVal severity As ErrorSeverityEnum)
		MyBase.New(message, severity)
		' A null or empty array leaves an empty list, so HasInnerExceptions stays false and
		' AddLogEntry still works.
		If (Not (innerExceptions) Is Nothing) AndAlso (innerExceptions.Length > 0) Then
			Me.mInnerExceptions = New List(Of Exception)(innerExceptions)
		Else
			Me.mInnerExceptions = New List(Of Exception)()
		End If
	End Sub

#End Region

#Region " Members "

	Protected mLogEntries As StringCollection
	Protected mInnerExceptions As List(Of Exception)

#End Region

#End Region

#Region " Properties "

	'---- Properties 

	Default Public Overridable ReadOnly Property LogEntry(ByVal index As Integer) As String

		Get
			'****************************************************************
			' Purpose:      Returns a message by index.  Assumes that HasInnerExceptions
			'               has already been set.
			'****************************************************************
			If Me.HasInnerExceptions Then
				' Once inner exceptions exist, their messages replace any log entries.
				' LogEntryCount follows the same rule, so indexes from it match.
				Return Me.mInnerExceptions(index).Message
			ElseIf (Not (Me.mLogEntries) Is Nothing) AndAlso (index >= 0) AndAlso (index < Me.mLogEntries.Count) Then
				Return Me.mLogEntries(index)
			End If
			'-- Shouldnt get here our indexing is horribly messed up
		End Get

	End Property

	Public Overridable ReadOnly Property LogEntryCount() As Integer

		Get
			'****************************************************************
			' Purpose:      Get the number of log entries stored so far
			'****************************************************************
			If Me.HasInnerExceptions Then
				Return Me.mInnerExceptions.Count()
			ElseIf (Not (Me.mLogEntries) Is Nothing) Then
				Return Me.mLogEntries.Count()
			Else
				Return 0
			End If

		End Get

	End Property

	Public ReadOnly Property HasInnerExceptions() As Boolean

		Get
			'****************************************************************
			' Purpose:      Get whether we are actually holding inner exceptions
			'               or log entries
			'****************************************************************
			Return (Not (Me.mInnerExceptions) Is Nothing) AndAlso (Me.mInnerExceptions.Count > 0)
		End Get

	End Property

	Public ReadOnly Property InnerException(ByVal index As Integer) As Exception

		Get
			'****************************************************************
			' Purpose:      Returns an inner exception
			'****************************************************************
			If (Not (Me.mInnerExceptions) Is Nothing) AndAlso (index >= 0) AndAlso (index < Me.mInnerExceptions.Count) Then
				Return Me.mInnerExceptions(index)
			End If
			'-- Shouldnt get here our indexing is horribly messed up
		End Get

	End Property

#End Region

#Region " Methods "

	Public Overridable Sub AddLogEntry(ByVal logEntry As String)
		'****************************************************************
		' Purpose:      Used to add logging information.  This method makes assumptions
		'               about the lifetime of this exception.  It assumes that a derived
		'               class will collect many log entries and then throw this exception
		'               to report them to the user as a list of problems.  The intent is to 
		'               report multiple error messages together rather than one at a time.
		'****************************************************************
		If Not (Me.HasInnerExceptions()) Then
			If (Me.mLogEntries Is Nothing) Then
				mLogEntries = New StringCollection
			End If
			mLogEntries.Add(logEntry)
		Else
			Throw New InvalidOperationException
		End If

	End Sub

	Public Overridable Function GetLogText() As String
		'****************************************************************
		' Purpose:      Gets in our encapsulated log entries as a single long string
		'****************************************************************
		Dim text As String
		For i As Integer = 0 To LogEntryCount - 1
			' A separator goes only between entries. For "a" and "b" the result is "a" & vbCr
			' & "b". With no entries the result is Nothing.
			If (Not (text) Is Nothing) Then
				' Entries are joined with a lone carriage return, not CrLf.
				text &= vbCr
			End If
			text &= LogEntry(i)
		Next

		Return text
	End Function

#End Region


End Class

#End Region

#End Region

Public Class UserCanceledException
	Inherits UserException
	''' <summary>
	''' A cancel with no message is reported at Information severity, not as an error.
	''' </summary>
	Public Sub New()
		MyBase.New(String.Empty, ErrorSeverityEnum.Information)
	End Sub

	Public Sub New(ByVal message As String)
		MyBase.New(message, ErrorSeverityEnum.Information)
	End Sub

	''' <summary>
	''' Lets a caller give a cancel a severity other than Information.
	''' </summary>
	Public Sub New(ByVal message As String, ByVal severity As ErrorSeverityEnum)
		MyBase.New(message, severity)
	End Sub
End Class
