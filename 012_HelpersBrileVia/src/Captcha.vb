' Renders a distorted text image as a web control. On each Load it builds a bitmap from the width,
' height and text set beforehand, and exposes it through Image until the control is disposed.
' GenerateImage fills a confetti background, shrinks the font until the text fits the width, and
' warps the text outline with a random perspective. It then paints the outline and scattered
' ellipses with a darker hatch. Templates holds an ITemplate that builds a small edit table for a
' grid.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.ComponentModel
Imports System.Web.UI

<ToolboxData("<{0}:Captcha runat=server></{0}:Captcha>")> _
Public Class Captcha
    Inherits WebControls.WebControl

    ''' <summary>
    ''' Holds the last generated bitmap. It is replaced on every Load and disposed with the control,
    ''' so callers must not keep using it after disposal.
    ''' </summary>
    Dim m_image As Bitmap
    Public ReadOnly Property Image() As Bitmap
        Get
            Return Me.m_image
        End Get
    End Property

    ''' <summary>
    ''' Text, width and height are write-only inputs read only by GenerateImage, so they must be set
    ''' before Load fires.
    ''' </summary>
    Dim m_text As String
    Dim m_width As Integer
    Public WriteOnly Property CaptchaWidth() As Integer
        Set(ByVal value As Integer)
            Me.m_width = value
        End Set
    End Property
    Dim m_height As Integer
    Public WriteOnly Property CaptchaHeight() As Integer
        Set(ByVal value As Integer)
            Me.m_height = value
        End Set
    End Property

    Public WriteOnly Property CaptchaText() As String
        Set(ByVal value As String)
            Me.m_text = value
        End Set
    End Property
    Private familyName As String
    Private random As New Random

    Private Sub Captcha_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Me.m_image IsNot Nothing Then Me.m_image.Dispose()
    End Sub

    Private Sub Captcha_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.GenerateImage()
    End Sub

    Private Sub GenerateImage()

        Dim bitmap As New Bitmap(m_width, m_height, Imaging.PixelFormat.Format32bppArgb)
        Dim gfx As Graphics = Graphics.FromImage(bitmap)

        gfx.SmoothingMode = SmoothingMode.AntiAlias
        Dim rect As New Rectangle(0, 0, m_width, m_height)
        Dim hatchBrush As New HatchBrush(HatchStyle.SmallConfetti, _
              Color.LightGray, Color.White)
        gfx.FillRectangle(hatchBrush, rect)

        Dim size As SizeF
        ' Starts one point above the rectangle height because the loop decrements before first
        ' use. For a height of 50 the first font tried is 50 points, then 49, and so on until the
        ' measured text width fits inside rect.
        Dim fontSize As Single = rect.Height + 1
        Dim font As Font
        Dim format As StringFormat

        Do
            fontSize -= 1
            If font IsNot Nothing Then font.Dispose()
            font = New Font(familyName, fontSize, FontStyle.Bold)
            size = gfx.MeasureString(m_text, font)
        Loop While size.Width > rect.Width

        format = New StringFormat()
        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center

        Dim path As New GraphicsPath
        path.AddString(m_text, font.FontFamily, CInt(font.Style), font.Size, rect, format)
        Dim v As Single = 4.0F
        ' Each corner moves inward by a random amount up to a quarter of the side. For width 200,
        ' random.Next(200)/4 lies between 0 and 49.75, so the top-left x falls in 0..49.75 and the
        ' top-right x in 150.25..200.
        Dim points As PointF() = New PointF() {New PointF(random.Next(rect.Width) / v, random.Next(rect.Height) / v), _
             New PointF(rect.Width - random.Next(rect.Width) / v, random.Next(rect.Height) / v), _
             New PointF(random.Next(rect.Width) / v, rect.Height - random.Next(rect.Height) / v), _
             New PointF(rect.Width - random.Next(rect.Width) / v, rect.Height - random.Next(rect.Height) / v)}
        Dim matrix As New Matrix()
        ' Translating by zero keeps the identity matrix, so Warp applies only the perspective
        ' mapping of rect onto points.
        matrix.Translate(0.0F, 0.0F)
        path.Warp(points, rect, matrix, WarpMode.Perspective, 0.0F)

        hatchBrush.Dispose()
        hatchBrush = New HatchBrush(HatchStyle.LargeConfetti, _
             Color.LightGray, Color.DarkGray)
        gfx.FillPath(hatchBrush, path)
        Dim m As Integer = Math.Max(rect.Width, rect.Height)
        ' The noise count scales with area. A 200 by 50 image gives 10000/30, which rounds to 333
        ' ellipses, each 0 to m/50 minus one pixels wide and high, here 0 to 3.
        For i As Integer = 0 To CInt(rect.Width * rect.Height / 30.0F) - 1
            Dim x As Integer = random.Next(rect.Width)
            Dim y As Integer = random.Next(rect.Height)
            Dim w As Integer = random.Next(CInt(m / 50))
            Dim h As Integer = random.Next(CInt(m / 50))
            gfx.FillEllipse(hatchBrush, x, y, w, h)
        Next i

        ' The bitmap is the only object kept; everything used to draw on it is released before it
        ' is stored.
        font.Dispose()
        format.Dispose()
        path.Dispose()
        matrix.Dispose()
        hatchBrush.Dispose()
        gfx.Dispose()

        m_image = bitmap
    End Sub

End Class


Public Class Templates

    Public Class RadGridEditCameras
        Implements ITemplate

        Private _cam_nr As String
        Private _cam_ctp_id As String
        Private _cam_bez As String
        Private _cam_ip As String
        Private _cam_username As String
        Private _cam_password As String

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Builds a single-row table holding a label and a three-character text box prefilled from
        ''' _cam_nr, then adds the table to the container.
        ''' </summary>
        Public Sub InstantiateIn(ByVal container As Control) Implements ITemplate.InstantiateIn

            Dim innerTable As New WebControls.Table()
            innerTable.CellPadding = 0
            innerTable.CellSpacing = 0

            'nr.
            Dim row As New WebControls.TableRow()
            Dim cell As New WebControls.TableCell()
            cell.Text = "Nr.:"
            row.Cells.Add(cell)
            cell = New WebControls.TableCell()
            Dim tBox As New WebControls.TextBox()
            tBox.CssClass = "tBox"
            tBox.Text = Me._cam_nr
            tBox.Columns = 1
            tBox.MaxLength = 3
            cell.Controls.Add(tBox)
            row.Cells.Add(cell)
            innerTable.Rows.Add(row)

            container.Controls.Add(innerTable)
        End Sub
    End Class

End Class
