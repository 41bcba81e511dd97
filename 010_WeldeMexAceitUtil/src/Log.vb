Option Compare Text

Imports System
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml

''' <summary>
''' Collects log entries in List and echoes them according to Mode. None turns everything off,
''' including collection.
''' </summary>
Public Class Log

#Region "Class Variables"
   ''' <summary>
   ''' Debug and List both only collect entries into List; nothing is echoed.
   ''' </summary>
   Private _Mode As ModeEnum = ModeEnum.Debug
   Private _LogName As String = Nothing
   Private _LogPath As String = Nothing
   Private _IndentLevel As Integer = 0
   Private _List As New List(Of String)
#End Region

#Region "Properties and methods"
   Public Enum ModeEnum
      None = -1
      Debug
      MsgBox
      Console
      File
      List
   End Enum

   Public Property Mode() As ModeEnum
      Get
         Return _Mode
      End Get

      Set(ByVal value As ModeEnum)
         _Mode = value
      End Set
   End Property

   Public Property LogName() As String
      Get
         Return _LogName
      End Get

      Set(ByVal value As String)
         _LogName = value
      End Set
   End Property

   Public Property LogPath() As String
      Get
         Return _LogPath
      End Get

      Set(ByVal value As String)
         _LogPath = value
      End Set
   End Property

   Public Property IndentLevel() As Integer
      Get
         Return _IndentLevel
      End Get

      Set(ByVal value As Integer)
         _IndentLevel = value
      End Set
   End Property

   Public Property List() As List(Of String)
      Get
         Return _List
      End Get

      Set(ByVal value As List(Of String))
         _List = value
      End Set
   End Property

#Region "Constructors"

   Public Sub New()
      MyClass.New(ModeEnum.Debug)
   End Sub

   Public Sub New(ByVal mode As ModeEnum)
      ' Defaults the log folder to the user's desktop.
      Me.New(mode, System.Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop))
   End Sub

   Public Sub New(ByVal mode As ModeEnum, ByVal path As String)
      Me.Mode = mode
      Me.LogPath = path
   End Sub

   Public Sub New(ByVal path As String, ByVal name As String)
      Me.New(ModeEnum.File, path)
      Me.LogName = name
   End Sub

#End Region

   ' Will return log path and name if FILE mode with a log name set else return nothing
   Public ReadOnly Property LogFile() As String
      Get
         If Me.Mode = ModeEnum.File AndAlso Not String.IsNullOrEmpty(Me.LogName) Then
            ' Combined as path then name, so "C:\Logs" and "run.log" give "C:\Logs\run.log".
            Return Path.Combine(Me.LogPath, Me.LogName)
         End If
         Return Nothing
      End Get
   End Property

   Public Sub Indent()
      Me.IndentLevel += 1
   End Sub

   Public Sub Unindent()
      If Me.IndentLevel > 0 Then
         Me.IndentLevel -= 1
      End If
   End Sub

   ''' <summary>
   ''' Finally restores the level even if Append throws, so the net indent is unchanged.
   ''' </summary>
   Public Sub AppendIndented(format As String, ParamArray args() As Object)
      If Not Mode = ModeEnum.None Then
         Try
            Me.Indent()
            Me.Append(format, args)
         Catch ex As Exception
         Finally
            Me.Unindent()
         End Try
      End If
   End Sub


   ''' <summary>
   ''' A call with a single string binds to Append(text) instead, so braces in it are not treated
   ''' as format items.
   ''' </summary>
   Public Sub Append(format As String, ParamArray args() As Object)
      If Not Mode = ModeEnum.None Then
         Try
            Me.Append(String.Format(format, args))
         Catch ex As Exception
            'Assume formatting failed
            List.Add(ex.ToString)
            ' The exception text was already added to List without indentation. It is echoed
            ' here per Mode, and errors writing it to the file are swallowed.
            If Mode = ModeEnum.MsgBox Then
               MsgBox(ex.ToString)
            ElseIf Mode = ModeEnum.Console Then
               Console.WriteLine(ex.ToString)
            ElseIf Mode = ModeEnum.File Then
               Try
                  Dim logFileName As String = Me.LogFile
                  If logFileName <> String.Empty Then
                     File.AppendAllText(logFileName, ex.ToString() & vbCrLf)
                  End If
               Catch ex2 As Exception
               End Try
            End If
         End Try
      End If
   End Sub

   Public Sub Append(text As String)
      If mode = ModeEnum.None Then
         Return
      End If

      ' Save all logEntry added
      Dim indentedText As String = New String(" "c, (IndentLevel * 4)) & text
      ' Entries are stored with four spaces per indent level, so level 2 adds eight spaces.
      List.Add(indentedText)

      Select Case Mode
         ' When mode is set to MsgBox then display the log text in a message box
         Case ModeEnum.MsgBox
            ' The message box shows the text without indentation.
            MsgBox(text)

         ' If mode is set to Console then output logEntry to the System Console out stream.  (Like DOS Prompt)
         Case ModeEnum.Console
            Console.WriteLine(indentedText)

         ' If mode is set to File then append the text to the log file.
         Case ModeEnum.File
            Dim logFileName As String = Me.LogFile
            If logFileName <> String.Empty Then
               ' AppendAllText opens the file for each entry and creates it when missing.
               File.AppendAllText(logFileName, indentedText & vbCrLf)
            End If

         ' Otherwise, do nothing and just save the log.  
         '   (enable the calling application to decide how and when to flush the log) 
         Case Else
      End Select

   End Sub

#End Region

End Class
