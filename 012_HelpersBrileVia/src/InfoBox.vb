''' <summary>
''' Generates client-side CSS and jQuery code for a sliding notification bar, and queues calls that
''' show it with HTML content. Init builds the bar's style classes and the hideInfobox and
''' showInfobox script functions, then registers both blocks. ShowInfobox emits a startup call to
''' showInfobox, so Init must have registered those functions on the same page, and the page needs
''' jQuery loaded as $.
''' </summary>
Public Class InfoBox
    ''' <summary>
    ''' Only two distinct values exist, Info = 0 and Error = 1; every other member is an alias of
    ''' one of them, and the script only tests type==0, so any Info alias picks the info class and
    ''' anything else picks the error class.
    ''' </summary>
    Public Enum InfoBoxType
        Info
        [Error]
        information = Info
        InfoBox_Info = Info
        CONFIRMATION = Info
        Warning = [Error]
        WarningBox = [Error]
        InfoBox_Error = [Error]
    End Enum

    ''' <summary>
    ''' Infobox initialitation
    ''' </summary>
    ''' <param name="speed">Default = 1 sec</param>
    ''' <param name="className_infobox">Default = infobox</param>
    ''' <param name="className_info">Default = info</param>
    ''' <param name="className_error">Default = error</param>
    Public Shared Sub Init(Optional ByVal speed As Double = 1, Optional ByVal className_infobox As String = "infobox", _
                           Optional ByVal className_info As String = "info", Optional ByVal className_error As String = "error", _
                           Optional ByVal bgImage_info As String = "", Optional ByVal bgImage_error As String = "")
        'JS Scripts
        Dim JSCode As New Text.StringBuilder
        Dim CSSCode As New Text.StringBuilder
        Dim newLine As String = Environment.NewLine

        'CSS STYLE
        CSSCode.AppendFormat(".{0} {{", className_infobox)
        CSSCode.Append("width: 100%;")
        CSSCode.Append("border: 1px solid;")
        CSSCode.Append("color: #fff;") ' white
        ' The 64px left padding leaves room for the optional background icon drawn at 8px 8px.
        CSSCode.Append("padding: 32px 16px 16px 64px;")
        CSSCode.Append("position: fixed;")
        CSSCode.Append("}")

        'INFO STYLE
        CSSCode.AppendFormat(".{0} {{", className_info)
        CSSCode.Append("background-color: #61b832;") ' green
        CSSCode.Append("border-color: #55a12c;") ' dark-green
        If bgImage_info > "" Then
            CSSCode.AppendFormat("background-image: url({0});", bgImage_info)
            CSSCode.Append("background-position: 8px 8px;")
            CSSCode.Append("background-repeat: no-repeat;")
        End If
        CSSCode.Append("}")

        'ERROR STYLE
        CSSCode.AppendFormat(".{0} {{", className_error)
        CSSCode.Append("background-color: #de4343;") ' red 
        CSSCode.Append("border-color: #c43d3d;") ' dark-red
        If bgImage_error > "" Then
            CSSCode.AppendFormat("background-image: url({0});", bgImage_error)
            CSSCode.Append("background-position: 8px 8px;")
            CSSCode.Append("background-repeat: no-repeat;")
        End If
        CSSCode.Append("}")

        'JAVASCRIPT Definitions
        'JAVASCRIPT Function : hideInfobox()
        JSCode.Append(newLine & "function hideInfobox() {")
        JSCode.AppendFormat(newLine & "  $('.{0}').css('top', - $('.{0}').outerHeight());", className_infobox)
        JSCode.Append(newLine & "}")

        'JAVASCRIPT Function : showInfobox(html, type, timeout)
        JSCode.Append(newLine & "function showInfobox(html, type, timeout) {")
        JSCode.Append(newLine & "        hideInfobox();")
        ' The speed is in seconds and jQuery wants milliseconds, so the default 1 becomes a 1000
        ' ms slide-in.
        JSCode.AppendFormat(newLine & "  $('.{0}').animate({{top:'0'}}, {1});", className_infobox, speed * 1000)
        ' The opposite class is removed before the matching one is added, so a bar reused for a
        ' new message never carries both colours; type 0 gives the info class, any other value
        ' gives the error class.
        JSCode.AppendFormat(newLine & "  $('.{0}').removeClass((type==0) ? '{1}' : '{2}');", className_infobox, className_error, className_info)
        JSCode.AppendFormat(newLine & "  $('.{0}').addClass((type==0) ? '{1}' : '{2}');", className_infobox, className_info, className_error)
        JSCode.AppendFormat(newLine & "  $('.{0}').html(html);", className_infobox)
        ' The timeout arrives in milliseconds; 0 or less skips the auto-hide, so the bar stays
        ' until it is clicked.
        JSCode.Append(newLine & "        if (timeout>0) {")
        JSCode.Append(newLine & "            setTimeout(function() {")
        ' The hide animation runs at twice the show duration, so speed 1 slides out over 2000 ms.
        JSCode.AppendFormat(newLine & "          $('.{0}').animate({{top: -$('.{0}').outerHeight()}}, {1});", className_infobox, speed * 1000 * 2) ' x2 to support pages under the infobox
        JSCode.Append(newLine & "            }, timeout);")
        JSCode.Append(newLine & "        }")
        JSCode.Append(newLine & "}")

        ' On document ready a single bar div is appended to body. A click slides it up by its own
        ' height, and hideInfobox parks it just above the viewport until the first message.
        JSCode.Append(newLine & "$(function(){")
        JSCode.Append(newLine & "    $('<div/>')")
        JSCode.AppendFormat(newLine & "  .addClass('{0}')", className_infobox)
        JSCode.Append(newLine & "        .appendTo($('body'))")
        JSCode.Append(newLine & "        .click(function(){")
        JSCode.AppendFormat(newLine & "      $(this).animate({{top: -$(this).outerHeight()}}, {0});", speed * 1000)
        JSCode.Append(newLine & "        });")
        JSCode.Append(newLine & "        hideInfobox();")
        JSCode.Append(newLine & "});")

        'Registers CSS styles
        Styles.RegisterStyleBlock(CSSCode, "css_obnorel_framework_infobox")
        'Registers JS scripts
        Scripts.RegisterBlockHeader(JSCode.ToString, "js_obnorel_framework_infobox")
    End Sub

    ''' <summary>
    ''' Displays infobox (with initial time)
    ''' </summary>
    Public Shared Sub ShowInfobox(ByVal html As String, ByVal type As InfoBoxType, Optional ByVal timeout As Double = 0)
        Dim JS As Text.StringBuilder = New Text.StringBuilder()
        JS.Append("$(function(){")
        ' JavaScriptStringEncode escapes the HTML so it fits inside the single-quoted literal; the
        ' enum is passed as 0 or 1, and the timeout in seconds becomes milliseconds, so 2.5 yields
        ' 2500.
        JS.AppendFormat("showInfobox('{0}', {1}, {2});", Web.HttpUtility.JavaScriptStringEncode(html), CInt(type), timeout * 1000)
        JS.Append("});")
        Scripts.RegStartupScript(JS.ToString, "")

        'Shows infobox
        Dim page As Web.UI.Page = Web.HttpContext.Current.CurrentHandler
        Web.UI.ScriptManager.RegisterStartupScript(page, page.GetType, "", JS.ToString, True)
    End Sub
End Class
