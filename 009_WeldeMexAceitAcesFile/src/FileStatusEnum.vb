''' <summary>
''' Lists four status values for a contained file: new, modified, deleted or original.
''' </summary>
Public Enum FileStatusEnum
   NewFile = 0
   Modified
   Deleted
   Original
End Enum
