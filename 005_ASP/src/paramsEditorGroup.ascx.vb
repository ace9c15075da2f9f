''' <summary>
''' One tab of the params editor: the parameters of one group of the params template (base_params.xml), each with the
''' scheme's value or else the template's default.
''' </summary>
Partial Public Class editor_phone_params_paramsEditorGroup
    Inherits System.Web.UI.UserControl

    Private _paramNames As New List(Of String)
    Private _defaultValues As New List(Of String)
    Private _tBoxes As New List(Of TextBox)

    ''' <summary>Builds the rows; called on every request, before the posted values are loaded.</summary>
    Public Sub LoadParams(ByVal groupId As String, ByVal schemeParams As String)
        Dim tbl As New Table
        ph_params.Controls.Add(tbl)
        For Each DR As DataRow In HelpersAutoprov.XmlParams2.getGroupParams(groupId).Rows
            Dim value As String = DR("value") & ""
            If value.IndexOf("=") < 0 Then Continue For
            Dim paramName As String = Left(value, value.IndexOf("="))
            Dim defaultValue As String = value.Substring(value.IndexOf("=") + 1)
            Dim paramValue As String = HelpersAutoprov.Params.GetParamValue(schemeParams, paramName, HelpersAutoprov.Params.paramsListDelimiter.ParamsSeparator)

            Dim tBox As New TextBox
            tBox.ID = "tBox_" & _tBoxes.Count
            tBox.Columns = 40
            tBox.Text = IIf(paramValue > "", paramValue, defaultValue)

            Dim row As New TableRow
            Dim cellLabel As New TableCell
            Dim cellValue As New TableCell
            cellLabel.Text = Server.HtmlEncode(IIf(DR("label") & "" > "", DR("label") & "", paramName))
            cellLabel.ToolTip = paramName
            cellValue.Controls.Add(tBox)
            row.Cells.Add(cellLabel)
            row.Cells.Add(cellValue)
            tbl.Rows.Add(row)

            _paramNames.Add(paramName)
            _defaultValues.Add(defaultValue)
            _tBoxes.Add(tBox)
        Next
    End Sub

    ''' <summary>Writes the edited values into the params; a value equal to the default is only set where the params hold it.</summary>
    Public Sub SetParams(ByRef schemeParams As Text.StringBuilder)
        For idx As Integer = 0 To _tBoxes.Count - 1
            Dim value As String = _tBoxes(idx).Text
            HelpersAutoprov.Params.SetParamValue(schemeParams, _paramNames(idx), value, value <> _defaultValues(idx), HelpersAutoprov.Params.paramsListDelimiter.ParamsSeparator)
        Next
    End Sub

End Class
