' A COM-visible legacy environment helper that implements IEnvironment. It shows license
' agreements and splash images, resolves file locations, checks that a license of a suitable group
' is present, installs per-user seed files and creates folders. Most public methods catch their
' own exceptions and report failure through a False, empty or Nothing result, or by displaying the
' error. CheckMinimumRequirements ties the pieces together: it maps an application id to license
' groups, validates the license, and for the Ace id also probes the session, library and template
' folders for write access. Text comparison mode makes the string equality tests here
' case-insensitive.
Option Compare Text

Imports System.Collections.Generic
Imports System.IO

Imports WeldeMex.Aceit.Licenser

Namespace Legacy
	<System.Runtime.InteropServices.ComVisible(True)> <System.Runtime.InteropServices.Guid("783E70B1-E8D4-4BB8-9B3C-4F359D55C5EC")> <System.Runtime.InteropServices.ProgId("AceitUtil81.LegacyEnvironment")> _
	Public Class Environment
		Implements IEnvironment

#Region "Constructors and finalizers"

      ''' <summary>
      ''' Shared constructor runs once before the class is first used, so every method sees a
      ''' non-empty application title; a title already set elsewhere is kept.
      ''' </summary>
      Shared Sub New()
         If Util.Environment.Application.Title = String.Empty Then
            Util.Environment.Application.Title = "ACEIT" ' TEMP: It is important for this to be set until the FoseModule can be updated.
         End If
      End Sub

#End Region

#Region "Properties and methods"

#Region "Inherited Implementations"

      Public Sub DisplayLicenseAgreement(ByVal licenseString As String) Implements IEnvironment.DisplayLicenseAgreement
         Try
            ' Errors from building or showing the agreement are displayed to the user instead of
            ' propagating to the caller.
            Dim userLicense As New License(licenseString, True)
            If userLicense IsNot Nothing Then
               userLicense.DisplayAgreement
            End If
         Catch ex As Exception
            Util.Exceptions.Exception.Display(ex)
         End Try
      End Sub

      Public Function DisplaySplash(ByVal imageName As String, Optional ByVal imagePath As String = "", Optional ByVal durationInSeconds As Single = 3) As Boolean Implements IEnvironment.DisplaySplash
         Try
				' CInt rounds the duration to the nearest whole second using banker's rounding, so
				' 2.5 becomes 2 and 3.7 becomes 4; any exception turns into a False result.
				Util.Drawing.Images.ShowSplash(Files.JoinNameAndPath(imagePath, imageName), CInt(durationInSeconds), True)
            Return True
         Catch
            Return False
         End Try
      End Function

      Public Function GetFileLocation(ByVal location As Util.Environment.FileLocationEnum, Optional ByVal showKeystones As Boolean = False, Optional ByVal aceitVersion As String = "") As String Implements IEnvironment.GetFileLocation
         Try
            ' An empty version falls back to the running application's version, so callers may
            ' omit it.
            If aceitVersion = String.Empty Then aceitVersion = Util.Environment.Application.AceitVersion
            Dim keystone As Util.Environment.KeystonePath = Util.Environment.FileLocations.Keystone(location, aceitVersion)
            ' With no keystone for the location the result is an empty string; after a displayed
            ' exception the function ends without a Return and so yields Nothing.
            If keystone IsNot Nothing Then
               Return keystone.ToString(showKeystones)
            Else
               Return String.Empty
            End If
         Catch ex As Exception
            Util.Exceptions.Exception.Display(ex)
         End Try
      End Function

      ''' <summary>
      ''' Result contract: an empty string when no license validates, Nothing when an Ace folder
      ''' check fails or an exception occurs, otherwise the license text.
      ''' </summary>
      Public Function CheckMinimumRequirements(ByVal applicationId As Integer, Optional ByVal isSilent As Boolean = True) As String Implements IEnvironment.CheckMinimumRequirements
         Try
            ' Just check the license envelope type required to run the application.
            Dim userLicense As License = Nothing
            Dim envelopeTypeIds As New List(Of Licenser.LicenseGroupEnum)
            ' The Integer id is matched against ApplicationIdEnum ordinals to choose the license
            ' groups handed to License.Validate; for example, 5 is Aim and yields Ednet, Talnevio
            ' and Analyst, while an id outside 0 to 11 leaves the list empty.
            Select Case applicationId
               Case ApplicationIdEnum.Ace, ApplicationIdEnum.AcdbDdk, ApplicationIdEnum.AcdbRw
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
               Case ApplicationIdEnum.AceitAdmin, ApplicationIdEnum.AES, ApplicationIdEnum.Executive, ApplicationIdEnum.POST
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
                  envelopeTypeIds.Add(LicenseGroupEnum.Enterprise)
               Case ApplicationIdEnum.Costat, ApplicationIdEnum.CostatClassic
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
                  envelopeTypeIds.Add(LicenseGroupEnum.Talnevio)
               Case ApplicationIdEnum.Aim
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
                  envelopeTypeIds.Add(LicenseGroupEnum.Talnevio)
                  envelopeTypeIds.Add(LicenseGroupEnum.Analyst)
               Case ApplicationIdEnum.InflationEditor
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
                  envelopeTypeIds.Add(LicenseGroupEnum.Analyst)
                  envelopeTypeIds.Add(LicenseGroupEnum.Talnevio)
               Case ApplicationIdEnum.InflationUtility
                  envelopeTypeIds.Add(LicenseGroupEnum.Analyst)
                  envelopeTypeIds.Add(LicenseGroupEnum.Ednet)
            End Select
            userLicense = License.Validate(isSilent, envelopeTypeIds.ToArray)

            ' Return if the license was not successful.
            If userLicense Is Nothing Then Return String.Empty

            ' Always make sure the user's session, library and template folders are accessible.
				If applicationId = ApplicationIdEnum.Ace Then
					Dim pathsToCheck As New PathQueue()
					Dim pathActual As String
					For Each fileLocation As Util.Environment.FileLocationEnum In {Util.Environment.FileLocationEnum.Sessions, Util.Environment.FileLocationEnum.UserLibraries, Util.Environment.FileLocationEnum.UserTemplates}
						pathActual = Files.StripPathSeaprator(Util.Environment.FileLocations.Path(fileLocation))
						' Walks up from the configured folder to its nearest existing ancestor, so
						' a folder that does not exist yet is judged by the rights on the parent
						' that would hold it; for example, a missing D:\Data\Sessions is checked
						' as D:\Data. An empty result, reached when no ancestor exists, is dropped
						' by PathQueue.
						While pathActual <> String.Empty AndAlso Not Directory.Exists(pathActual)
							Files.GetName(pathActual)
							pathActual = Files.StripPathSeaprator(Files.GetPath(pathActual))
						End While
						' When two locations resolve to the same existing folder, PathQueue keeps
						' it once, so each folder is checked and reported only once.
						pathsToCheck.Enqueue(pathActual)
					Next

					' Log and display inaccessible destinations.
					Dim errorMessage As String
					Dim exceptionLog As New LoggedException("ACE", Exceptions.ErrorSeverityEnum.Unexpected)
               For Each path As String In pathsToCheck
                  errorMessage = Nothing
                  Try
                     ' Write access is tested first, and read access only decides which message is
                     ' logged; an exception from either check becomes the log entry itself.
                     If Not Files.CanWriteFiles(path) Then
                        If Files.CanListFiles(path) Then
                           errorMessage = String.Format("'{0}' has read access, but no write permission.", path)
                        Else
                           errorMessage = String.Format("'{0}' cannot be accessed.", path)
                        End If
                     End If
                  Catch ex As Exception
                     errorMessage = ex.Message
                  End Try
                  If errorMessage <> String.Empty Then exceptionLog.AddLogEntry(errorMessage)
               Next
					' Any inaccessible folder fails the whole check with Nothing, even though the
					' license validated; the dialog listing the entries appears only when the call
					' is not silent.
					If exceptionLog.LogEntryCount > 0 Then
						If Not isSilent Then
							Dim message As String = "You do not have sufficient rights to the following locations. Please contact your network administrator for assistance."
							Dim errorForm As New Exceptions.ErrorLogForm(exceptionLog, message, False)
							errorForm.ShowDialog()
						End If
						Return Nothing
					End If
				End If

				' At this point, everything in the final if statment is successful.
				Return userLicense.ToString()
			Catch ex As Exception
				' Errors surface only when the call is not silent; in either case the function
				' then yields Nothing.
				If Not isSilent Then Util.Exceptions.Exception.Display(ex)
			End Try
		End Function

      ''' <summary>
      ''' Unlike most methods here this has no Try, so any exception from InstallUserFile propagates
      ''' to the caller.
      ''' </summary>
      Public Sub InitializeUser() Implements IEnvironment.InitializeUser
         ' Copy the required user files.
			InstallUserFile(Util.Environment.FileLocationEnum.UserLibraries, "custom.zip")
			InstallUserFile(Util.Environment.FileLocationEnum.CustomDictionary, "custom.dct")
		End Sub

      ''' <summary>
      ''' Directory.CreateDirectory also creates missing parent folders and succeeds when the folder
      ''' already exists, so True means the folder is present; any exception gives False.
      ''' </summary>
      Public Function CreateFolder(ByVal folderPath As String) As Boolean Implements IEnvironment.CreateFolder
         Try
            Directory.CreateDirectory(folderPath)
            Return True
         Catch
				Return False
			End Try
      End Function

#End Region

#Region "Supporting classes, functions and methods"

      ''' <summary>
      ''' Member order matters: CheckMinimumRequirements compares its Integer applicationId against
      ''' these implicit values, from Ace = 0 through POST = 11.
      ''' </summary>
      Private Enum ApplicationIdEnum
         Ace
         AcdbDdk ' ACDB Designer and Development Kit.
         AcdbRw ' ACDB Report Writer.
         AceitAdmin
         AES
         Aim
         Costat
         CostatClassic
         Executive
			InflationEditor
			InflationUtility
			POST
      End Enum

      Private Class PathQueue
         Inherits Queue(Of String)

         ''' <summary>
         ''' Hides Queue.Enqueue to drop empty paths and paths that Strings.FindCaseInsensitive
         ''' already finds in the queue, returning whether the path was added; a call made through a
         ''' Queue(Of String) reference reaches the base Enqueue instead.
         ''' </summary>
         Public Function Enqueue(ByVal path As String) As Boolean
            If path <> String.Empty AndAlso Strings.FindCaseInsensitive(ToArray(), path) < 0 Then
               MyBase.Enqueue(path)
               Return True
            Else
               Return False
            End If
         End Function

      End Class

      Private Sub InstallUserFile(ByVal targetLocation As Util.Environment.FileLocationEnum, ByVal targetName As String)
         ' Pairs the target with a same-named ".init" file in the Database location, so custom.dct
         ' is paired with custom.dct.init.
         Util.Environment.Application.InstallUserFile(targetLocation, targetName, Util.Environment.FileLocationEnum.Database, targetName & ".init")
      End Sub

      Private Sub CopyFolder(sourcePath As String, targetPath As String)
         ' Only copy into a target folder that does not exist yet
         If Not Directory.Exists(targetPath) Then
            ' Only a target that does not exist yet is filled, so an existing folder is left
            ' untouched rather than merged; each recursive call creates its own subfolder, which
            ' means File.Copy never meets an existing file.
            Directory.CreateDirectory(targetPath)

            ' Copy all files from the source folder to the target folder  
            For Each filePath As String In Directory.GetFiles(sourcePath)
               Dim fileName As String = Path.GetFileName(filePath)
               Dim targetFilePath As String = Path.Combine(targetPath, fileName)
               File.Copy(filePath, targetFilePath)
            Next

            ' Copy all subdirectories recursively  
            For Each subDirPath As String In Directory.GetDirectories(sourcePath)
               Dim subDirName As String = Path.GetFileName(subDirPath)
               Dim targetSubDirPath As String = Path.Combine(targetPath, subDirName)
               CopyFolder(subDirPath, targetSubDirPath)
            Next
         End If
      End Sub

#End Region

#End Region
      
   End Class
End Namespace
