Imports System.IO
Imports System.Collections.Generic
Imports System.Drawing.Imaging
Imports System.Runtime.Serialization
Module CreateAnimatedGif
    ''' <summary>
    ''' Writes the bitmaps in list order as the frames of one looping GIF, with delays(i) in
    ''' milliseconds for frame i, so delays needs at least as many entries as there are bitmaps. The
    ''' first bitmap carries the GIF properties and does all the writing.
    ''' </summary>
    Public Sub AssembleGIF(outputfilename As String, Bitmaps As List(Of Bitmap), delays As Integer())

        Dim gifEncoder As ImageCodecInfo = GetEncoder(ImageFormat.Gif)

        ' Params of first frame
        Dim encoderParams1 As New EncoderParameters(1)
        ' The save flags must come in this order: MultiFrame starts the file, FrameDimensionPage
        ' appends each later frame and Flush finishes it.
        encoderParams1.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)

        ' Params of second frame
        Dim encoderParams2 As New EncoderParameters(1)
        encoderParams2.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)

        ' Params of flushing all frames
        Dim encoderParams3 As New EncoderParameters(1)
        encoderParams3.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)

        ' Frames delay

        Dim frameDelay As Imaging.PropertyItem = CType(FormatterServices.GetUninitializedObject(GetType(Imaging.PropertyItem)), Imaging.PropertyItem)

        ' This is the frame-delay tag, which holds one 32-bit value per frame in hundredths of a
        ' second.
        frameDelay.Id = &H5100

        frameDelay.Type = 4
        frameDelay.Len = Bitmaps.Count * 4
        Dim fdl = Bitmaps.Count * 4

        frameDelay.Len = fdl
        ReDim frameDelay.Value(fdl - 1)

        For i = LBound(Bitmaps.ToArray) To Bitmaps.Count
            If i >= Bitmaps.Count Then Exit For
            ' Milliseconds become hundredths with banker's rounding, so 150 becomes 15 and 25
            ' becomes 2. Each value fills the 4 bytes at offset i * 4.
            Array.Copy(BitConverter.GetBytes(CUInt(delays(i) / 10)), 0, frameDelay.Value, i * 4, 4)
        Next

        ' Loop
        Dim terminator As Imaging.PropertyItem = CType(FormatterServices.GetUninitializedObject(GetType(Imaging.PropertyItem)), Imaging.PropertyItem)
        terminator.Id = &H5101
        terminator.Type = 3
        terminator.Len = 1
        Dim loopCount As UInt16 = 0
        ' A loop count of 0 makes the animation repeat forever.
        terminator.Value = BitConverter.GetBytes(loopCount)

        Using writeStream As New IO.FileStream(outputfilename, IO.FileMode.Create)
            Dim firstFrame As Boolean = True

            Dim outputImage As Bitmap = Nothing
            For Each frame As Bitmap In Bitmaps
                If firstFrame Then
                    ' The caller's first bitmap is itself given the properties and used as the
                    ' encoder, so this call changes it.
                    outputImage = frame

                    outputImage.SetPropertyItem(frameDelay)
                    outputImage.SetPropertyItem(terminator)

                    ' Save first frame
                    outputImage.Save(writeStream, gifEncoder, encoderParams1)

                    firstFrame = False
                Else
                    ' Save other frames
                    outputImage.SaveAdd(frame, encoderParams2)
                End If
            Next
            'flush all frames
            outputImage.SaveAdd(encoderParams3)
        End Using
    End Sub

    Private Function GetEncoder(format As Imaging.ImageFormat) As Imaging.ImageCodecInfo
        Dim codecs As Imaging.ImageCodecInfo() = Imaging.ImageCodecInfo.GetImageDecoders()

        Dim codec As Imaging.ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = format.Guid Then
                Return codec
            End If
        Next
        Return Nothing
    End Function
End Module
