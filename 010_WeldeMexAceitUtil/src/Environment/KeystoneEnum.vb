Namespace Environment
  ''' <summary>
  ''' Values used to provide an Enumerated way to get paths on every user's system.
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum KeystoneEnum
    ''' <summary>
    ''' COM-visible with implicit values 0 to 11 in declaration order. COM clients see the numbers,
    ''' so new members go at the end only.
    ''' </summary>
    System                          ' System Folder
    ProgramFiles                    ' %programfiles()% folder
    CommonProgramFiles              ' %commonprogramfiles()% folder
    UserAppData                     ' CurrentUserApplicationDAta Folder
    SharedAppData                   ' AllUsersApplicationDAta Folder
    MyDocuments                     ' MyDocuments Folder
    AppRoot                         ' AppRoot Folder
    AppDataRoot                     ' Application data Folder
    UserDataRoot                    ' User data folder
    WebSiteRoot                     ' Website Folder
    ProgramData                     ' Program Data Folder
    AppFilesRoot                    ' Common Application Files
  End Enum
End Namespace
