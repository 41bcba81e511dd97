''' <summary>
''' Chooses whether packet content is stored as-is or run through the standard compressor.
''' </summary>
Public Enum CompressionSchemeEnum
   NoCompression = 0
   Standard
End Enum
