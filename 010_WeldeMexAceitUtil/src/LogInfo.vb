' Tracks one log file by path, caching its text and a state that records whether the file was
' found or read. Setting Name, Text or State resyncs the state with the disk, and setting State
' can itself read or delete the file. Shared helpers read and delete log files and copy a file's
' contents into a Log as a titled block.
Option Compare Text

Imports System
Imports System.IO

Public Class LogInfo

#Region "Shared Methods"

   ''' <summary>
   ''' A missing or unreadable file gives an empty array, never Nothing, whereas Read below gives
   ''' Nothing in the same cases.
   ''' </summary>
   Public Shared Function ReadLines(ByVal logFile As String) As String()
      Try
         If IO.File.Exists(logFile) Then
            Return IO.File.ReadAllLines(logFile)
         End If
      Catch
      End Try
      Return New String() {}
   End Function

   Public Shared Function Read(ByVal logFile As String) As String
      Try
         If IO.File.Exists(logFile) Then
            Return IO.File.ReadAllText(logFile)
         End If
      Catch
      End Try
      Return Nothing
   End Function

   ''' <summary>
   ''' Keeps going after a failure so every listed file gets its attempt; returns True only when
   ''' none of them remains on disk afterwards, and True for an empty list.
   ''' </summary>
   Public Shared Function Delete(ByVal ParamArray logFiles() As String) As Boolean
      Dim failed As Boolean = False
      For Each logFile As String In logFiles
         Try
            If IO.File.Exists(logFile) Then
               IO.File.Delete(logFile)
            End If
            If IO.File.Exists(logFile) Then
               failed = True
            End If
         Catch e As Exception
            failed = True
         End Try
      Next
      Return Not failed
   End Function

   Public Shared Sub Delete(ByVal ParamArray logs() As LogInfo)
      For Each logItem As LogInfo In logs
         logItem.Delete()
      Next
   End Sub

   Public Shared Sub Write(ByVal log As Log, ByVal logFile As String)
      Dim lg As New LogInfo(logFile)
      lg.Write(log)
   End Sub

   Public Shared Sub Write(ByVal log As Log, ByVal title As String, ByVal text As String)
      ' Empty or Nothing text adds nothing; otherwise the block is two blank lines, the title, a
      ' dashed rule, the text, and another rule.
      If text <> String.Empty Then
         log.Append(String.Empty)
         log.Append(String.Empty)
         log.Append(title)
         log.Append("----------------------------------")
         log.Append(text)
         log.Append("----------------------------------")
      End If
   End Sub

#End Region

#Region "Nested types"

   Public Enum StateEnum
      NotFound = -1 ' Means the log file was not found.
      Unknown = 0 ' Log file not examined.
      Exists 'Log file was found.
      Read 'Log file was found and content read in.
   End Enum

#End Region

#Region " Variables "

   Private mName As String
   Private mText As String
   Private mState As StateEnum = StateEnum.Unknown

#End Region

#Region " Constructors "

   Public Sub New(ByVal name As String)
      MyClass.Name = name
   End Sub

   Public Sub New(ByVal name As String, ByVal state As StateEnum)
      MyClass.Name = name
      MyClass.State = state
   End Sub

   Public Sub New(ByVal name As String, ByVal text As String)
      MyClass.Name = name
      MyClass.Text = text
      ' Nonempty text marks the instance as Read without touching the disk; otherwise the state
      ' comes from whether the file exists.
      mState = IIf(HasText, StateEnum.Read, IIf(Exists, StateEnum.Exists, StateEnum.NotFound))
   End Sub

#End Region

#Region "Properties and methods"

   Public Property Name() As String
      Get
         Return mName
      End Get
      Set(ByVal value As String)
         mName = value
         mText = Nothing
         mState = IIf(Exists, StateEnum.Exists, StateEnum.NotFound)
      End Set
   End Property

   Public Property Text() As String
      Get
         Return mText
      End Get
      Set(ByVal value As String)
         mText = value
         ' An empty or Nothing value leaves the state as it was, so clearing the text on a Read
         ' instance keeps it Read.
         mState = IIf(HasText, StateEnum.Read, mState)
      End Set
   End Property

   Public Property State() As StateEnum
      Get
         Return mState
      End Get

      Set(ByVal value As StateEnum)
         ' Don't allow invalid state values to be set.
         If value = StateEnum.Unknown OrElse Not System.Enum.IsDefined(GetType(StateEnum), value) Then
            mState = StateEnum.Unknown
            Return
         End If

         If value = StateEnum.Read Then
            mState = IIf(Read, StateEnum.Read, IIf(Exists, StateEnum.Exists, StateEnum.NotFound))
            Return
         End If

         If value = StateEnum.NotFound Then
            mState = IIf(Delete, StateEnum.NotFound, StateEnum.Exists)
            Return
         End If

         If value = StateEnum.Exists Then
            If mState = StateEnum.Read Then
               Text = Nothing
            End If
            mState = IIf(Exists, StateEnum.Exists, StateEnum.NotFound)
         End If
      End Set
   End Property

   Public ReadOnly Property HasText() As Boolean
      Get
         Return mText <> String.Empty
      End Get
   End Property

   Public ReadOnly Property Exists() As Boolean
      Get
         Return File.Exists(mName)
      End Get
   End Property

''' <summary>
''' Reads the file afresh instead of using mText; a negative index counts from the end, so -1 on a
''' five-line file returns the line at index 4, and any index outside -5 to 4 yields Nothing.
''' </summary>
Public Function GetLine(ByVal index As Integer) As String
Dim lines As String() = ReadLines(mName)
If lines IsNot Nothing Then
	Dim notFound As String = Nothing
	If index >= 0 AndAlso index < lines.Length Then
		Return lines(index)
	ElseIf index < 0 AndAlso lines.Length + index >= 0 Then
		Return lines(lines.Length + index)
	ElseIf notFound <> String.Empty Then
		Return notFound
	End If
End If
End Function

Public Function Read() As Boolean
      ' Binds to the shared Read(String) overload; an empty file leaves HasText False, so this
      ' returns False and the state stays unchanged.
      Text = Read(mName)
      Return HasText
   End Function

   Public Function Delete() As Boolean
      mText = Nothing
      mState = IIf(Delete(mName), StateEnum.NotFound, StateEnum.Exists)
      Return mState = StateEnum.NotFound
   End Function

   ' Be adding if statement, we can have log class 
' handle multiple calls to write the same lo
   Public Sub Write(ByVal log As Log)
' AndAlso binds tighter than OrElse, so the file is read only when no text is cached; the file
' path serves as the block title.
If Me.HasText OrElse Me.Exists AndAlso Me.Read Then
         Write(log, mName, mText)
      End If
End Sub

#End Region

#Region "Clone methods"

   Public Function Clone() As LogInfo
      Return Clone(StateEnum.Unknown)
   End Function

   Public Function Clone(ByVal state As StateEnum) As LogInfo
      ' Unknown, or Read with cached text, copies the name and text without touching the disk; any
      ' other state goes through the copy's State setter, so cloning with NotFound deletes the
      ' file.
      If state = StateEnum.Unknown OrElse state = StateEnum.Read AndAlso HasText Then
         Return New LogInfo(mName, mText)
      End If
      Return New LogInfo(mName, state)
   End Function

#End Region

End Class
