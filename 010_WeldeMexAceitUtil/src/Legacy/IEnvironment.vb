' Exposes legacy environment operations to COM callers through a dual interface: license and
' splash display, file location lookup, requirement checks, user setup and folder creation. Each
' member is declared here without its implementation.
Option Strict On
Option Explicit On

Namespace Legacy
  ''' <summary>
  ''' Provides a compatible interface for legacy application fragments and should not be used going forward.
  ''' </summary>
  <System.Runtime.InteropServices.Guid("C8889195-3238-4307-92B5-EB447B7EBC96")> _
  <System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)> _
  <System.Runtime.InteropServices.ComVisible(True)> _
  Public Interface IEnvironment
    Sub DisplayLicenseAgreement(ByVal licenseString As String)
    ''' <summary>
    ''' When omitted, imagePath is empty and the splash shows for three seconds.
    ''' </summary>
    Function DisplaySplash(ByVal imageName As String, Optional ByVal imagePath As String = "", Optional ByVal durationInSeconds As Single = 3) As Boolean
    ''' <summary>
    ''' Optional arguments let legacy callers pass only the location.
    ''' </summary>
    Function GetFileLocation(ByVal location As WeldeMex.Aceit.Util.Environment.FileLocationEnum, Optional ByVal showKeystones As Boolean = False, Optional ByVal aceitVersion As String = "") As String
    Function CheckMinimumRequirements(ByVal applicationId As Integer, Optional ByVal isSilent As Boolean = True) As String
    Sub InitializeUser()
    Function CreateFolder(ByVal folderPath As String) As Boolean
  End Interface
End Namespace
