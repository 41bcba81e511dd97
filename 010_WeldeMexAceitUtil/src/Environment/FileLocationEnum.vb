Namespace Environment
  ''' <summary>
  ''' Legacy. Defines the file locations for use with GetLocalPath().
  ''' </summary>
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Enum FileLocationEnum
    ''' <summary>
    ''' COM-visible with implicit values 0 to 23 in declaration order. COM clients and legacy
    ''' callers see only the numbers, so new locations must be added at the end and none removed or
    ''' reordered.
    ''' </summary>
    AcdbDatapath                    ' The path where the database shared files are located.
    AppRoot                         ' The Aceit root folder.
    Custom                          ' User defined.
    CustomSharedDb                  ' User defined path containing shared files in a database.
    CustomDictionary                ' User defined custom dictionary.
    Database                        ' The database extension folder.
    Help                            ' The help folder
    Images                          ' The images folder
    Sessions                        ' The folder that store user session files.
    SystemDictionary                ' The system dictionary file URL.
    UserSettings                    ' The path to the acit.ini file.
    WriteFile                       ' Determines if a data table file should be written for a master database.
    Template                        ' The file location for templates specified in application.xml
    LicenseAgreements               ' The license agreement for the given installation.
    Examples                        ' The location where examples are saved to when installed.
    Libraries                       ' The libraries for each of the programs to reference libraries installed in C:\Program Files (x86)\Common Files
    PlugIns                         ' The plug-ins for each of the programs
    UserTemplates                   ' The user templates for each program that reference the master template file.
    UserLibraries                   ' The user libraries for each program
    SupportUrl                      ' The url for the Aceit Help and Support page.
    UpdatesUrl                      ' The url for the Aceit Updates page.
    UserQueries                     ' The location where user queries are stored
    CommonRoot                      ' The root of the new Common Data folder
    Office                          ' The location of Aceit's install of MS-Office stuff.
  End Enum
End Namespace
