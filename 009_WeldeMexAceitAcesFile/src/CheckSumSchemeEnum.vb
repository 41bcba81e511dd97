''' <summary>
''' Names the checksum algorithm a packet tag records; only a 32-bit CRC exists.
''' </summary>
Public Enum CheckSumSchemeEnum
   ThirtyTwoBitCRC = 0
End Enum
