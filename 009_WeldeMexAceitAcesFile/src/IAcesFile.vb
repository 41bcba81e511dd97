Imports System.Runtime.InteropServices

''' <summary>
''' Groups files in the container; COM clients see the numbers 0 to 5 in declaration order, so
''' reordering changes what existing callers mean.
''' </summary>
<ComVisible(True)> _
Public Enum FileCategoryEnum
   SessionFiles = 0
   Definitions
   Results
   AttachedFiles
   Plugins
   Reports
End Enum


''' <summary>
''' Protection levels numbered 0 to 5, passed to and returned from IAcesFile as plain integers over
''' COM.
''' </summary>
<ComVisible(True)> _
Public Enum ProtectionLevelEnum
    None = 0
    LockWhatifCase
    ReadFileOnly
    ResultsOnly
    UserPassword
    EncryptedResultsOnly
End Enum

''' <summary>
''' Result codes returned by IAcesFile.ModifyProtection.
''' </summary>
<ComVisible(True)> _
Public Enum ModifyProtectionStatusEnum
   Success = 0
   Failed
   FailedWithPartialUpdate
End Enum

''' <summary>
''' Exposed as a dual interface, so COM clients may bind late through IDispatch or early through the
''' vtable; the fixed Guid is the identity registered clients use, and reordering members shifts the
''' vtable they call through.
''' </summary>
<ComVisible(True)> _
      <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
      <Guid("22DD3BCD-8093-451E-9BEF-9847C8ACA9B3")> _
Public Interface IAcesFile
   ReadOnly Property FileList() As String()
   Function GetFileListByType(ByVal fileType As FileCategoryEnum) As String()
   ReadOnly Property SourceFilePath() As String
   ReadOnly Property TempFileFolder() As String
   ReadOnly Property IsEncrypted() As Boolean
   Function Save() As Boolean
   Function SaveAs(ByVal saveAsPath As String, Optional ByVal isAutoSave As Boolean = False) As Boolean
   Function GetData(ByVal fileName As String) As Byte()
   Function SetData(ByVal fileName As String, ByVal bytes() As Byte, ByVal fileCategory As FileCategoryEnum, Optional ByVal isAutoSave As Boolean = False) As Boolean
   Function AddFile(ByVal fileName As String, Optional ByVal fileCategory As FileCategoryEnum = FileCategoryEnum.AttachedFiles) As Boolean
   Function DeleteFile(ByVal fileName As String) As Boolean
   Function RenameFile(ByVal origFileName As String, ByVal newFileName As String) As Boolean
   Function ModifyProtection(ByVal level As ProtectionLevelEnum, ByVal password As String) As ModifyProtectionStatusEnum
   Property ProtectionLevel() As ProtectionLevelEnum
   Property Password() As String
   Sub CreateKeepFlag(ByVal reason As String)
End Interface

''' <summary>
''' Open and RecoverAndOpen return the concrete AcesFile class rather than the IAcesFile interface.
''' </summary>
<ComVisible(True)> _
      <InterfaceType(ComInterfaceType.InterfaceIsDual)> _
      <Guid("39653E9F-612F-4CCE-9498-1B6B17D648F0")> _
Public Interface IAceLibrary
   Function Open(ByVal fileName As String, ByVal password As String, Optional ByVal ignoreErrors As Boolean = False) As AcesFile
   Function Close(ByVal fileName As String, Optional ByVal keepTempFiles As Boolean = False) As Boolean
   Function FileOpened(ByVal fileName As String) As Boolean
   Function HasContentToRecover(ByVal fileName As String) As Boolean
   Function RecoverAndOpen(ByVal fileName As String) As AcesFile
   Overloads Sub RemoveTempFolders(ByVal forceRemove As Boolean)
   Sub RemoveKeepFlag(ByVal tempPath As String)
   ReadOnly Property TempFilePrefix() As String
End Interface
