' Stand-in for the game's script hook: the drawing surface a script gets each frame (root
' namespace GTA). It draws onto a bitmap of Game.Resolution, so a frame can be saved as PNG.
Public Class Graphics
    Implements IDisposable

    ReadOnly canvas As System.Drawing.Graphics

    Sub New(frame As Bitmap)
        canvas = System.Drawing.Graphics.FromImage(frame)
        ' A plain colour stands for the game's scene under the script's drawing.
        canvas.Clear(Color.DarkSlateGray)
    End Sub

    ' Takes the rectangle's centre, not its corner.
    Public Sub DrawRectangle(centreX As Single, centreY As Single, width As Single, height As Single, colour As Color)
        Using brush As New SolidBrush(colour)
            canvas.FillRectangle(brush, centreX - width / 2, centreY - height / 2, width, height)
        End Using
    End Sub

    ' Draws the texture over the rectangle, its colours multiplied by the tint.
    Public Sub DrawSprite(texture As Texture, rectangle As RectangleF, tint As Color)
        Dim matrix As New ColorMatrix() With {.Matrix00 = tint.R / 255, .Matrix11 = tint.G / 255, .Matrix22 = tint.B / 255, .Matrix33 = tint.A / 255}
        Using attributes As New ImageAttributes()
            attributes.SetColorMatrix(matrix)
            canvas.DrawImage(texture.Image, System.Drawing.Rectangle.Round(rectangle), 0, 0, texture.Image.Width, texture.Image.Height, GraphicsUnit.Pixel, attributes)
        End Using
    End Sub

    Public Sub DrawText(text As String, x As Single, y As Single, colour As Color)
        Using brush As New SolidBrush(colour), font As New Font(FontFamily.GenericSansSerif, 12)
            canvas.DrawString(text, font, brush, x, y)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        canvas.Dispose()
    End Sub
End Class
