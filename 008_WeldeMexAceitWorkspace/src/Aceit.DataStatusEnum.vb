Imports System.Runtime.InteropServices

''' <summary>
''' COM clients see these integer values, so keep them fixed. Error is the only negative value.
''' </summary>
<ComVisible(True)> _
Public Enum DataStatusEnum As Integer
    'Specifies that an error prevented the status from being returned.
    [Error] = -1

    'NOT USED. Specifies that no assumptions can be made abot the availability of data because
    '          a status has yet to be obtained from the data processor.
    None = 0

    'Specifies that data is stored in the file.
    HasData = 1

    'Specifies that data is not stored because the file can not contain data.
    NotApplicable = 2

    'Specifies that the file is encrypted and therefore the status can not be determined.
    ' Prior to USL 3.2 - Reliable Results
    PasswordRequired = 3
End Enum
