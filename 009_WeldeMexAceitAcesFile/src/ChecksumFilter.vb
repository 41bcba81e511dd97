''' <summary>
''' Computes a table-driven CRC-32 with the reflected polynomial &amp;HEDB88320, building the
''' 256-entry table once in the constructor. Each GetChecksum call resets the running value to -1
''' (all bits set), folds every byte of its buffer into it through the table, inverts it and returns
''' the result, which the Checksum property also exposes until the next call. The stream overload
''' first seeks to startIndex and reads length bytes into a buffer, so it moves the stream position.
''' Because VB's right shift on Integer keeps the sign, shifts are done by masking and integer
''' division so that the high bits come in as zero. Any scheme other than ThirtyTwoBitCRC computes
''' nothing and returns 0, while Checksum stays -1.
''' </summary>
Public Class ChecksumFilter
    Private Const BUFFER_SIZE As Integer = 1024

    Public Sub New(Optional ByVal method As CheckSumSchemeEnum = CheckSumSchemeEnum.ThirtyTwoBitCRC)
        mMethod = method
        mTarget = Nothing
        InitCrc32()
    End Sub

    Public ReadOnly Property Checksum As Integer
        Get
            'Returns the value of the last checksum calculation.
            Return mCurrentCRC
        End Get
    End Property

    ''' <summary>
    ''' Reads length bytes from the stream beginning at startIndex and calculates their checksum.
    ''' </summary>
    ''' <param name="stream"></param>
    ''' <param name="startIndex"></param>
    ''' <param name="length"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetChecksum(ByRef stream As IO.Stream, startIndex As Integer, length As Long) As Integer
        mCurrentCRC = -1
        Dim myCheckSum As Integer = 0

        If mMethod = CheckSumSchemeEnum.ThirtyTwoBitCRC Then
            Dim data(length - 1) As Byte
            stream.Position = startIndex
            stream.Read(data, 0, data.Length)
            myCheckSum = UpdateCrc32(data, 0, length)
        End If
        Return myCheckSum
    End Function

    ''' <summary>
    ''' Calculates the checksum of the given data.
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetChecksum(data() As Byte) As Integer
        mCurrentCRC = -1

        Dim myCheckSum As Integer = 0

        If mMethod = CheckSumSchemeEnum.ThirtyTwoBitCRC Then
            myCheckSum = UpdateCrc32(data, 0, data.Length)
        End If

        Return myCheckSum
    End Function

    Private Function UpdateCrc32(data() As Byte, offset As Integer, count As Long) As Integer
        For i As Integer = offset To offset + data.Length - 1
            Dim lookupIndex = mCurrentCRC And &HFF Xor data(i)
            mCurrentCRC = CInt(((mCurrentCRC And &HFFFFFF00) \ &H100) And &HFFFFFF) 'nasty shr 8 with vb :/
            mCurrentCRC = mCurrentCRC Xor CRC32Table(lookupIndex)
        Next i
        mCurrentCRC = Not (mCurrentCRC)
        Return mCurrentCRC
    End Function

    Private Sub InitCrc32()
        Const Polynomial As Integer = &HEDB88320
        Dim i, j As Integer

        For i = 0 To 255
            j = i
            For k As Integer = 8 To 1 Step -1
                If (j And 1) <> 0 Then
                    j = CInt((j And &HFFFFFFFE) \ 2 And &H7FFFFFFF)
                    j = j Xor Polynomial
                Else
                    j = CInt((j And &HFFFFFFFE) \ 2 And &H7FFFFFFF)
                End If
            Next


            CRC32Table(i) = j
        Next

    End Sub

    Private mMethod As CheckSumSchemeEnum
    Private CRC32Table(256) As Integer
    Private mTarget As IO.Stream
    Private mCurrentCRC As Integer = -1
End Class
