' Stand-in for WebSupergoo.ABCpdf8, the outside HTML-to-PDF renderer used by PDF.PrintPDF (Printing.vb).
' Not a renderer: it writes a valid, simple PDF that holds the text of the HTML it was given (tags stripped),
' laid out in the current rectangle and carried on page by page. Only the members PrintPDF calls.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.WebSupergoo.ABCpdf8

    Public Class XRect
        Public Left, Bottom, Right, Top As Double
        ' "x1 y1 x2 y2" (spaces or commas), in points from the bottom-left corner.
        Public Property [String] As String
            Get
                Return String.Join(" ", {Left, Bottom, Right, Top}.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
            End Get
            Set(value As String)
                Dim p = value.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray()
                Left = p(0) : Bottom = p(1) : Right = p(2) : Top = p(3)
            End Set
        End Property
        Public Sub Move(dx As Double, dy As Double)
            Left += dx : Right += dx : Bottom += dy : Top += dy
        End Sub
    End Class

    Public Class XColor
        Public Property [String] As String = "0 0 0"
        Public Property Alpha As Integer = 255
    End Class

    Public Class XTextStyle
        Public Property Justification As Double
        Public Property Bold As Boolean
        Public Property Size As Double = 10
    End Class

    Public Class XTransform
        Friend Matrix As String = ""
        Public Sub Rotate(angle As Double, x As Double, y As Double)
            Dim r = -angle * Math.PI / 180 ' clockwise degrees
            Dim c = Math.Cos(r), s = Math.Sin(r)
            Matrix = String.Format(CultureInfo.InvariantCulture, "{0:0.####} {1:0.####} {2:0.####} {3:0.####} {4:0.##} {5:0.##} cm ", c, s, -s, c, x - c * x + s * y, y - s * x - c * y)
        End Sub
    End Class

    Public Class Doc
        Public ReadOnly MediaBox As New XRect With {.Right = 612, .Top = 792}
        Public ReadOnly Rect As New XRect With {.Right = 612, .Top = 792}
        Public ReadOnly Color As New XColor
        Public ReadOnly TextStyle As New XTextStyle
        Public ReadOnly Transform As New XTransform
        Public Property Font As Integer

        Private ReadOnly _pages As New List(Of StringBuilder)
        Private ReadOnly _chains As New List(Of List(Of String))

        ' The current page (1-based); PageNumber is the same.
        Public Property Page As Integer
        Public Property PageNumber As Integer
            Get
                Return Page
            End Get
            Set(value As Integer)
                Page = value
            End Set
        End Property
        Public ReadOnly Property PageCount As Integer
            Get
                Return _pages.Count
            End Get
        End Property

        Public Function AddPage() As Integer
            _pages.Add(New StringBuilder)
            Page = _pages.Count
            Return Page
        End Function

        Public Function AddFont(name As String) As Integer
            Return 1
        End Function

        ' Lays the text of the HTML into Rect; what does not fit stays in a chain when paged is True.
        Public Function AddImageHtml(html As String, paged As Boolean, width As Integer, disableCache As Boolean) As Integer
            _chains.Add(Wrap(HtmlToText(html)))
            Dim id = _chains.Count
            Place(id)
            If Not paged Then _chains(id - 1).Clear()
            Return id
        End Function

        Public Function Chainable(id As Integer) As Boolean
            Return id > 0 AndAlso _chains(id - 1).Count > 0
        End Function

        Public Function AddImageToChain(id As Integer) As Integer
            Place(id)
            Return id
        End Function

        Public Sub Flatten()
        End Sub

        Public Function AddText(text As String) As Integer
            Dim size = TextStyle.Size
            Dim w = TextWidth(text, size)
            Dim x = Rect.Left + (Rect.Right - Rect.Left - w) * TextStyle.Justification
            Dim rgb = Color.String.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) (Double.Parse(v, CultureInfo.InvariantCulture) / 255).ToString("0.###", CultureInfo.InvariantCulture))
            CurrentPage().AppendFormat(CultureInfo.InvariantCulture, "q {0}{1} rg BT /{2} {3} Tf {4:0.##} {5:0.##} Td ({6}) Tj ET Q" & vbLf,
                                       Transform.Matrix, String.Join(" ", rgb), If(TextStyle.Bold, "F2", "F1"), size, x, Rect.Top - size, Escape(text))
            Return 1
        End Function

        Public Function GetData() As Byte()
            If _pages.Count = 0 Then AddPage()
            Dim out As New IO.MemoryStream
            Dim offsets As New List(Of Long)
            Dim n = _pages.Count
            Dim write = Sub(s As String)
                            Dim b = Encoding.GetEncoding(1252).GetBytes(s)
                            out.Write(b, 0, b.Length)
                        End Sub
            Dim obj = Sub(body As String)
                          offsets.Add(out.Position)
                          write(String.Format("{0} 0 obj" & vbLf & "{1}" & vbLf & "endobj" & vbLf, offsets.Count, body))
                      End Sub
            write("%PDF-1.4" & vbLf)
            ' 1 catalog, 2 pages, 3-4 fonts, then page and content pairs
            obj("<< /Type /Catalog /Pages 2 0 R >>")
            obj(String.Format("<< /Type /Pages /Count {0} /Kids [{1}] >>", n, String.Join(" ", Enumerable.Range(0, n).Select(Function(i) (5 + 2 * i) & " 0 R"))))
            obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            obj("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>")
            For i = 0 To n - 1
                obj(String.Format("<< /Type /Page /Parent 2 0 R /MediaBox [{0}] /Resources << /Font << /F1 3 0 R /F2 4 0 R >> >> /Contents {1} 0 R >>", MediaBox.String, 6 + 2 * i))
                Dim content = _pages(i).ToString()
                obj(String.Format("<< /Length {0} >>" & vbLf & "stream" & vbLf & "{1}endstream", Encoding.GetEncoding(1252).GetByteCount(content), content))
            Next
            Dim xref = out.Position
            write(String.Format("xref" & vbLf & "0 {0}" & vbLf & "0000000000 65535 f " & vbLf, offsets.Count + 1))
            For Each o In offsets
                write(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            write(String.Format("trailer" & vbLf & "<< /Size {0} /Root 1 0 R >>" & vbLf & "startxref" & vbLf & "{1}" & vbLf & "%%EOF" & vbLf, offsets.Count + 1, xref))
            Return out.ToArray()
        End Function

        Private Const HtmlSize As Double = 10, Leading As Double = 12

        Private Function CurrentPage() As StringBuilder
            If _pages.Count = 0 Then AddPage()
            Return _pages(Math.Max(1, Math.Min(Page, _pages.Count)) - 1)
        End Function

        ' Writes as many lines of the chain as fit in Rect on the current page.
        Private Sub Place(id As Integer)
            Dim lines = _chains(id - 1)
            Dim page = CurrentPage()
            Dim y = Rect.Top - Leading
            While lines.Count > 0 AndAlso y >= Rect.Bottom
                page.AppendFormat(CultureInfo.InvariantCulture, "BT /F1 {0} Tf {1:0.##} {2:0.##} Td ({3}) Tj ET" & vbLf, HtmlSize, Rect.Left, y, Escape(lines(0)))
                lines.RemoveAt(0)
                y -= Leading
            End While
        End Sub

        Private Function Wrap(text As String) As List(Of String)
            Dim chars = Math.Max(10, CInt((Rect.Right - Rect.Left) / (HtmlSize * 0.5)))
            Dim result As New List(Of String)
            For Each para In text.Split(ChrW(10))
                Dim line = ""
                For Each word In para.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If line.Length > 0 AndAlso line.Length + 1 + word.Length > chars Then
                        result.Add(line) : line = ""
                    End If
                    line = If(line.Length > 0, line & " " & word, word)
                Next
                result.Add(line)
            Next
            While result.Count > 0 AndAlso result(result.Count - 1) = ""
                result.RemoveAt(result.Count - 1)
            End While
            Return result
        End Function

        Private Shared Function HtmlToText(html As String) As String
            Dim s = Regex.Replace(If(html, ""), "<(script|style|head)[^>]*>.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "\s+", " ")
            s = Regex.Replace(s, "<(br|/p|/div|/tr|/h[1-6]|/li|/table)\b[^>]*>", ChrW(10), RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "</t[dh]\s*>", " ", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "<[^>]*>", "")
            Return Web.HttpUtility.HtmlDecode(s).Replace(ChrW(160), " "c)
        End Function

        Private Shared Function TextWidth(text As String, size As Double) As Double
            Return text.Length * size * 0.55
        End Function

        Private Shared Function Escape(text As String) As String
            Dim sb As New StringBuilder
            For Each c In text
                If c = "("c OrElse c = ")"c OrElse c = "\"c Then sb.Append("\"c)
                sb.Append(If(AscW(c) > 255, "?"c, c))
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
