''' <summary>
''' Sets the Xceed Zip license and an in-memory default temp folder for zip archives, guarded by a
''' flag so repeated calls do nothing.
''' </summary>
Friend Module [Global]
#Region " Xceed "
    Private mIsXceedInitialized As Boolean

    Friend Sub InitializeXceed()
        If Not mIsXceedInitialized Then
            Xceed.Zip.Licenser.LicenseKey = "YOUR-XCEED-LICENSE-KEY"

            Xceed.Zip.ZipArchive.DefaultTempFolder = New Xceed.FileSystem.MemoryFolder()
            mIsXceedInitialized = True
        End If
    End Sub
#End Region
End Module
