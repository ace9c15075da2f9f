' Generates jQuery UI dialog scripts on the server and registers them on the current page, mostly
' through Scripts.RegisterBlockHeader. InfoBox.Init emits a global showInfobox function under a
' fixed key, and InfoBox.ShowInfoBox emits a call to that function, so a page using ShowInfoBox
' also needs the Init script. The other methods each build a self-contained script: a confirm
' dialog on a control's click, an alert shown on load, a page-locking overlay, and turning an
' existing element into a hidden dialog kept inside the form. Several builders strip every space
' and line break first and only then substitute a placeholder, so that text keeps its spaces.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class jQueryUI
    Public Class InfoBox
        ''' <summary>
        ''' The values 0 and 1 match the literals tested inside the generated showInfobox; any other
        ''' value, such as Info = 2, gets the blue info styling.
        ''' </summary>
        Public Enum InfoBoxType As Integer
            [Error] = 0
            OK
            Info
        End Enum

        ''' <summary>
        ''' Defines the client function showInfobox(html, type, url, timeout), which is the only
        ''' script that ShowInfoBox's output depends on. The three image URLs become the dialog's
        ''' background icon, and the client picks one by type.
        ''' </summary>
        Public Shared Sub Init(ByVal buttonText As String, ByVal bgInfo As String, ByVal bgOK As String, ByVal bgError As String)
            Dim sb As New StringBuilder()
            Dim l As String = Environment.NewLine

            ' The dialog is stored in a page-wide variable so the timeout callback can close it;
            ' each call overwrites it, so a pending timer closes the most recently opened box.
            sb.Append(l + "var $showInfoBoxDialog;")                      '@NEWLINE
            sb.Append(l + "function showInfobox(html, type, url, timeout) {")  '@NEWLINE
            sb.Append(l + "  $showInfoBoxDialog = $('<div />')")               '@NEWLINE
            sb.Append(l + "    .appendTo('body')")                      '@NEWLINE
            sb.Append(l + "    .empty()")                               '@NEWLINE
            sb.Append(l + "    .html(html)")                            '@NEWLINE
            sb.Append(l + "    .dialog({")                              '@NEWLINE
            sb.Append(l + "        autoOpen: true,")                    '@NEWLINE
            sb.Append(l + "        modal: true,")                       '@NEWLINE
            sb.Append(l + "        bgiframe: true,")                    '@NEWLINE
            sb.Append(l + "        resizable: false,")                  '@NEWLINE
            sb.Append(l + "        draggable: false,")                  '@NEWLINE
            sb.Append(l + "        zIndex: 10000,")                     '@NEWLINE
            sb.Append(l + "        buttons: {")                         '@NEWLINE
            ' buttonText becomes an unquoted object key, so it has to be a valid JavaScript
            ' identifier such as OK; it is also the button's label.
            sb.AppendFormat(l + "      {0}: function() {{", buttonText)   '@NEWLINES
            ' With a non-empty url, the button navigates with location.replace, which leaves no
            ' history entry for the current page, and then closes the box.
            sb.Append(l + "                if (url && url>'') window.location.replace(url);")  '@NEWLINE
            sb.Append(l + "                $(this).dialog('close');")   '@NEWLINE
            sb.Append(l + "            }")                              '@NEWLINE
            sb.Append(l + "        }")                                  '@NEWLINE
            sb.Append(l + "    });")                                    '@NEWLINE
            sb.Append(l + "    var bgColor = '';")                      '@NEWLINE
            sb.Append(l + "    var borderColor = '';")                  '@NEWLINE
            sb.Append(l + "    var bgImage = '';")                      '@NEWLINE
            ' Type 1 (OK) gets green colours and the OK icon, type 0 (Error) gets red and the
            ' error icon, and anything else gets blue and the info icon.
            sb.AppendFormat(l + "  if (type=={0}) {{", 1)        '@NEWLINE
            sb.Append(l + "            bgColor='#ccebd6';")         '@NEWLINE
            sb.Append(l + "            borderColor='#005c1f';")     '@NEWLINE
            sb.AppendFormat(l + "      bgImage='{0}';", bgOK)     '@NEWLINE
            sb.AppendFormat(l + "  }} else if (type=={0}) {{", 0)   '@NEWLINE
            sb.Append(l + "            bgColor='#e9cccc';")         '@NEWLINE
            sb.Append(l + "            borderColor='#930000';")     '@NEWLINE
            sb.AppendFormat(l + "      bgImage='{0}';", bgError)  '@NEWLINE
            sb.Append(l + "        } else {")                       '@NEWLINE
            sb.Append(l + "            bgColor='#e6e6fa';")         '@NEWLINE
            sb.Append(l + "            borderColor='#00008f';")     '@NEWLINE
            sb.AppendFormat(l + "      bgImage='{0}';", bgInfo)   '@NEWLINE
            sb.Append(l + "        }")                              '@NEWLINE
            ' These selectors are not limited to the new box, so the hidden title bar and the
            ' colours apply to every jQuery UI dialog on the page at that moment.
            sb.Append(l + "    $('.ui-dialog-titlebar').hide();")       '@NEWLINE
            sb.Append(l + "    $('.ui-dialog').css({'padding':'0', 'font-size':'100%'});") '@NEWLINE
            ' The icon sits 5px from the top left corner, and the 58px left padding keeps the text
            ' clear of it.
            sb.Append(l + "    $('.ui-dialog-content').css({'background':'url('+ bgImage +') no-repeat 5px 5px', 'padding':'20px 4px 20px 58px'});") '@NEWLINE
            sb.Append(l + "    $('.ui-widget-content').css({'background-color':bgColor, 'border-color':borderColor});") '@NEWLINE
            sb.Append(l + "    $('.ui-dialog-buttonpane').css({'border-top':'none 0px transparent', 'margin':'0', 'padding':'10px 0 0 0'});")  '@NEWLINE
            sb.Append(l + "    if (timeout>0>'') ")                     '@NEWLINE
            ' After timeout milliseconds, the same navigation as the button runs, and then the box
            ' closes.
            sb.Append(l + "        setTimeout( function(){")            '@NEWLINE
            sb.Append(l + "            if (url && url>'') window.location.replace(url);") '@NEWLINE
            sb.Append(l + "            $showInfoBoxDialog.dialog('close');") '@NEWLINE
            sb.Append(l + "        }, timeout);")                       '@NEWLINE
            sb.Append(l + "}")                                          '@NEWLINE

            Scripts.RegisterBlockHeader(sb.ToString(), "js_obnorel_framework_jqueryui_infobox")
        End Sub

        ''' <summary>
        ''' Emits a startup call to showInfobox with the given arguments. timeout is given in
        ''' seconds and converted to milliseconds, so 2.5 becomes 2500.
        ''' </summary>
        Public Shared Sub ShowInfoBox(ByVal html As String, ByVal type As InfoBoxType, ByVal url As String, ByVal timeout As Double, ByVal registerWithScriptManager As Boolean)
            Dim sb As New StringBuilder()
            Dim l as String = Environment.NewLine
            ' Because the array is String(), type is converted to its numeric text (OK to "1"),
            ' and timeout * 1000 is converted to text as well. html and url go between single
            ' quotes without escaping, so they must not contain single quotes or line breaks.
            Dim prms As String() = {html, type, url, timeout * 1000}
            sb.AppendLine()
            sb.AppendFormat("$(function(){{showInfobox('{0}', {1}, '{2}', {3})}});", prms)
            sb.AppendLine()

            ' This path uses ScriptManager.RegisterStartupScript, which also delivers scripts
            ' during asynchronous partial postbacks. A new Guid gives each call its own key, so
            ' several boxes in one request do not replace each other, and True wraps the code in
            ' script tags.
            If registerWithScriptManager Then
                Dim p As Page = CType(HttpContext.Current.CurrentHandler, Page)
                ScriptManager.RegisterStartupScript(p, p.GetType(), Guid.NewGuid().ToString(), sb.ToString(), True)
            Else
                Scripts.RegisterClientScriptBlock(sb.ToString(), "")
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Binds a click handler to the control that cancels its default action and opens a modal
    ''' dialog with a confirm and a cancel button. When DoPostbak is set, confirm posts back with
    ''' the control's UniqueID, so the server treats the postback as coming from that control;
    ''' otherwise it navigates to HyperLink if one is given. In every case confirm also closes the
    ''' dialog. The script is registered under the control's client ID.
    ''' </summary>
    Public Shared Sub RegisterDialogConfirm(ByVal CTRL As Control, ByVal DialogHTML As String, ByVal ConfirmText As String, ByVal CancelText As String, ByVal DoPostbak As Boolean, Optional ByVal HyperLink As String = "", Optional ByVal minimizeCode As Boolean = True)
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine
        ' DialogHTML goes in through this placeholder only after minimizing, so its spaces
        ' survive. ConfirmText, CancelText and HyperLink are inserted earlier and lose theirs, so
        ' "Yes, delete" turns into "Yes,delete".
        Dim dialogHTML_ph As String = "##DialogHTML##"

        sb.Append(l + "$(function(){")                                 '@NEWLINE
        sb.AppendFormat(l + "$('#{0}').click(function(e) {{", CTRL.ClientID)
        sb.Append(l + "        e.preventDefault();")                  '@NEWLINE
        sb.Append(l + "        $('<div></div>')")                      '@NEWLINE
        sb.Append(l + "        .appendTo('body')")                    '@NEWLINE
        sb.Append(l + "        .empty()")                             '@NEWLINE
        sb.Append(l + "        .css({'text-align':'center'})")        '@NEWLINE
        sb.AppendFormat(l + "  .html('{0}')", dialogHTML_ph)         '@NEWLINE
        sb.Append(l + "        .dialog({")                            '@NEWLINE
        sb.Append(l + "            autoOpen: true,")                  '@NEWLINE
        sb.Append(l + "            modal: true,")                     '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                  '@NEWLINE
        sb.Append(l + "            draggable: false,")                '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                   '@NEWLINE
        sb.Append(l + "            buttons: {")                       '@NEWLINE
        ' Button labels are quoted keys here, so, unlike InfoBox's button text, they may contain
        ' any character except a single quote.
        sb.AppendFormat(l + "          '{0}': function() {{", ConfirmText) '@NEWLINE
        If DoPostbak Then
            sb.AppendFormat(l + "          __doPostBack('{0}', '');", CTRL.UniqueID) '@NEWLINE
        ElseIf HyperLink > "" Then
            sb.AppendFormat(l + "          window.location.replace('{0}');", HyperLink)   '@NEWLINE
        End If

        sb.Append(l + "                    $(this).dialog('close');") '@NEWLINE
        sb.Append(l + "                },")                           '@NEWLINE
        sb.AppendFormat(l + "          '{0}': function() {{", CancelText) '@NEWLINE
        sb.Append(l + "                    $(this).dialog('close');") '@NEWLINE
        sb.Append(l + "                }")                            '@NEWLINE
        sb.Append(l + "            }")                                '@NEWLINE
        sb.Append(l + "        });")                                  '@NEWLINE
        sb.Append(l + "    });")                                      '@NEWLINE
        sb.Append(l + "});")                                          '@NEWLINE

        Dim s As String = sb.ToString()

        ' Minimizing removes every space and line break in the generated code; this script still
        ' works because none of its tokens needs a separating space.
        If minimizeCode Then
            s = Replace(s, " ", "")
            s = Replace(s, Environment.NewLine, "")
        End If

        s = Replace(s, dialogHTML_ph, DialogHTML)

        Scripts.RegisterBlockHeader(s, CTRL.ClientID)

    End Sub

    ''' <summary>
    ''' The same confirm dialog, except that the click is caught on one element while the postback
    ''' names another control's UniqueID. No minimizing is done, and DialogHTML goes straight into
    ''' the single-quoted html call, so it must not contain single quotes or line breaks.
    ''' </summary>
    Public Shared Sub RegisterDialogConfirmPostBack2(ByVal CtrlClientID As String, ByVal PostBackCtrlUniqueID As String, ByVal DialogHTML As String, ByVal ConfirmText As String, ByVal CancelText As String)
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine

        sb.Append(l + "$(function(){")                              '@NEWLINE
        sb.AppendFormat(l + "$('#{0}').click(function(e) {{", CtrlClientID)
        sb.Append(l + "        e.preventDefault();")                    '@NEWLINE
        sb.Append(l + "        $('<div />')")                      '@NEWLINE
        sb.Append(l + "        .appendTo('body')")                    '@NEWLINE
        sb.Append(l + "        .empty()")                             '@NEWLINE
        sb.Append(l + "        .css({'text-align':'center'})")        '@NEWLINE
        sb.AppendFormat(l + "  .html('{0}')", DialogHTML)           '@NEWLINE
        sb.Append(l + "        .dialog({")                              '@NEWLINE
        sb.Append(l + "            autoOpen: true,")                    '@NEWLINE
        sb.Append(l + "            modal: true,")                       '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                    '@NEWLINE
        sb.Append(l + "            resizable: false,")                  '@NEWLINE
        sb.Append(l + "            draggable: false,")                  '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                     '@NEWLINE
        sb.Append(l + "            buttons: {")                         '@NEWLINE
        sb.AppendFormat(l + "          '{0}': function() {{", ConfirmText) '@NEWLINE
        sb.AppendFormat(l + "              __doPostBack('{0}', '');", PostBackCtrlUniqueID) '@NEWLINE

        sb.Append(l + "                    $(this).dialog('close');") '@NEWLINE
        sb.Append(l + "                },")                           '@NEWLINE
        sb.AppendFormat(l + "          '{0}': function() {{", CancelText) '@NEWLINE
        sb.Append(l + "                    $(this).dialog('close');") '@NEWLINE
        sb.Append(l + "                }")                            '@NEWLINE
        sb.Append(l + "            }")                                '@NEWLINE
        sb.Append(l + "        });")                                  '@NEWLINE
        sb.Append(l + "    });")                                      '@NEWLINE
        sb.Append(l + "});")                                          '@NEWLINE

        Scripts.RegisterBlockHeader(sb.ToString(), CtrlClientID)
    End Sub

    ''' <summary>
    ''' Opens a modal alert with a single button as soon as the document is ready; the script is
    ''' registered with an empty key.
    ''' </summary>
    Public Shared Sub RegisterDialogAlert(ByVal BodyText As String, ByVal ButtonText As String, ByVal NavigateURL As String, ByVal Width As Integer, ByVal CloseOnConfirm As Boolean, ByVal MinimizeCode As Boolean)
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine
        Dim dialogHTML_ph As String = "##DialogHTML##"

        sb.Append(l + "$(document).ready(function(){")                '@NEWLINE
        sb.Append(l + "    $('<div></div>')")                         '@NEWLINE
        sb.Append(l + "        .appendTo('body')")                    '@NEWLINE
        sb.Append(l + "        .empty()")                             '@NEWLINE
        sb.Append(l + "        .css({'text-align':'center'})")        '@NEWLINE
        sb.AppendFormat(l + "  .html('{0}')", dialogHTML_ph)           '@NEWLINE
        sb.Append(l + "        .dialog({")                           '@NEWLINE
        ' Width is set only when positive; otherwise jQuery UI's default width applies.
        If Width > 0 Then sb.AppendFormat(l + "  width: {0},", Width) '@NEWLINE
        sb.Append(l + "            autoOpen: true,")                  '@NEWLINE
        sb.Append(l + "            modal: true,")                     '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                  '@NEWLINE
        sb.Append(l + "            draggable: false,")                '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                   '@NEWLINE
        If NavigateURL > "" Then   'wenn eine URL gesetzt ist, soll der Dialog auf jeden Fall geclosed werden
            ' With a URL, the close handler also navigates, so the page is left whether the dialog
            ' is closed by its button, the title bar's close icon or Escape.
            sb.AppendFormat(l + "  close: function(e, ui) {{ window.location.replace('{0}') }},", NavigateURL) '@NEWLINE
        End If
        sb.Append(l + "            buttons: {")                       '@NEWLINE
        ' ButtonText is an unquoted key, so it must be a valid JavaScript identifier; minimizing
        ' would strip spaces from it anyway.
        sb.AppendFormat(l + "          {0}: function() {{", ButtonText) '@NEWLINE
        If NavigateURL > "" Then
            sb.AppendFormat(l + "          window.location.replace('{0}');", NavigateURL)   '@NEWLINE
        End If
        ' With CloseOnConfirm False and no URL, the button does nothing, and the dialog stays open
        ' until it is closed some other way.
        If CloseOnConfirm Then
            sb.Append(l + "                    $(this).dialog('close');") '@NEWLINE
        End If
        sb.Append(l + "                }")                            '@NEWLINE
        sb.Append(l + "            }")                                '@NEWLINE
        sb.Append(l + "        });")                                  '@NEWLINE
        sb.Append(l + "});")                                          '@NEWLINE

        Dim s As String = sb.ToString()

        If MinimizeCode Then
            s = Replace(s, " ", "")
            s = Replace(s, Environment.NewLine, "")
        End If

        s = Replace(s, dialogHTML_ph, BodyText)

        Scripts.RegisterBlockHeader(s, "")
    End Sub

    ''' <summary>
    ''' Makes every element with the given CSS class open, on click, a modal dialog showing the
    ''' given HTML. The dialog has no buttons and no title bar and ignores Escape, so the user
    ''' cannot dismiss it. The click's default action is not cancelled, so a link or submit button
    ''' still proceeds behind the overlay.
    ''' </summary>
    Public Shared Sub RegisterDialogLockPage(ByVal openerCtrlCssClass As String, ByVal html As String)
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine

        sb.Append(l + "$(function(){")                               '@NEWLINE
        sb.AppendFormat(l + "$('.{0}').click(function() {{", openerCtrlCssClass) '@NEWLINE
        sb.Append(l + "    $('<div/>')")                         '@NEWLINE
        sb.Append(l + "        .appendTo('body')")                    '@NEWLINE
        sb.Append(l + "        .empty()")                             '@NEWLINE
        sb.Append(l + "        .css({'text-align':'center'})")        '@NEWLINE
        ' html is inserted unescaped between single quotes, so it must not contain single quotes
        ' or line breaks.
        sb.AppendFormat(l + "  .html('{0}')", html)           '@NEWLINE
        sb.Append(l + "        .dialog({")                              '@NEWLINE
        sb.Append(l + "            closeOnEscape: false,")    '@NEWLINE
        sb.Append(l + "            autoOpen: true,")                    '@NEWLINE
        sb.Append(l + "            modal: true,")                       '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                    '@NEWLINE
        sb.Append(l + "            draggable: false,")                '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                     '@NEWLINE
        ' This dialogClass links the dialog to the style rule below, which hides its title bar and
        ' close icon.
        sb.AppendFormat(l + "      dialogClass: '{0}'", "css_dialog_lock_page") '@NEWLINE
        sb.Append(l + "        });")                                  '@NEWLINE
        sb.Append(l + "});")                                          '@NEWLINE
        sb.Append(l + "});")                                          '@NEWLINE

        Scripts.RegisterBlockHeader(sb.ToString(), "script_dialog_lock_page")

        Dim css As StringBuilder = New StringBuilder
        css.AppendFormat(".{0} .ui-dialog-titlebar, .{0} .ui-dialog-titlebar-close {{ display:none; }}", "css_dialog_lock_page")
        Styles.RegisterStyleBlock(css, "css_dialog_lock_page")
    End Sub

    ''' <summary>
    ''' Turns an existing element into a modal, draggable dialog that stays closed until other
    ''' script opens it, and moves the dialog's wrapper into the given form element right after
    ''' creation. jQuery UI places dialogs directly under body, outside the ASP.NET form, so without
    ''' the move, inputs inside the dialog would not be posted back.
    ''' </summary>
    Public Shared Sub RegisterDialogControl__(ByVal ctrlClientID As String, ByVal formClientID As String, ByVal title As String, Optional ByVal width As Integer = 0, Optional ByVal onCloseScript__TODO As String = "")
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine
        Dim title_ph As String = "##DialogTitle##"

        sb.Append(l + "$(document).ready(function(){")                                        '@NEWLINE
        sb.AppendFormat(l + "$('#{0}')", ctrlClientID)                                              '@NEWLINE
        sb.Append(l + "        .dialog({")                                                    '@NEWLINE
        ' Width is emitted as a quoted pixel string only when positive, so 400 gives width:
        ' '400px'.
        If width > 0 Then sb.AppendFormat(l + "  width: '{0}px',", width)                '@NEWLINE
        sb.Append(l + "            autoOpen: false,")                                         '@NEWLINE
        sb.Append(l + "            modal: true,")                                             '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                                          '@NEWLINE
        sb.Append(l + "            draggable: true,")                                         '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                                           '@NEWLINE
        sb.AppendFormat(l + "      title: '{0}'", title_ph)                                '@NEWLINE
        sb.Append(l + "        })")                                                           '@NEWLINE
        sb.AppendFormat(l + "  .parent().appendTo($('#{0}'));", formClientID)               '@NEWLINE
        sb.Append(l + "});")                                                                  '@NEWLINE

        Dim code As String = sb.ToString()

        ' Minimizing always happens here; the title is substituted afterwards, so its spaces are
        ' kept.
        code = Replace(code, " ", "")
        code = Replace(code, Environment.NewLine, "")

        code = Replace(code, title_ph, title)

        Scripts.RegisterBlockHeader(code, ctrlClientID)
    End Sub

    ''' <summary>
    ''' The same setup as RegisterDialogControl__, except that the wrapper is moved into the form in
    ''' the open callback, so the move repeats each time the dialog opens instead of happening once
    ''' at creation.
    ''' </summary>
    Public Shared Sub RegisterDialogControl(ByVal ctrlClientID As String, ByVal formClientID As String, ByVal title As String, Optional ByVal width As Integer = 0, Optional ByVal onCloseScript__TODO As String = "")
        Dim sb As New StringBuilder()
        Dim l As String = Environment.NewLine
        Dim title_ph As String = "##DialogTitle##"

        sb.Append(l + "$(document).ready(function(){")                                        '@NEWLINE
        sb.AppendFormat(l + "$('#{0}')", ctrlClientID)                                              '@NEWLINE
        sb.Append(l + "        .dialog({")                                                    '@NEWLINE
        If width > 0 Then sb.AppendFormat(l + "  width: '{0}px',", width)                '@NEWLINE

        sb.Append(l + "            autoOpen: false,")                                         '@NEWLINE
        sb.Append(l + "            modal: true,")                                             '@NEWLINE
        sb.Append(l + "            bgiframe: true,")                                          '@NEWLINE
        sb.Append(l + "            draggable: true,")                                         '@NEWLINE
        sb.Append(l + "            zIndex: 10000,")                                           '@NEWLINE
        sb.AppendFormat(l + "      title: '{0}',", title_ph)              '@NEWLINE
        sb.Append(l + "            open : function(type, data){")                             '@NEWLINE
        sb.AppendFormat(l + "          $(this).parent().appendTo($('#{0}'));", formClientID) '@NEWLINE
        sb.Append(l + "            }")                                                        '@NEWLINE
        sb.Append(l + "        })")                                                           '@NEWLINE
        sb.Append(l + "});")                                                                  '@NEWLINE

        Dim code As String = sb.ToString()

        code = Replace(code, " ", "")
        code = Replace(code, Environment.NewLine, "")

        ' The title lands between single quotes, so it must not contain a single quote.
        code = Replace(code, title_ph, title)

        Scripts.RegisterBlockHeader(code, ctrlClientID)
    End Sub

End Class
