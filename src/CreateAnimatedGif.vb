Imports System.IO
Imports System.Collections.Generic
Imports System.Drawing.Imaging
Module CreateAnimatedGif
    ''' <summary>
    ''' Writes the bitmaps in list order as the frames of one looping GIF, with delays(i) in
    ''' milliseconds for frame i, so delays needs at least as many entries as there are bitmaps. Each
    ''' bitmap is saved as a single-frame GIF and the files are joined byte by byte, so only
    ''' single-frame GIF saving is needed from the graphics library; the bitmaps are not changed.
    ''' </summary>
    Public Sub AssembleGIF(outputfilename As String, Bitmaps As List(Of Bitmap), delays As Integer())
        Using writeStream As New FileStream(outputfilename, FileMode.Create)
            For i = 0 To Bitmaps.Count - 1
                Dim gif As Byte()
                Using frameStream As New MemoryStream()
                    Bitmaps(i).Save(frameStream, ImageFormat.Gif)
                    gif = frameStream.ToArray()
                End Using
                ' The 6-byte signature and 7-byte logical screen descriptor are followed by the
                ' global colour table when bit 7 of the descriptor's flags (byte 10) is set; the low
                ' 3 bits give its size, 3 * 2^(n + 1) bytes.
                Dim globalLength = If((gif(10) And &H80) <> 0, 3 << ((gif(10) And 7) + 1), 0)
                Dim p = 13 + globalLength
                If i = 0 Then
                    ' The first frame's screen descriptor and table head the file, whose signature
                    ' must read GIF89a for the extensions, then the NETSCAPE2.0 application
                    ' extension with loop count 0, which repeats forever.
                    gif(4) = &H39
                    writeStream.Write(gif, 0, p)
                    writeStream.Write(New Byte() {&H21, &HFF, 11, &H4E, &H45, &H54, &H53, &H43, &H41, &H50, &H45, &H32, &H2E, &H30, 3, 1, 0, 0, 0}, 0, 19)
                End If
                ' Extensions (0x21, a label, then sub-blocks) may come before the image descriptor
                ' (0x2C); they are dropped.
                Do While gif(p) = &H21
                    p = SkipSubBlocks(gif, p + 2)
                Loop
                ' Graphic control extension: no transparency, the delay in hundredths of a second as
                ' 16 bits low byte first. Milliseconds become hundredths with banker's rounding, so
                ' 150 becomes 15 and 25 becomes 2.
                Dim delay = CUInt(delays(i) / 10)
                writeStream.Write(New Byte() {&H21, &HF9, 4, 0, delay And &HFF, delay >> 8 And &HFF, 0, 0}, 0, 8)
                ' The 10-byte image descriptor ends with flags laid out as the screen descriptor's;
                ' a frame without a local colour table is given its global one as local table.
                Dim localLength = If((gif(p + 9) And &H80) <> 0, 3 << ((gif(p + 9) And 7) + 1), 0)
                If localLength = 0 AndAlso globalLength > 0 Then gif(p + 9) = gif(p + 9) Or &H80 Or (gif(10) And 7)
                writeStream.Write(gif, p, 10)
                If localLength = 0 Then writeStream.Write(gif, 13, globalLength)
                ' Then any local table, the LZW minimum code size byte and the data sub-blocks.
                Dim dataEnd = SkipSubBlocks(gif, p + 10 + localLength + 1)
                writeStream.Write(gif, p + 10, dataEnd - p - 10)
            Next
            ' Trailer.
            writeStream.WriteByte(&H3B)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the index just past the GIF sub-blocks starting at p: each is a length byte and that
    ''' many bytes, and a zero length ends them.
    ''' </summary>
    Private Function SkipSubBlocks(gif As Byte(), p As Integer) As Integer
        Do While gif(p) <> 0
            p += gif(p) + 1
        Loop
        Return p + 1
    End Function
End Module
