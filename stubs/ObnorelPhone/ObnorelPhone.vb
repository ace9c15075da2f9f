' Stand-in for the framework classes of another product (ObnorelPhone: CMSEditors, TextService, SystemData,
' ApplicationData, OnClientorder, Functions, page helpers) that agent.aspx.vb and
' licenseKey.aspx.vb use; no registry serves them. Only the members those pages call. The data calls run over
' the program's own connection string (HelpersBrileVia.SQL2) through MySqlConnector, with the GUID given to
' getAgentSql bound as @GUID: the framework's tables (_agent, _agentRights,
' _functionTypes, _functionCat, _schemes, _agentSchemes, agentTypeDef) are read as views (WITH clauses) over
' the program's agents and schemes tables and its rights (Consts.Rights of App). MySQL only. The client function
' the agent popup calls (saveAgent) is in ObnorelPhone.js.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports HelpersBrileVia

Namespace ObnorelPhone
    ''' <summary>The framework's base page of record editors.</summary>
    Public Class CMSEditors
        Inherits Page
    End Class
End Namespace

''' <summary>The framework's texts: the program's resource text of the key (default language), else the key.</summary>
Public Class TextService
    Public Function getText(key As String) As String
        Dim text As String = Nothing
        Try
            text = Resources.GetResourceManager(Language.eng).GetString(key)
        Catch ex As Exception
        End Try
        If text = "" Then text = key
        Return text
    End Function
End Class

Public Class SystemData
    Public Class Tables
        Public Shared ReadOnly tData As New Table
        Public Shared ReadOnly DAgent As New Table
    End Class

    ''' <summary>A framework data source: runs its SQL with the framework's tables mapped onto the program's.</summary>
    Public Class Table
        Public Function GetTable(sql As String) As DataSet
            Dim ds As New DataSet
            Dim cs As New System.Data.Common.DbConnectionStringBuilder With {.ConnectionString = SQL2.GetDbConnection(False).ConnectionString}
            cs.Remove("provider")
            ' [name] is the framework's (SQL Server) quoting.
            Using da As New MySqlConnector.MySqlDataAdapter(ForeignTables() & Regex.Replace(sql, "\[(\w+)\]", "`$1`"), cs.ConnectionString)
                da.SelectCommand.Parameters.AddWithValue("@GUID", If(HttpContext.Current.Items("getAgentSql"), ""))
                da.Fill(ds)
            End Using
            Return ds
        End Function

        Private Shared Function ForeignTables() As String
            Dim sb As New StringBuilder("WITH RECURSIVE agentTypeDef AS (")
            Dim first As Boolean = True
            ' One row per type: the first name declared for each value (the later ones are aliases).
            Dim types As New Dictionary(Of Integer, String)
            For Each field As Reflection.FieldInfo In GetType(AgentType).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                If Not types.ContainsKey(CInt(field.GetValue(Nothing))) Then types.Add(CInt(field.GetValue(Nothing)), field.Name)
            Next
            For Each type As KeyValuePair(Of Integer, String) In types
                If Not first Then sb.Append(" UNION ALL ")
                sb.AppendFormat("SELECT '{0}' AS agentTypeName, {1} AS agentType", type.Value, type.Key)
                first = False
            Next
            sb.Append("), _agent AS (SELECT GUID AS id, Active AS active, IF(IsSuperAdmin=1, 1, 2) AS FK_agentType, LoginName AS loginName,")
            sb.Append(" LoginPsw AS encrLoginPsw, Firstname AS firstName, Lastname AS lastName, Email AS eMail FROM ninja_agents WHERE Deleted=0)")
            ' Rights and Schemes hold ";"-separated lists: one row per item.
            sb.Append(", _agentRightIds AS (").Append(SplitList("Rights", "_agentRightIds")).Append(")")
            ' A right with an even number is the edit right of its page, an odd one the show right.
            sb.Append(", _agentRights AS (SELECT agentId AS recordEntryID, CAST(item AS INT) AS rightFunctionType, 1 AS viewRightValue,")
            sb.Append(" IF(CAST(item AS INT) MOD 2 = 0, 1, 0) AS writeRightValue FROM _agentRightIds WHERE item > '')")
            ' The functions are the rights the program defines, all in one category.
            Dim rights As Type = Type.GetType("Consts+Rights, App", True)
            sb.Append(", _functionTypes AS (").Append(String.Join(" UNION ALL ", [Enum].GetNames(rights).Select(Function(name) String.Format(
                "SELECT {0} AS functionTypeId, '{1}' AS functionTypeName, 1 AS functionTypeCat", CInt([Enum].Parse(rights, name)), name)))).Append(")")
            sb.Append(", _functionCat AS (SELECT 1 AS functionCatId, 'Rights' AS functionCatName)")
            sb.Append(", _schemes AS (SELECT GUID AS id, Description AS schemeName FROM ninja_schemes WHERE Deleted=0)")
            sb.Append(", _agentSchemeIds AS (").Append(SplitList("Schemes", "_agentSchemeIds")).Append(")")
            sb.Append(", _agentSchemes AS (SELECT agentId AS agent_id, item AS schemeEntryId FROM _agentSchemeIds WHERE item > '') ")
            Return sb.ToString
        End Function

        Private Shared Function SplitList(column As String, name As String) As String
            Return String.Format("SELECT GUID AS agentId, CAST(CONCAT({0}, ';') AS CHAR(10000)) AS rest, CAST('' AS CHAR(255)) AS item" &
                                 " FROM ninja_agents WHERE Deleted=0 AND {0} > ''" &
                                 " UNION ALL SELECT agentId, SUBSTRING(rest, LOCATE(';', rest) + 1), SUBSTRING_INDEX(rest, ';', 1)" &
                                 " FROM {1} WHERE rest > ''", column, name)
        End Function
    End Class
End Class

Public Class ApplicationData
    Public Shared ReadOnly Property myUser As User
        Get
            Return New User
        End Get
    End Property

    Public Class User
        ''' <summary>The URL of a picture of the program's images folder.</summary>
        Public Function getFileByThemeAndMode(fileName As String) As String
            Return VirtualPathUtility.ToAbsolute("~/images/" & fileName)
        End Function
    End Class
End Class

Public Class OnClientorder
    ''' <summary>Selects the item of a foreign-key drop-down whose value is the key.</summary>
    Public Shared Sub getForeignDropdown(combo As Telerik.Web.UI.RadComboBox, key As Integer)
        For Each item As Telerik.Web.UI.RadComboBoxItem In combo.Items
            item.Selected = (item.Value = CStr(key))
        Next
    End Sub
End Class

Public Class Functions
    ''' <summary>A configuration's display text: its name, or its id when it has no name and idIfNoName is set.</summary>
    Public Shared Function getConfigDisplay(name As String, id As String, idIfNoName As Boolean) As String
        If name = "" AndAlso idIfNoName Then Return id
        Return name
    End Function
End Class

Public Module PageFunctions
    ''' <summary>The record GUID the page was opened for (?GUID=).</summary>
    Public Function getGUID() As String
        Return HttpContext.Current.Request.QueryString("GUID")
    End Function

    ''' <summary>The agent's row; SystemData's GetTable binds the GUID (kept for this request) as @GUID.</summary>
    Public Function getAgentSql(GUID As String) As String
        HttpContext.Current.Items("getAgentSql") = GUID
        Return "SELECT * FROM _agent WHERE id=@GUID"
    End Function

    ''' <summary>The radio buttons with this ID in the control and below it.</summary>
    Public Function getAllObjectsByTypeAndName(parent As Control, name As String) As RadioButton()
        Dim found As New List(Of RadioButton)
        If TypeOf parent Is RadioButton AndAlso parent.ID = name Then found.Add(CType(parent, RadioButton))
        For Each child As Control In parent.Controls
            found.AddRange(getAllObjectsByTypeAndName(child, name))
        Next
        Return found.ToArray
    End Function
End Module
