Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace Legacy
   ''' <summary>
   ''' Refreshes the ".wrt" write file for one ".cdb" database by running dbwrite.exe. Every name it
   ''' is constructed with is recorded.
   ''' </summary>
   Public Class WriteFile

#Region " Win API "
      ' Declare the APIs used for Database Access
      <DllImport("kernel32.dll", SetLastError:=True)> _
      Private Shared Function GetPrivateProfileString( _
               ByVal lpAppName As String, _
               ByVal lpKeyName As String, _
               ByVal lpDefault As String, _
               ByVal lpReturnedString As StringBuilder, _
               ByVal nSize As Integer, _
               ByVal lpFileName As String) As Integer
      End Function
#End Region

#Region " Class Variables "
      Private mFileName As String = Nothing
      ''' <summary>
      ''' Shared across all instances and only ever added to, duplicates included.
      ''' </summary>
      Private Shared mFileNames As New List(Of String)
#End Region

#Region " Shared Methods"
      Public Shared Function GetWriteFileNames() As List(Of String)
         ' Returns a copy so callers cannot alter the shared list.
         Return New List(Of String)(mFileNames)
      End Function
#End Region

#Region " Constructs "
      Public Sub New(ByVal writeFileName As String)
         MyClass.mFileName = writeFileName
         mFileNames.Add(writeFileName)
         Me.Update()
      End Sub
      ''' <summary>
      ''' The chained constructor already runs Update with defaults, so Update runs a second time
      ''' here with the given timeout.
      ''' </summary>
      Public Sub New(ByVal writeFileName As String, ByVal timeOut As Double)
         Me.new(writeFileName)
         Me.Update(timeOut)
      End Sub
      Public Sub New(ByVal writeFileName As String, ByVal forceCreation As Boolean)
         Me.new(writeFileName)
         Me.Update(forceCreation)
      End Sub
      Public Sub New(ByVal writeFileName As String, ByVal timeOut As Double, ByVal forceCreation As Boolean)
         Me.new(writeFileName)
         Me.Update(timeOut, forceCreation)
      End Sub
#End Region

#Region " Public Properties "

      Public ReadOnly Property FileName() As String
         Get
            Return mFileName
         End Get
      End Property

#End Region

#Region " Public Methods "

      Public Function Update() As Boolean
         Return Me.Update(False)
      End Function

      Public Function Update(ByVal forceCreation As Boolean) As Boolean
         ' The default timeout is 10 seconds.
         Return Me.Update(10, forceCreation)
      End Function

      Public Function Update(ByVal timeOut As Double) As Boolean
         Return Me.Update(timeOut, False)
      End Function

      Public Function Update(ByVal timeOut As Double, ByVal forceCreation As Boolean) As Boolean
         ' Any exception, including a failed launch, returns False.
         Try
            Dim databasePath As String = Util.Environment.FileLocations.Path(Util.Environment.FileLocationEnum.Database)
            Dim writeFilePath As String = Util.Environment.FileLocations.Path(Util.Environment.FileLocationEnum.WriteFile)
            ' For FileName "costs" this gives "costs.wrt" in the write-file folder and "costs.cdb"
            ' in the database folder.
            Dim writeFile As String = Strings.AutoJoin(Path.DirectorySeparatorChar, writeFilePath, FileName & ".wrt")
            Dim databaseFile As String = Strings.AutoJoin(Path.DirectorySeparatorChar, databasePath, FileName & ".cdb")
            Dim databases As String = Strings.AutoJoin(Path.DirectorySeparatorChar, databasePath, "Databases.ini")

            ' With no database file, nothing is run and False is returned.
            If File.Exists(databaseFile) Then
               ' Remove any existing write file if the 
               '  date of the write file doles not match
               '  the time the database was installed.
               If File.Exists(writeFile) Then

                  Dim keepWriteFile As Boolean = False
                  If Not forceCreation Then
                     Dim creationTime As New System.Text.StringBuilder(255)
                     ' An empty or unparseable InstallDateTime makes DateTime.Parse throw. That
                     ' lands in the catch and returns False.
                     GetPrivateProfileString("Installation", "InstallDateTime", "", creationTime, creationTime.Capacity, databases)
                     Dim installDateTime = DateTime.Parse(creationTime.ToString)
                     If DateDiff("s", IO.File.GetCreationTime(writeFile), installDateTime) < 0 Then
                        keepWriteFile = True
                     End If
                  End If

                  If Not keepWriteFile Then
                     ' Clears read-only and other attributes so the delete cannot fail on them.
                     File.SetAttributes(writeFile, FileAttributes.Normal)
                     File.Delete(writeFile)
                  End If

               End If

               ' Check if the write update didn't happen or was successful
               If File.Exists(writeFile) Then
                  ' An existing write file counts as success without running dbwrite.exe.
                  Return True
               End If

               ' Make sure the user has rights to run the write file application.
               Dim writeApplicationPath As String = Strings.AutoJoin(Path.DirectorySeparatorChar, Util.Environment.FileLocations.Path(Util.Environment.FileLocationEnum.AppRoot), "dbwrite.exe")
					If Files.CheckFileAccess(writeApplicationPath, System.Security.Permissions.FileIOPermissionAccess.Read) Then
                  ' Make sure all of the directories in the write file path exist.
                  If Not Directory.Exists(writeFilePath) Then
                     Directory.CreateDirectory(writeFilePath)
                  End If
                  If Directory.Exists(writeFilePath) Then
                     ' Call the dbwrite.exe to update the write file.
                     Dim commandArguments As String = "-c -y -q " & Chr(34) & databaseFile & Chr(34) & " " & Chr(34) & writeFile & Chr(34)
                     Dim startInfo As New ProcessStartInfo(writeApplicationPath, commandArguments)
                     startInfo.WindowStyle = ProcessWindowStyle.Hidden ' hide the display 
                     ' Only the process handle is released here. dbwrite.exe keeps running and its
                     ' exit is not awaited, so the loop below polls for its output.
                     Using writeProcess As Process = Process.Start(startInfo)
                     End Using

						' Make our best efforts to continue processing when the write file has been created.
						Dim startTime As Date = Now
                     Dim elapsedSeconds As Double = 0

                     ' Loop until the write file is created or the time out is reached.
                     ' NOTE: If the timeOut is <= 0 then loop until created
                     Do Until timeOut > 0 AndAlso elapsedSeconds > timeOut
                        ' Determine if the write file exists.
                        elapsedSeconds = (Now - startTime).TotalSeconds
                        If File.Exists(writeFile) Then
                           ' Set the created date of the write file to match the current date so 
									' future calls to this function with out the force flag set will not 
									' delete the update write file.
									File.SetCreationTime(writeFile, Now)
                           Exit Do
                        End If
                     Loop

                     If timeOut > 0 AndAlso elapsedSeconds > timeOut Then
                        Return False
                     Else
                        Return True
                     End If
                  End If
               End If
            End If
         Catch
            ' Do nothing, simply fall through to the failure result ...
         End Try

         Return False
      End Function

#End Region

   End Class

End Namespace
