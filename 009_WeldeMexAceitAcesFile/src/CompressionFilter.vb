Imports System.IO
Imports System.IO.Compression
Public Class CompressionFilter

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Produces raw Deflate data; closing the DeflateStream writes its final block, and leaveOpen
    ''' keeps the MemoryStream available for ToArray afterwards.
    ''' </summary>
    Public Shared Function Compress(ByVal source() As Byte) As Byte()
        Dim ms As New System.IO.MemoryStream
        Dim cs As New System.IO.Compression.DeflateStream(ms, IO.Compression.CompressionMode.Compress, True)
        cs.Write(source, 0, source.Length)
        cs.Flush()
        cs.Close()
        Return ms.ToArray
    End Function

    Public Shared Function Decompress(ByVal source() As Byte, ByVal length As Long) As Byte()
        Try
            Dim ms As New System.IO.MemoryStream(source)
            Dim cs As New System.IO.Compression.DeflateStream(ms, IO.Compression.CompressionMode.Decompress, True)

            ' length is the expected decompressed size; the buffer has 101 spare bytes and is
            ' trimmed to the count actually read, and any failure returns Nothing.
            Dim result(length + 100) As Byte
            Dim size As Integer = Packet.ReadAllBytesFromStream(cs, result)
            cs.Close()

            If size = result.Length Then
                Return result
            Else
                Dim abridgedResult(size - 1) As Byte
                Array.Copy(result, abridgedResult, size)
                Return abridgedResult
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
