' Gzip-compresses and decompresses text, carrying the compressed bytes as strings decoded with the
' system default code page. Text goes in through that same code page, and decompressed bytes come
' back as text chunk by chunk, so DecompressData can read what CompressData returns.
Imports System.IO
Imports System.IO.Compression
Imports System.Text


Public Module GZip

    Public Function CompressData(Data As String) As String
        Dim result_stream As New IO.MemoryStream
        ' True keeps result_stream open after Close, and Close must run first so the gzip trailer
        ' is written before the buffer is read.
        Dim gzip_stream As New IO.Compression.GZipStream(result_stream, Compression.CompressionMode.Compress, True)
        Dim buffer = System.Text.Encoding.Default.GetBytes(Data)
        gzip_stream.Write(buffer, 0, buffer.Length)
        gzip_stream.Close()

        ' Position marks the end of the written data, so only the used part of the buffer is
        ' decoded.
        Return System.Text.Encoding.Default.GetString(result_stream.GetBuffer, 0, result_stream.Position)
    End Function

    Public Function DecompressData(Data As String) As String
        Dim result As String
        Dim ms As New IO.MemoryStream(System.Text.Encoding.Default.GetBytes(Data))
        Dim output As New IO.Compression.GZipStream(ms, Compression.CompressionMode.Decompress)


        result = ""
        Dim l As Integer = -1


        Do
            ' Each pass reads up to 523777 bytes; Read returning 0 ends the stream.
            Dim buf(523776) As Byte
            l = output.Read(buf, 0, buf.Length)
            If l = 0 Then Exit Do
            result &= System.Text.Encoding.Default.GetString(buf, 0, l)

        Loop
        Return result
    End Function

    Public Function DecompressData(data As Byte()) As String
        Dim result As String
        Dim ms As New IO.MemoryStream(data)
        Dim output As New IO.Compression.GZipStream(ms, Compression.CompressionMode.Decompress)
        result = ""
        Dim l As Integer = -1
        Do
            Dim buf(523776) As Byte
            l = output.Read(buf, 0, buf.Length)
            If l = 0 Then Exit Do
            result &= System.Text.Encoding.Default.GetString(buf, 0, l)

        Loop
        Return result
    End Function

End Module
