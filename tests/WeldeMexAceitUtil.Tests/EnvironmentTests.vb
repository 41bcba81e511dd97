Imports System.IO
Imports System.Runtime.InteropServices
Imports WeldeMex.Aceit.Util
Imports WeldeMex.Aceit.Util.Environment
Imports Xunit

''' <summary>
''' Settings, folder locations and the COM entry Office add-ins create. The registry values are
''' written under the current user for this release (8.1) and cleared again.
''' </summary>
<Collection("Registry")>
Public Class EnvironmentTests : Implements IDisposable

    Private ReadOnly mRoot As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(mRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each location As FileLocationEnum In {FileLocationEnum.Sessions, FileLocationEnum.Database, FileLocationEnum.UserLibraries, FileLocationEnum.CustomDictionary}
            FileLocations.Keystone(location, "8.1", TriState.False) = Nothing
        Next
        KeystonePath.KeystonePath(KeystoneEnum.UserDataRoot, "8.1") = String.Empty
    End Sub

    ''' <summary>
    ''' What COM does for CreateObject: the class registered under the ProgId.
    ''' </summary>
    Private Shared Function CreateComObject(ByVal progId As String) As Object
        For Each assembly As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
            For Each type As Type In assembly.GetExportedTypes()
                Dim attribute As ProgIdAttribute = CType(Attribute.GetCustomAttribute(type, GetType(ProgIdAttribute)), ProgIdAttribute)
                If attribute IsNot Nothing AndAlso attribute.Value = progId Then Return Activator.CreateInstance(type)
            Next
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub FolderLocationsExpandKeystonesFromTheRegistryAndDefaults()
        KeystonePath.KeystonePath(KeystoneEnum.UserDataRoot, "8.1") = mRoot
        Dim sessions As String = Files.JoinNameAndPath(mRoot, "Sessions")
        Assert.Equal(sessions, FileLocations.Path(FileLocationEnum.Sessions).Replace("\", Path.DirectorySeparatorChar))
        FileLocations.Keystone(FileLocationEnum.Sessions, "8.1", TriState.False) = New KeystonePath("<User Data Root>\Mine", "8.1")
        Assert.Equal(Files.JoinNameAndPath(mRoot, "Mine"), FileLocations.Path(FileLocationEnum.Sessions).Replace("\", Path.DirectorySeparatorChar))
        Assert.Equal("<User Data Root>\Mine", FileLocations.Keystone(FileLocationEnum.Sessions).ToString(True))
        Assert.Equal(Files.GetLocalPath() & "\Help", FileLocations.Path(FileLocationEnum.Help))
        Assert.Null(FileLocations.Path(FileLocationEnum.Office))
        Assert.Null(FileLocations.Keystone(FileLocationEnum.Sessions, "7.0", TriState.False))
        KeystonePath.KeystonePath(KeystoneEnum.UserDataRoot, "8.1") = "\\server\share\"
        Assert.Equal("\\server\share\Mine", KeystonePath.ExpandKeystones("<User Data Root>\Mine", "8.1"))
    End Sub

    <Fact>
    Public Sub ApplicationSettingsFallBackToDefaults()
        Assert.Equal("8.1", Application.AceitVersion)
        Dim title As String = Application.Title
        Application.Title = "Inflation Editor"
        Application.Build = "12"
        Assert.Equal("Inflation Editor 8.1 (Build 12)", Application.GetVersionedTitle())
        Application.Title = title
    End Sub

    <Fact>
    Public Sub LegacyEnvironmentIsCreatedByProgIdAndItsLicenceCheckRefuses()
        Dim environment As Object = CreateComObject("AceitUtil81.LegacyEnvironment")
        Assert.IsType(Of Legacy.Environment)(environment)
        Assert.Equal(String.Empty, environment.CheckMinimumRequirements(0))
        Assert.Equal(String.Empty, environment.CheckMinimumRequirements(11, True))
        Assert.Null(Application.ActiveLicense)
    End Sub

    <Fact>
    Public Sub LegacyEnvironmentLocatesCreatesAndInstallsUserFiles()
        Dim environment As New Legacy.Environment()
        Dim database As String = Path.Combine(mRoot, "DB")
        Dim libraries As String = Path.Combine(mRoot, "Libraries")
        Assert.True(environment.CreateFolder(database))
        Assert.True(environment.CreateFolder(database))
        File.WriteAllText(Path.Combine(database, "custom.zip.init"), "zip")
        File.WriteAllText(Path.Combine(database, "custom.dct.init"), "dct")
        FileLocations.Keystone(FileLocationEnum.Database, "8.1", TriState.False) = New KeystonePath(database, "8.1")
        FileLocations.Keystone(FileLocationEnum.UserLibraries, "8.1", TriState.False) = New KeystonePath(libraries, "8.1")
        FileLocations.Keystone(FileLocationEnum.CustomDictionary, "8.1", TriState.False) = New KeystonePath(libraries, "8.1")
        Directory.CreateDirectory(libraries)
        File.WriteAllText(Path.Combine(libraries, "custom.dct"), "mine")

        environment.InitializeUser()

        Assert.Equal("zip", File.ReadAllText(Path.Combine(libraries, "custom.zip")))
        Assert.Equal("mine", File.ReadAllText(Path.Combine(libraries, "custom.dct")))
        Assert.Equal(libraries, environment.GetFileLocation(FileLocationEnum.UserLibraries))
        Assert.False(environment.CreateFolder(Path.Combine(database, "custom.zip.init", "x")))
    End Sub

    <Fact>
    Public Sub LegacyOptionIsKeptPerRelease()
        Legacy.Options.OptionValue(Legacy.OptionEnum.UseSharedDatabase, "8.1") = 1
        Legacy.Options.OptionValue(Legacy.OptionEnum.CustomSharedDb, "7.0") = 0
        Assert.Equal(1, CInt(Legacy.Options.OptionValue(Legacy.OptionEnum.UseSharedDatabase)))
        Assert.Equal(0, CInt(Legacy.Options.OptionValue(Legacy.OptionEnum.UseSharedDatabase, "7.0")))
    End Sub

End Class
