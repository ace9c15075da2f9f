''' <summary>
''' Page helpers of the web app: the page title in the master, literals, setup build info,
''' input filters and the message editor popup.
''' </summary>
Public Class Helpers

    Public Class Common
        ''' <summary>Writes the title into the master's div_pageTitle.</summary>
        Public Shared Sub SetPageTitle(ByVal title As String)
            Dim page As Page = TryCast(HttpContext.Current.CurrentHandler, Page)
            If page Is Nothing OrElse page.Master Is Nothing Then Exit Sub
            Dim div As HtmlControls.HtmlGenericControl = TryCast(page.Master.FindControl("div_pageTitle"), HtmlControls.HtmlGenericControl)
            If div IsNot Nothing Then div.InnerHtml = title
        End Sub

        Public Shared Function ctrl_addLiteral(ByVal text As String) As Control
            Return New LiteralControl(text)
        End Function
    End Class

    ''' <summary>
    ''' Version info of the last setup built for a scheme. Software.GenerateNinjaEnterprise_FULL
    ''' saves it as &lt;software folder&gt;&lt;scheme GUID&gt;\&lt;product version&gt;___&lt;file version&gt;___&lt;archive&gt;.exe.
    ''' </summary>
    Public Class BrandSetups
        Public Shared NoVersionInfoText As String = ""
        ''' <summary>{0} product version, {1} file version, {2} build date.</summary>
        Public Shared VersionInfoFormat As String = "{0}/{1}"
        ''' <summary>Full path of the setup found by the last getBuildVersionNumber call, or "".</summary>
        Public Shared LastBuildPath As String = ""

        Public Shared Function getBuildVersionNumber(ByVal softwareFolderPath As String, ByVal schemeGUID As String, ByVal shortDate As Boolean) As String
            LastBuildPath = ""
            Dim dir As New IO.DirectoryInfo(IO.Path.Combine(softwareFolderPath, schemeGUID))
            If schemeGUID = "" OrElse Not dir.Exists Then Return NoVersionInfoText
            Dim last As IO.FileInfo = dir.GetFiles("*___*___*.exe").OrderByDescending(Function(f) f.LastWriteTime).FirstOrDefault
            If last Is Nothing Then Return NoVersionInfoText
            LastBuildPath = last.FullName
            Dim parts As String() = Split(last.Name, "___")
            Return String.Format(VersionInfoFormat, parts(0), parts(1), HelpersBrileVia.Common.FormatDate(last.LastWriteTime, Not shortDate))
        End Function

        ''' <summary>The query part that names a scheme's setup file for the link service.</summary>
        Public Shared Function getCodedScheme(ByVal schemeGUID As String, ByVal fileExtension As String) As String
            Return String.Format("scheme={0}{1}", HttpUtility.UrlEncode(schemeGUID), fileExtension)
        End Function
    End Class

    Public Class Scripts
        Public Enum InputFilterType
            IntegerNr
            schemeParamValue
        End Enum

        ''' <summary>
        ''' Strips the characters a field must not take while the user types. Registered through the
        ''' ScriptManager, so it also runs after an AJAX update.
        ''' </summary>
        Public Shared Sub RegisterInputFilterAJAX(ByVal clientID As String, ByVal filterType As InputFilterType)
            Dim page As Page = CType(HttpContext.Current.CurrentHandler, Page)
            Dim pattern As String = IIf(filterType = InputFilterType.IntegerNr, "[^0-9]", "['""<>]")
            Dim js As String = String.Format("$('#{0}').bind('keyup change', function(){{ var v = this.value.replace(/{1}/g, ''); if (v != this.value) this.value = v; }});", clientID, pattern)
            ScriptManager.RegisterStartupScript(page, page.GetType, "inputFilter_" & clientID, js, True)
        End Sub
    End Class

    Public Class RadWindow
        ''' <summary>
        ''' Registers showMessageEditor(inPopup, messageType, schemeGUID, groupGUID, accountGUID, description),
        ''' which opens messageEditor.aspx in the master's RadWindow (the parent's when called in a popup).
        ''' </summary>
        Public Shared Sub RegisterShowMessageEditor(ByVal inHeader As Boolean)
            Dim sb As New Text.StringBuilder
            sb.Append("function showMessageEditor(inPopup, type, sid, gid, aid, desc) {")
            sb.Append(" var url = '../../editor/phone_params/messageEditor.aspx?type=' + type + '&sid=' + sid + '&gid=' + gid + '&aid=' + aid;")
            sb.Append(" var w = inPopup ? window.parent : window;")
            sb.Append(" w.radWin_Open(url, desc, 800, null, null);")
            sb.Append("}")
            HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString, "js_showMessageEditor")
        End Sub
    End Class

End Class
