Imports System.Windows.Forms
Public Class FormZoom
    ''' <summary>
    ''' Each sampled image pixel is drawn as a _ZoomFactor by _ZoomFactor block, so the 200 by 200
    ''' window shows a 50 by 50 pixel area.
    ''' </summary>
    Dim _ZoomFactor As Integer = 4
    Dim zoomWidth As Integer
    Dim zoomHeight As Integer
    Dim halfWidth As Integer
    Dim halfHeight As Integer
    Dim tempBitmap As Bitmap

    ''' <summary>
    ''' Load must have run first, since it sets the sample sizes. p is used directly as an image
    ''' pixel position and becomes the centre of the sample: p at (100, 80) copies the square from
    ''' (75, 55) to (125, 105).
    ''' </summary>
    Public Sub updateZoom(ByVal picImage As PictureBox, p As Point)
        If tempBitmap IsNot Nothing Then tempBitmap.Dispose()
        tempBitmap = New Bitmap(zoomWidth, zoomHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim g1 As Graphics = Graphics.FromImage(tempBitmap)
        g1.DrawImage(picImage.Image, New Rectangle(0, 0, zoomWidth, zoomHeight), New Rectangle((p.X - halfWidth), (p.Y - halfHeight), zoomWidth, zoomHeight), GraphicsUnit.Pixel)
        g1.Dispose()
        ' Invalidate makes Paint enlarge the new sample.
        Me.Invalidate()
    End Sub

    Private Sub FormZoom_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Width = 200
        Me.Height = 200
        ' The / operator gives a Double, which is rounded into the Integer fields; for 200 and 4
        ' this is exactly 50, halved to 25.
        zoomWidth = (Width / _ZoomFactor)
        zoomHeight = (Height / _ZoomFactor)
        halfWidth = (zoomWidth / 2)
        halfHeight = (zoomHeight / 2)

        Dim gp As New System.Drawing.Drawing2D.GraphicsPath
        ' The ellipse region clips the borderless window to a circle, and Paint strokes the same
        ' inset ellipse as its rim.
        gp.AddEllipse(0, 0, Me.Width - 2, Me.Height - 2)
        Me.Region = New Region(gp)
    End Sub

    Private Sub FormZoom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Nearest-neighbour scaling keeps every source pixel a sharp square block instead of a
        ' blurred one.
        e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
        e.Graphics.DrawImage(tempBitmap, 0, 0, 200, 200)
        Using rimPen As New Pen(Color.Gray, 3)
            e.Graphics.DrawEllipse(rimPen, 0, 0, Me.Width - 2, Me.Height - 2)
        End Using
        ' A wide white cross is drawn first and a thin black one over it, so the crosshair stays
        ' visible on light or dark pixels; each arm runs 4 sample pixels, which is 16 screen
        ' pixels, out from the centre at (100, 100).
        For i = 0 To 1
            If i = 0 Then
                Dim whitePen As New Pen(Color.White, 3)
                e.Graphics.DrawLine(whitePen, (halfWidth * _ZoomFactor), ((halfHeight - 4) * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                e.Graphics.DrawLine(whitePen, (halfWidth * _ZoomFactor), ((halfHeight + 4) * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                e.Graphics.DrawLine(whitePen, ((halfWidth - 4) * _ZoomFactor), (halfHeight * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                e.Graphics.DrawLine(whitePen, ((halfWidth + 4) * _ZoomFactor), (halfHeight * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                whitePen.Dispose()
            Else
                Dim blackPen As New Pen(Color.Black, 1)
                e.Graphics.DrawLine(blackPen, ((halfWidth * _ZoomFactor)), ((halfHeight - 4) * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                e.Graphics.DrawLine(blackPen, ((halfWidth * _ZoomFactor)), ((halfHeight + 4) * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                e.Graphics.DrawLine(blackPen, ((halfWidth - 4) * _ZoomFactor), (halfHeight * _ZoomFactor), (halfWidth * _ZoomFactor), ((halfHeight) * _ZoomFactor))
                e.Graphics.DrawLine(blackPen, ((halfWidth + 4) * _ZoomFactor), (halfHeight * _ZoomFactor), (halfWidth * _ZoomFactor), (halfHeight * _ZoomFactor))
                blackPen.Dispose()
            End If
        Next
    End Sub
End Class
