' Builds markup strings for style blocks, stylesheet links and a favicon link, and injects them
' into the page that is handling the current request. Header injection needs the current handler
' to be a Page with a server-side head, because Page.Header is used. The _body variants go through
' ClientScript instead, which renders inside the form rather than in the head.
Imports System.Text
Imports System.Web

Public Class Styles
    Public Shared Function SetStyleTag(css As String) As String
        ' The tag is preceded by a carriage return and a tab. For css "a{}" the result is CR, TAB,
        ' "<style ...>", CR, TAB, "a{}", CR, "</style>".
        Return String.Format("{0}{1}<style type=""text/css"" rel=""stylesheet"">{0}{1}{2}{0}</style>", vbCr, vbTab, css)
    End Function
    Public Shared Function SetStyleTag(css As StringBuilder) As String
        Return SetStyleTag(css.ToString)
    End Function
    Public Shared Function SetStyleFileTag(fileURL As String) As String
        Return String.Format("{0}{1}<link href=""{2}"" rel=""stylesheet"" type=""text/css"" />", vbCr, vbTab, fileURL)
    End Function

    Public Shared Sub RegisterStyleBlock(css As String, Optional key As String = "")
        Dim page As Web.UI.Page = HttpContext.Current.CurrentHandler
        If key = "" Then key = Common.NewGUID(8)

        Dim l As New Web.UI.WebControls.Literal()
        l.Text = SetStyleTag(css)

        ' Each call adds a new Literal, so registering the same CSS twice emits it twice in the
        ' head.
        page.Header.Controls.Add(l)
    End Sub
    Public Shared Sub RegisterStyleBlock(css As StringBuilder, Optional key As String = "")
        RegisterStyleBlock(css.ToString, key)
    End Sub

    Public Shared Sub RegisterStyleBlock_body(css As String, Optional key As String = "")
        Dim page As Web.UI.Page = HttpContext.Current.CurrentHandler
        If key = "" Then key = Common.NewGUID(8)

        ' ClientScript ignores a second block with the same type and key, so passing an explicit
        ' key makes a repeated registration emit only once.
        page.ClientScript.RegisterClientScriptBlock(page.GetType, key, SetStyleTag(css))
    End Sub
    Public Shared Sub RegisterStyleBlock_body(css As StringBuilder, Optional key As String = "")
        RegisterStyleBlock_body(css.ToString, key)
    End Sub

    Public Shared Sub RegisterStyleFile(fileURL As String, Optional key As String = "")
        Dim page As Web.UI.Page = HttpContext.Current.CurrentHandler
        If key = "" Then key = Common.NewGUID(8)

        Dim l As New Web.UI.WebControls.Literal()
        l.Text = SetStyleFileTag(fileURL)

        page.Header.Controls.Add(l)
    End Sub

    Public Shared Sub RegisterFavIcon(iconURL As String)
        Dim page As Web.UI.Page = HttpContext.Current.CurrentHandler

        Dim l As New Web.UI.WebControls.Literal()
        ' Adds another Literal on every call, like the style helpers above.
        l.Text = String.Format("{0}{1}<link rel=""shortcut icon"" href=""{2}"" />", vbCr, vbTab, iconURL)

        page.Header.Controls.Add(l)
    End Sub

End Class
