''' <summary>
''' Shows three starter pages as selectable thumbnails and returns the encoded text of the one
''' picked. On load, each encoded string goes through importEditTF, is decoded by decodeEditTF into
''' the shared row buffer, is rendered to a bitmap and is added to the subpages strip in order 0 to
''' 2. Decoding writes into row in place, so each render must happen before the next decode starts.
''' On OK, the selected thumbnail's index picks the matching string, which is stored on FormMain
''' before the form closes.
''' </summary>
Public Class FormNew
    ''' <summary>
    ''' Thumbnail strip whose item order matches hashstring indices, which Button1_Click relies on.
    ''' </summary>
    Dim WithEvents subpages As New SubPages
    ''' <summary>
    ''' Page buffer of 25 rows (0 to 24), each kept at 40 characters so Mid can overwrite single
    ''' cells.
    ''' </summary>
    Dim row(24) As String
    Dim teletextRenderer As New TeletextRenderer
    ''' <summary>
    ''' Only indexes 0 to 2 are filled and shown.
    ''' </summary>
    Dim hashstring(10) As String

    Private Sub FormNew_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With DialogResult set here, a ShowDialog caller sees OK when this button closes the
        ' form.
        Button1.DialogResult = Windows.Forms.DialogResult.OK
        Me.AcceptButton = Button1
        Me.CancelButton = Button2

        ' The buffer is filled with spaces only here and is not cleared between the three decodes,
        ' so cells that a page does not decode keep their previous content.
        clearScreen()

        subpages.Left = 0
        subpages.Top = 0
        subpages.Width = Me.ClientSize.Width
        ' The strip spans the full width and stops 10 pixels above the buttons.
        subpages.Height = Button1.Top - 10


        hashstring(0) = "0:QIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAOgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIA6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgDoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECA"
        hashstring(1) = "0:QIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECAugQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIC6BAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgLoECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECA"
        hashstring(2) = "0:QIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAYMS54fzJmixs-YCDToOLOjyZ0WLSkzo6AkcGHuZUeRHlB4dgyAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgGDP9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9_YNCho8sImSoACAAlRp0FUy8-iChhz5UCA4MPEuZYgTAFyAFg1_f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f2DYCAAgAIACAAgAIACAHkliwffHngIACAAgAIACAAgAIACAYN_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_39g4AgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgGDn9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9_YsAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIBix_f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f2LICAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAYs_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_39i0AgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgAIACAAgGLX9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9__f_3_9_Ytq-jT0yg7OXZs39w0Pzh3Ao_LLl3BZuHPl3dMIGllyBIWzrlLmkKJGTSJUycsoUqlZJYtXLzLBiyZlWjVs3IuHLp2UePXz9AgQokaBIlTJ0ChSqVoFi1cvQMGLJmgaNWzdA4cunaB49fP0ECDChoIkWNHQSJMqWgmTZ09BQo0qaCpVrV0FizatoLl29fQYMOLGgyZc2dBo06taDZt3b0HDjy5oOnXt3QePPr2g-ff38pgw4sZHJlzZyujTq1ktm3dvNcOPLmW6de3cn48-vZf59_fwZiHv3Y8uHYIjbMPPQDVCxcLf4E0-mXDk8mI-_dlFCn5a9_QIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECBAgQIECA"
        Dim i As Integer
        For i = 0 To 2 'always page plus 2 subpages
            importEditTF(hashstring(i))
            ' Renders the buffer exactly as just decoded, so this call must stay after
            ' importEditTF in the same iteration.
            subpages.insertPage(teletextRenderer.generateBitmap(row, FormMain.thumbnailFontSize, 0, False, False, True, False, False, False, Nothing), Nothing, False, -1)
        Next
        subpages.setTitle("")
        Me.Controls.Add(subpages)
    End Sub

    Private Sub clearScreen()
        Dim r As Integer
        For r = 0 To 24
            ' Exactly 40 spaces, so later Mid assignments replace characters without changing the
            ' row length.
            row(r) = Space(40)
        Next
    End Sub

    Private Sub importEditTF(input As String)
        ' get string after 'edit.tf/#'
        Dim startpos As Integer
        ' Accepts either a full link or bare encoded text; 9 is the length of the searched marker,
        ' so the substring starts right after it.
        startpos = input.IndexOf("edit.tf/#")
        If startpos <> -1 Then
            input = input.Substring(startpos + 9)
        End If
        Dim stringbits As String()
        ' Text before the first colon is ignored and the part after it is the page data, so the
        ' input must contain a colon.
        stringbits = input.Split(":")
        decodeEditTF(stringbits(1))

    End Sub

    Private Sub decodeEditTF(hashstring As String)
        Dim r As Integer
        Dim c As Integer
        Dim charvalue As Integer
        Dim index1 As Integer
        Dim index2 As Integer
        Dim EditTFChars As String = "0123456789abcdef"
        Dim char1, char2 As String
        Dim charpos As Integer

        ' Hex form uses two lowercase hex digits per cell for 24 rows of 40 cells. Each position
        ' is computed directly, so the loop direction does not matter.
        If hashstring.Length = 1920 Then ' old style edit.tf string
            For r = 0 To 23
                For c = 39 To 0 Step -1
                    charpos = 2 * (r * 40 + c)
                    If charpos + 1 < hashstring.Length Then
                        char1 = hashstring.Substring(charpos, 1)
                        index1 = EditTFChars.IndexOf(char1)
                        char2 = hashstring.Substring(charpos + 1, 1)
                        index2 = EditTFChars.IndexOf(char2)
                        If index1 > -1 And index2 > -1 Then
                            ' Keeps the low 7 bits, e.g. "c1" gives 12*16+1=193, which becomes 65.
                            ' A pair containing any other character is skipped, and the cell keeps
                            ' its old value.
                            charvalue = (index1 * 16 + index2) Mod 128
                            Mid(row(r), c + 1, 1) = Chr(charvalue)
                        End If
                    End If
                Next
            Next
        End If

        ' Packed form uses one base64url digit per 6 bits, read most significant first, and every
        ' 7 bits of the stream form one cell. 1120 digits give 6720 bits, or 960 cells for rows 0
        ' to 23. 1167 digits give 7002 bits, or 1000 complete cells reaching row 24, and the 2
        ' leftover bits are never written.
        If hashstring.Length = 1120 Or hashstring.Length = 1167 Then ' new style edit.tf string
            Dim bytevalue As Long = 0

            For i = 0 To hashstring.Length - 1
                char1 = hashstring.Substring(i, 1)
                index1 = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789-_".IndexOf(char1)
                'get the values for each of 6 bits
                For b = 0 To 5                                                 'loop 6 bits
                    charpos = 6 * i + b
                    ' b2 is this bit's place within its 7-bit cell; shifting to 6-b2 makes the
                    ' group's first bit the top bit.
                    Dim b2 As Integer = charpos Mod 7
                    Dim bit As Long
                    ' Takes bit b of the digit counting from the top, then normalises it to 0 or
                    ' 1.
                    bit = index1 And (1 << (5 - b))
                    If bit > 0 Then bit = 1
                    bytevalue = bytevalue Or (bit << (6 - b2))
                    ' The seventh bit completes a cell: i=1, b=0 gives charpos 6 and b2 6, which
                    ' closes cell 0 from bits 0 to 6.
                    If b2 = 6 Then
                        charpos = 6 * i + b - b2
                        ' charpos was moved back to the group's first bit, a multiple of 7, so
                        ' this division is exact.
                        Dim charnum As Double = charpos / 7 'Char number on page
                        Dim x As Integer = Fix(charnum) Mod 40
                        ' Cell 41 gives x=1 and y=(41-1)/40=1, i.e. row 1, column 2 in Mid's
                        ' 1-based terms.
                        Dim y As Integer = (Fix(charnum - x) / 40)
                        Mid(row(y), x + 1, 1) = Chr(bytevalue)
                        bytevalue = 0
                    End If
                Next
            Next
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The thumbnails were inserted in hashstring order, so the first selected index maps
        ' straight to its string. The main window reads it from newDialogReturns.edittf.
        FormMain.newDialogReturns.edittf = hashstring(subpages.currentSelectedItems(0))
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Closes without writing newDialogReturns, so the main window's stored value is left
        ' unchanged.
        Me.Close()
    End Sub
End Class
