' Builds the stylesheet for a modal overlay and window and hands it to Styles.RegisterStyleBlock
' with an empty key; the given image URL becomes the close button's background.
Imports System.Text

Public Class Modal
    Public Shared Sub ModalCSS(ByVal urlImgClose As String)
        Dim sb As New StringBuilder

        sb.Append("html, body{")
        sb.Append(" margin:0; padding:0;")
        sb.Append("}")
        sb.Append(".modal-overlay{")
        ' The overlay sits at z-index 101, one below the window's 102, so the window stays above
        ' the dimmed page.
        sb.Append(" position:fixed; z-index:101; top:0; right:0; bottom:0; left:0; width:100%; height:100%; margin:0;padding:0;")
        sb.Append(" background:#000000; opacity:.75; filter: alpha(opacity=75); -moz-opacity: 0.75;")
        sb.Append("}")
        sb.Append("* html .modal-overlay{")
        sb.Append(" position: absolute;")
        sb.Append(" height: expression(document.body.scrollHeight > document.body.offsetHeight ? document.body.scrollHeight : document.body.offsetHeight + 'px');")
        sb.Append("}")
        sb.Append(".modal-window{")
        sb.Append(" position:fixed; z-index:102; left:50%; top:50%; margin:0; padding:0;")
        sb.Append("}")
        sb.Append("* html .modal-window{")
        sb.Append(" position:absolute;")
        sb.Append("}")
        sb.Append(".close-window{")
        ' Offsets of -15px, half the 30px size, centre the button on the window's top-right
        ' corner; the large negative text indent moves any text out of view.
        sb.Append(" position:absolute; overflow:hidden; cursor:pointer; width:30px; height:30px; right:-15px; top:-15px; text-indent:-99999px;")
        sb.AppendFormat(" background:transparent url('{0}') no-repeat scroll right top;", urlImgClose)
        sb.Append("}")

        Styles.RegisterStyleBlock(sb, "")
    End Sub
End Class
