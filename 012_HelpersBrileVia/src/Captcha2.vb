Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' The captcha image that Common.Captcha sends: the code drawn character by character, each
''' slightly turned and filled with a hatch of text and text-noise colour, over a noisy background and with noise
''' over the text. Image keeps the bitmap until Dispose.
''' </summary>
Public Class Captcha2
    Implements IDisposable

    Private m_image As Bitmap
    Private random As New Random

    Public ReadOnly Property Image() As Bitmap
        Get
            Return m_image
        End Get
    End Property

    Public Sub New(ByVal code As String, ByVal width As Integer, ByVal height As Integer, ByVal fontFamily As String, ByVal fontSize As Single)
        Me.New(code, width, height, fontFamily, fontSize, Color.White, Color.LightGray, Color.DarkSlateGray, Color.Gray)
    End Sub

    Public Sub New(ByVal code As String, ByVal width As Integer, ByVal height As Integer, ByVal fontFamily As String, ByVal fontSize As Single, _
                   ByVal bgColor As Color, ByVal bgNoiseColor As Color, ByVal textColor As Color, ByVal textNoiseColor As Color)
        m_image = New Bitmap(width, height, Imaging.PixelFormat.Format32bppArgb)
        Using gfx As Graphics = Graphics.FromImage(m_image)
            gfx.SmoothingMode = SmoothingMode.AntiAlias
            Using bg As New HatchBrush(HatchStyle.SmallConfetti, bgNoiseColor, bgColor)
                gfx.FillRectangle(bg, 0, 0, width, height)
            End Using

            'text: the font shrinks from fontSize until the code fits; the characters share the width, each turned by up to 15 degrees
            Dim fnt As New Font(fontFamily, fontSize, FontStyle.Bold)
            Do While fontSize > 1 AndAlso (gfx.MeasureString(code, fnt).Width > width OrElse gfx.MeasureString(code, fnt).Height > height)
                fontSize -= 1
                fnt.Dispose() : fnt = New Font(fontFamily, fontSize, FontStyle.Bold)
            Loop
            Using brush As New HatchBrush(HatchStyle.LargeConfetti, textColor, textNoiseColor)
                Dim chars As Char() = If(code, "").ToCharArray
                Dim stepX As Single = width / Math.Max(1, chars.Length)
                For i As Integer = 0 To chars.Length - 1
                    Dim size As SizeF = gfx.MeasureString(chars(i), fnt)
                    gfx.ResetTransform()
                    gfx.TranslateTransform(stepX * i + stepX / 2, height / 2.0F)
                    gfx.RotateTransform(random.Next(-15, 16))
                    gfx.DrawString(chars(i), fnt, brush, -size.Width / 2, -size.Height / 2)
                Next
                gfx.ResetTransform()
            End Using
            fnt.Dispose()

            'noise over the text: lines and dots
            Using pen As New Pen(textNoiseColor, 1), dots As New SolidBrush(textNoiseColor)
                For i As Integer = 0 To 4
                    gfx.DrawLine(pen, random.Next(width), random.Next(height), random.Next(width), random.Next(height))
                Next
                For i As Integer = 0 To CInt(width * height / 40) - 1
                    gfx.FillRectangle(dots, random.Next(width), random.Next(height), 1, 1)
                Next
            End Using
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_image IsNot Nothing Then m_image.Dispose()
        m_image = Nothing
    End Sub
End Class
