Imports Telerik.Web.UI

Partial Class editor_system_agent
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the localized label and tooltip strings that loadData looks up by key through
    ''' getText.
    ''' </summary>
    Dim myText As New TextService
#Region "events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first request builds the page here; on postbacks btn_Save_Click rebuilds the
        ' lists and the rights table itself by calling loadData.
        If Not IsPostBack Then
            ' init fills the agent-type combo before loadData passes the agent's FK_agentType to
            ' getForeignDropdown with that combo, so the two calls must stay in this order.
            init()
            Me.Master.show_Popup()
        End If

    End Sub

    ''' <summary>Save and Save &amp; close (their saveAgent lets the page post back): stores the agent as the popup shows it.</summary>
    Protected Sub btn_Save_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Save.Click, btn_SaveAndClose.Click
        If saveAgent() Then
            ' The master page's hid_update field is set to "1" only after saveAgent returned True.
            CType(Master.FindControl("hid_update"), HiddenField).Value = "1"
            ' Both buttons share this handler, so comparing sender picks out Save & close. The
            ' script closes the parent's active RadWindow, and does nothing if the parent has no
            ' window manager or no active window.
            If sender Is btn_SaveAndClose Then HelpersBrileVia.Scripts.RegStartupScript("var m = window.parent.GetRadWindowManager ? window.parent.GetRadWindowManager() : null; var w = m ? m.getActiveWindow() : null; if (w) w.close(true);", "")
        End If
        ' Only loadData builds the rights table: show the stored agent again.
        Me.list_availableSchemes.Items.Clear()
        ' loadData appends to both lists, so without clearing them every scheme would be listed
        ' twice after a save.
        Me.list_assignedSchemes.Items.Clear()
        loadData()
    End Sub

#End Region

#Region "helpers"
    Private Function saveAgent() As Boolean
        ' hid_GUID was filled by loadData, so the save targets the agent the page was built for.
        Dim GUID As String = Me.hid_GUID.Value
        Dim loginName As String = Me.tBox_LoginName.Text.Trim
        ' When the login name is already in use, the alert is shown and nothing is saved.
        If Queries2.Agents.IsUsedLoginName(GUID, loginName) Then
            Dim myMessage As New RadWindow
            myMessage.Alert("this login name is already used")
            Return False
        End If

        'the rights ticked read or write (each right's radio group posts the ID of its checked button)
        Dim rights As New List(Of String)
        ' rightsShown tells Save whether the form carried any rights radios at all; if no posted
        ' value matches the pattern, it stays False. For example, "li_Write_12" adds "12", while
        ' "li_NonE_7" only sets rightsShown. Read and Write both add just the ID.
        Dim rightsShown As Boolean = False
        For Each key As String In Request.Form.AllKeys
            ' If(..., "") turns a missing form value into an empty string before matching. The
            ' pattern is anchored and case-sensitive, so it matches only values of exactly the
            ' form produced by the radio IDs in loadData.
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(If(Request.Form(key), ""), "^li_(NonE|Read|Write)_(\d+)$")
            rightsShown = rightsShown Or m.Success
            If m.Success AndAlso m.Groups(1).Value <> "NonE" Then rights.Add(m.Groups(2).Value)
        Next

        'a scheme selected in either list changes sides
        Dim schemes As New List(Of String)
        ' Selected items swap sides. For example, with assigned {A, B} where B is selected and
        ' available {C, D} where C is selected, the result is "A;C".
        For Each item As ListItem In Me.list_assignedSchemes.Items
            If Not item.Selected Then schemes.Add(item.Value)
        Next
        For Each item As ListItem In Me.list_availableSchemes.Items
            If item.Selected Then schemes.Add(item.Value)
        Next

        ' The row comes from the dataset that loadData put in the session. Rows(0) throws if that
        ' session entry is missing or holds no row.
        Dim agent As DataRow = CType(Session("MyAgentData"), DataSet).Tables(0).Rows(0)
        ' The type flag is 1 when the selected type's number is below AgentType.Agent, and 0
        ' otherwise. The password flag is True only when the box text differs from the
        ' encrLoginPsw value loaded into it.
        Return Queries2.Agents.Save(GUID, IIf(Me.cBox_Active.Checked, 1, 0), IIf(CInt(Me.cmb_agentType.SelectedItem.Value) < HelpersBrileVia.Enums.AgentType.Agent, 1, 0), _
            String.Join(";", rights), rightsShown, String.Join(";", schemes), True, _
            loginName, Me.tBox_LoginPsw.Text, Me.tBox_LoginPsw.Text <> agent.Item("encrLoginPsw").ToString, _
            Me.tBox_Firstname.Text.Trim, Me.tBox_Lastname.Text.Trim, Me.tBox_Email.Text.Trim, 0, False)
    End Function

    Public Sub init()

        loadCombos()
        loadData()

    End Sub
    Private Sub loadCombos()
        Dim ds As DataSet
        Dim sql As String
        Dim comboItem As RadComboBoxItem
        ' agentType is cast to int in SQL so CInt can read it; the item value is that number as a
        ' string, which saveAgent reads back with CInt.
        sql = "SELECT agentTypeName, Cast(agentType as int) as agentType"
        sql += " FROM agentTypeDef "
        ds = SystemData.Tables.tData.GetTable(sql)
        Dim idx As Integer = 0
        For Each myRow As DataRow In ds.Tables(0).Rows

            comboItem = New RadComboBoxItem(CStr(myRow.Item("agentTypeName")), CInt(myRow.Item("agentType")).ToString)
            Me.cmb_agentType.Items.Add(comboItem)
            idx = idx + 1

        Next

    End Sub

    ''' <summary>
    ''' Each call rebuilds the page for the current GUID in this order: session dataset, labels, the
    ''' rights table, agent fields, checked rights, scheme lists, button scripts. Radios must exist
    ''' before the check loop searches for them by ID.
    ''' </summary>
    Private Sub loadData()
        Dim ds As DataSet
        Dim sql As String
        Dim myMessage As New RadWindow
        Dim GUID As String = getGUID()
        ' Doubling the quotes lets the GUID sit inside the single-quoted SQL literals below;
        ' Nothing becomes an empty string.
        Dim sqlGUID As String = If(GUID, "").Replace("'", "''")
        Me.hid_GUID.Value = GUID
        Me.btn_Save.ImageUrl = ApplicationData.myUser.getFileByThemeAndMode("btn_save.png")
        Me.btn_SaveAndClose.ImageUrl = ApplicationData.myUser.getFileByThemeAndMode("btn_accept.png")
        Me.btn_showPasswords.ImageUrl = ApplicationData.myUser.getFileByThemeAndMode("ic_info.png")

        sql = getAgentSql(GUID)
        ds = New DataSet()
        ds = SystemData.Tables.DAgent.GetTable(sql)
        ' Remove then Add replaces any dataset from an earlier load; saveAgent reads this entry to
        ' detect a password change.
        Session.Remove("MyAgentData")
        Session.Add("MyAgentData", ds)


        Me.lbl_Active.Text = myText.getText("active") & ": "
        Me.lbl_agentType.Text = myText.getText("type") & ": "
        ' The label text is reset here before the scheme count is appended at the end, so repeated
        ' loads do not pile up counts.
        Me.lbl_availableSchemes.Text = myText.getText("availableSchemes") & ": "
        Me.lbl_assignedSchemes.Text = myText.getText("assignedSchemes") & ": "
        Me.lbl_Firstname.Text = myText.getText("firstname") & ": "
        Me.lbl_Lastname.Text = myText.getText("lastname") & ": "
        Me.lbl_Email.Text = "Email: "
        Me.lbl_LoginName.Text = myText.getText("loginName") & ": "
        Me.lbl_loginPsw.Text = myText.getText("loginPsw") & ": "

        ' Editing either name sets a matching hidden field to 'true' on the client.
        Me.tBox_Firstname.Attributes.Add("onchange", "getEl('hid_changeFirstname').value='true';")
        Me.tBox_Lastname.Attributes.Add("onchange", "getEl('hid_changeLastname').value='true';")


        ''''''''''''''''''''''
        '' HANDLING RIGHTS ''
        ''''''''''''''''''''''
        Dim rw As TableRow
        Dim cl As TableCell
        Dim catImage As System.Web.UI.WebControls.ImageButton
        Dim catLabel As System.Web.UI.WebControls.Label
        Dim catChknot As System.Web.UI.WebControls.Label
        Dim catChkyes As System.Web.UI.WebControls.Label
        Dim catChkType1 As System.Web.UI.WebControls.Label
        Dim catChkType2 As System.Web.UI.WebControls.Label
        Dim catChkType3 As System.Web.UI.WebControls.Label


        'select categoires
        sql = String.Format("SELECT functionCatId, functionCatName" _
            & " FROM _functionCat" _
            )
        ' Each category yields one header row spanning 7 columns, followed by one row per function
        ' type in that category.
        ds = SystemData.Tables.DAgent.GetTable(sql)
        For Each myRow As DataRow In ds.Tables(0).Rows


            'insert Category
            rw = New TableRow
            cl = New TableCell
            cl.ColumnSpan = 7
            catImage = New System.Web.UI.WebControls.ImageButton
            catImage.ImageUrl = "../../v2/images/ac_plus.png"
            catLabel = New System.Web.UI.WebControls.Label
            catLabel.Text = "<b>" & myRow.Item("functionCatName").ToString & "</b>"

            catChkType1 = New System.Web.UI.WebControls.Label
            catChkType1.Text = myText.getText("nothing")
            catChkType2 = New System.Web.UI.WebControls.Label
            catChkType2.Text = myText.getText("read")
            catChkType3 = New System.Web.UI.WebControls.Label
            catChkType3.Text = myText.getText("write")

            cl.Controls.Add(catImage)

            cl.Controls.Add(catLabel)
            rw.Cells.Add(cl)
            Me.tbl_Rights.Rows.Add(rw)

            '''''''''''''''''''''''
            '' insert functions ''
            '''''''''''''''''''''''

            Dim rightsSql As String = "" & _
                "SELECT ft.functionTypeId, ft.functionTypeName," _
                & " (CASE WHEN ar.recordEntryID is not NULL THEN 1 ELSE 0 END) as rightsChecked," _
                & " (CASE WHEN ar.recordEntryID is not NULL THEN ar.viewRightValue ELSE 0 END) as dispayValue," _
                & "  (CASE WHEN ar.recordEntryID is not NULL THEN ar.writeRightValue ELSE 0 END) as writeValue" _
                & "  FROM _functionTypes ft" _
                & "  LEFT JOIN _agentRights ar" _
                & "  ON ar.rightFunctionType = ft.functionTypeId" _
                & "  AND ar.recordEntryID = '" & sqlGUID & "'"
            rightsSql += " LEFT JOIN _agent a"
            rightsSql += " on a.id = ar.recordEntryID"

            ' The category ID comes from the outer loop row. Because of the LEFT JOIN, every
            ' function type in the category is listed, even one with no stored right for this
            ' agent.
            rightsSql += " WHERE ft.functionTypeCat=" & myRow.Item("functionCatId").ToString


            Dim dsRights As DataSet = SystemData.Tables.DAgent.GetTable(rightsSql)

            ' Each function row holds an indent cell, three radios and a description. For function
            ' 12 the radios are li_NonE_12, li_Read_12 and li_Write_12, all in group RB_12, so the
            ' browser allows only one of them checked.
            For Each myRightsRow As DataRow In dsRights.Tables(0).Rows()
                rw = New TableRow
                cl = New TableCell
                cl.Controls.Add(New LiteralControl("<ul><ul><ul>"))
                rw.Cells.Add(cl)
                '''''''''''''
                '' NOTHING ''
                '''''''''''''
                cl = New TableCell
                Dim li_NonE As New System.Web.UI.WebControls.RadioButton
                ' This ID pattern must match both the regex in saveAgent and the names searched in
                ' the check loop below.
                li_NonE.ID = "li_NonE_" & myRightsRow.Item("functionTypeId").ToString
                li_NonE.ToolTip = myText.getText("nothing")
                li_NonE.GroupName = "RB_" & myRightsRow.Item("functionTypeId").ToString
                cl.Controls.Add(li_NonE)
                cl.HorizontalAlign = HorizontalAlign.Center
                rw.Cells.Add(cl)

                '''''''''''
                '' READ  ''
                '''''''''''
                cl = New TableCell
                Dim li_Read As New System.Web.UI.WebControls.RadioButton
                li_Read.ID = "li_Read_" & myRightsRow.Item("functionTypeId").ToString
                li_Read.ToolTip = myText.getText("read")
                li_Read.Attributes.Add("write", "9900")
                li_Read.GroupName = "RB_" & myRightsRow.Item("functionTypeId").ToString

                li_Read.Attributes.Add("onleave", "vio('aha');")
                li_Read.Attributes.Add("onselect", "vio('Selected');")
                cl.Controls.Add(li_Read)
                cl.HorizontalAlign = HorizontalAlign.Center
                rw.Cells.Add(cl)
                '''''''''''
                '' WRITE ''
                '''''''''''
                cl = New TableCell
                Dim li_Write As New System.Web.UI.WebControls.RadioButton
                li_Write.ID = "li_Write_" & myRightsRow.Item("functionTypeId").ToString
                li_Write.ToolTip = myText.getText("write")
                li_Write.GroupName = "RB_" & myRightsRow.Item("functionTypeId").ToString
                cl.Controls.Add(li_Write)
                cl.HorizontalAlign = HorizontalAlign.Center
                rw.Cells.Add(cl)

                '''''''''''''
                '' DESCRIP ''
                '''''''''''''
                cl = New TableCell
                Dim myDescrip As New Label
                myDescrip.Text = myRightsRow.Item("functionTypeName").ToString
                myDescrip.CssClass = ""
                myDescrip.ID = "lbl_func_" & myRightsRow.Item("functionTypeId").ToString
                cl.Controls.Add(myDescrip)

                rw.Cells.Add(cl)

                Me.tbl_Rights.Rows.Add(rw)
            Next

        Next


        ''''''''''''''''''''
        '' HANDLING Agent ''
        ''''''''''''''''''''
        sql = String.Format( _
                "Select * FROM [_agent] Where id = '{0}'", _
                sqlGUID _
        )
        ds = SystemData.Tables.DAgent.GetTable(sql)

        ' With no agent row, loading stops after the alert, so no agent fields are filled, no
        ' radios are checked, the scheme lists stay empty and the buttons get no client script.
        If ds.Tables(0).Rows.Count = 0 Then
            myMessage.Alert("error in getting your agent")
            Exit Sub

        End If

        ' Checked is only ever set to True here, never back to False.
        If CBool(ds.Tables(0).Rows(0).Item("active")) Then
            Me.cBox_Active.Checked = True

        End If


        ' Changing Active posts the page back and also marks hid_changeAgentData on the client.
        Me.cBox_Active.AutoPostBack = True
        Me.cBox_Active.Attributes.Add("onchange", "getEl('hid_changeAgentData').value='true';")
        OnClientorder.getForeignDropdown(cmb_agentType, CInt(ds.Tables(0).Rows(0).Item("FK_agentType")))
        Me.cmb_agentType.AutoPostBack = False

        Me.tBox_Email.Text = ds.Tables(0).Rows(0).Item("eMail").ToString
        Me.tBox_Firstname.Text = ds.Tables(0).Rows(0).Item("firstName").ToString
        Me.tBox_Lastname.Text = ds.Tables(0).Rows(0).Item("lastName").ToString
        Me.tBox_LoginName.Text = ds.Tables(0).Rows(0).Item("loginName").ToString
        ' The box shows the stored encrLoginPsw value and is disabled; saveAgent compares its text
        ' with this same column.
        Me.tBox_LoginPsw.Text = ds.Tables(0).Rows(0).Item("encrLoginPsw").ToString
        Me.tBox_LoginPsw.Enabled = False
        ' The client script receives the hid_showPasswords value, the password box and the button
        ' itself.
        Me.btn_showPasswords.OnClientClick = "show_loginPsw(getEl('hid_showPasswords').value, getEl('tBox_LoginPsw'), getEl('btn_showPasswords'))"
        Me.btn_showPasswords.Attributes.Add("title", myText.getText("showPassword"))

        ''''''''''''''''''''
        '' HANDLING RIGHTS ''
        ''''''''''''''''''''

        'select which rights are given
        sql = "SELECT a.id as agentId ,a.loginName, ft.functionTypeId ,ar.viewRightValue"
        sql += ", ar.writeRightValue "
        sql += "FROM  _agentRights ar"
        sql += " LEFT JOIN _functionTypes ft"
        sql += " ON  ar.rightFunctionType = ft.functionTypeId"
        sql += " LEFT JOIN _agent a ON ar.recordEntryID = a.id"

        sql += " WHERE a.id = '" & sqlGUID & "'"

        ds = SystemData.Tables.DAgent.GetTable(sql)

        'activate rights that are given
        For Each myRow As DataRow In ds.Tables(0).Rows


            'check if rights view or write
            Dim rightType As String = "li_NonE"
            Dim myAdd As String = ""

            ' Write takes precedence over view. For example, write=1 and view=1 gives li_Write;
            ' write=0 and view=1 gives li_Read; both 0 leaves li_NonE.
            If CBool(myRow.Item("writeRightValue")) Then
                rightType = "li_Write"
            ElseIf CBool(myRow.Item("viewRightValue")) Then
                rightType = "li_Read"
            End If

            'sCreen where group has rights
            Dim myRadioButton As System.Web.UI.WebControls.RadioButton
            Dim objList As System.Web.UI.WebControls.RadioButton()

            'check group itemsList
            Dim myObject As System.Web.UI.Control
            ' Each top-level control is searched for radios with the built ID, and every radio
            ' returned is checked.
            For Each myObject In Me.Controls
                objList = getAllObjectsByTypeAndName(myObject, rightType & "_" & myRow.Item("functionTypeId").ToString)

                For Each myRadioButton In objList
                    myRadioButton.Checked = True
                Next
            Next
        Next

        ''''''''''''''''
        '' assigning ''''
        ''''''''''''''''
        Me.list_assignedSchemes.Attributes.Add("multiple", "multiple")
        Me.list_assignedSchemes.Attributes.Add("size", "20")
        Me.list_availableSchemes.Attributes.Add("multiple", "multiple")
        Me.list_availableSchemes.Attributes.Add("size", "20")


        ' Available schemes are those with no _agentSchemes row for this agent, and assigned ones
        ' are those joined to such a row, so a scheme falls in only one of the two queries.
        sql = "SELECT * FROM _schemes" _
            & " WHERE 0 = " _
            & "(    SELECT COUNT(gs.schemeEntryId)" _
            & "     FROM _agentSchemes gs" _
            & "     WHERE gs.schemeEntryId = _schemes.id" _
            & "     AND gs.agent_id = '" & sqlGUID & "'" _
            & " )" & " ORDER by schemeName"

        ds = SystemData.Tables.DAgent.GetTable(sql)
        For Each myRow As DataRow In ds.Tables(0).Rows
            'Create Item insert with Value and Display
            Dim ddi As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem
            ddi.Value = myRow.Item("id").ToString
            ddi.Text = Functions.getConfigDisplay(CStr(myRow.Item("schemeName")), CStr(myRow.Item("id")), True)
            Me.list_availableSchemes.Items.Add(ddi)
        Next
        ' Only the available label gets a count appended.
        Me.lbl_availableSchemes.Text += CStr(ds.Tables(0).Rows.Count)


        sql = "SELECT sc.*, gs.agent_id as assigned " _
            & " FROM _schemes sc" _
            & " JOIN _agentSchemes gs" _
            & " ON gs.schemeEntryId = sc.id" _
            & " AND gs.agent_id = '" & sqlGUID & "' " _
            & " ORDER BY sc.schemeName"
        ds = SystemData.Tables.DAgent.GetTable(sql)
        For Each myRow As DataRow In ds.Tables(0).Rows
            'Create Item insert with Value and Display
            Dim ddi As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem
            ddi.Value = myRow.Item("id").ToString
            ddi.Text = Functions.getConfigDisplay(CStr(myRow.Item("schemeName")), CStr(myRow.Item("id")), True)
            Me.list_assignedSchemes.Items.Add(ddi)
        Next


        ' JavaScriptStringEncode lets the GUID sit inside the quoted script argument; the second
        ' argument is 0 for Save and 1 for Save & close.
        Dim jsGUID As String = HttpUtility.JavaScriptStringEncode(GUID)
        Me.btn_Save.OnClientClick = "saveAgent('" & jsGUID & "', 0);"
        Me.btn_SaveAndClose.OnClientClick = "saveAgent('" & jsGUID & "', 1);"


    End Sub

#End Region

End Class
