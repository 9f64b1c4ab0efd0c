' Stands in for image2mode7.exe, the outside converter that File > Import > Image and the webcam
' import run from the program's folder as `image2mode7.exe -i "<picture>" -url`. It does only
' that: it reads a JPEG or PNG and prints the picture as one edit.tf link of a mosaic page.

''' <summary>
''' Converts a picture into white mosaics: columns 1-39 of rows 1-24 hold 78 × 72 sixels, column 0
''' of each of those rows holds the white mosaic code and row 0 stays blank.
''' </summary>
Module Image2Mode7

    ''' <summary>
    ''' Reads the file after -i and prints "http://edit.tf/#0:" and the 1167-character hash; -url
    ''' (the only output form) is accepted and needs nothing else. A missing or unreadable picture
    ''' prints the reason to standard error and returns 1, with nothing on standard output.
    ''' </summary>
    Function Main(args() As String) As Integer

        Dim i As Integer = Array.IndexOf(args, "-i")

        Try
            Using picture As New Bitmap(args(i + 1))
                Console.WriteLine("http://edit.tf/#0:" & encodeRows(pictureToRows(picture)))
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("image2mode7: " & ex.Message)
            Return 1
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Stretches the picture over black to 78 × 72 pixels, one per sixel; a sixel is set where the
    ''' pixel's brightness (0.299 R + 0.587 G + 0.114 B) is at least 128. Sixel bit n of a cell lies
    ''' at column n Mod 2 and row n \ 2; the pattern 0–31 becomes character 32–63 and 32–63 becomes
    ''' 96–127.
    ''' </summary>
    Private Function pictureToRows(picture As Image) As String()

        Dim rows(24) As String
        Dim sixels As New Bitmap(78, 72)

        Using g As Graphics = Graphics.FromImage(sixels)
            g.Clear(Color.Black)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            g.DrawImage(picture, 0, 0, 78, 72)
        End Using

        rows(0) = Space(40)

        For y As Integer = 1 To 24
            rows(y) = Chr(23)
            For x As Integer = 1 To 39
                Dim pattern As Integer = 0
                For n As Integer = 0 To 5
                    Dim c As Color = sixels.GetPixel((x - 1) * 2 + n Mod 2, (y - 1) * 3 + n \ 2)
                    If c.R * 0.299 + c.G * 0.587 + c.B * 0.114 >= 128 Then pattern = pattern Or (1 << n)
                Next
                If pattern < 32 Then
                    rows(y) &= Chr(pattern + 32)
                Else
                    rows(y) &= Chr(pattern + 64)
                End If
            Next
        Next

        sixels.Dispose()

        Return rows

    End Function

    ''' <summary>
    ''' The edit.tf hash: the low 7 bits of all 25 × 40 cells, most significant first, read as
    ''' 6-bit groups through a 64-character alphabet; 7000 bits make 1167 characters, the last one
    ''' padded with zeros.
    ''' </summary>
    Private Function encodeRows(rows() As String) As String

        Const alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_"
        Dim groups(1166) As Integer

        For cell As Integer = 0 To 999
            Dim code As Integer = Asc(rows(cell \ 40)(cell Mod 40))
            For k As Integer = 0 To 6
                If (code And (1 << (6 - k))) <> 0 Then
                    Dim bit As Integer = 7 * cell + k
                    groups(bit \ 6) = groups(bit \ 6) Or (1 << (5 - bit Mod 6))
                End If
            Next
        Next

        Return String.Concat(groups.Select(Function(g) alphabet(g)))

    End Function

End Module
