''' <summary>
''' Holds a shared, writable root namespace string for the library.
''' </summary>
Friend Module Globals

    Friend RootNamespace As String = "WeldeMex.Aceit.Util"

End Module
