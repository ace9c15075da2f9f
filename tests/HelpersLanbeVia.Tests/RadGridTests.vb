Imports System.Collections.Specialized
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Xunit
Imports Lanbe = HelpersLanbeVia

''' <summary>
''' 009's grid helpers as the pages use them: in the grid's Init SetGeneralSettings and RenderTableView, in
''' ColumnCreated RenderColumnCreated, in ItemCreated RenderCommandRow, in ItemCommand GetKeyValue.
''' </summary>
Public Class RadGridTests

    ''' <summary>Schemes with a list table for the poll column, as the schemes page binds them.</summary>
    Private Shared Function Schemes() As DataSet
        Dim ds As New DataSet
        Dim t As DataTable = ds.Tables.Add("Schemes")
        t.Columns.Add("GUID") : t.Columns.Add("Description") : t.Columns.Add("Active", GetType(Boolean))
        t.Columns.Add("PollIndex", GetType(Integer)) : t.Columns.Add("Secret")
        t.Rows.Add("g1", "First scheme", True, 1, "not-listed")
        t.Rows.Add("g2", "Second", False, 2, "s2")
        Dim polls As DataTable = ds.Tables.Add("Polls")
        polls.Columns.Add("value", GetType(Integer)) : polls.Columns.Add("name")
        polls.Rows.Add(1, "hourly") : polls.Rows.Add(2, "daily")
        Return ds
    End Function

    ''' <summary>A page whose grid is set up through 009 like the schemes page's grid.</summary>
    Private Shared Function SchemesPage(Optional setup As Action(Of RadGrid) = Nothing) As GridPage
        Dim page As New GridPage
        Dim cols As New List(Of Lanbe.RadGrid.GridColumn)
        AddHandler page.Grid.Init,
            Sub()
                Lanbe.RadGrid.SetGeneralSettings(page.Grid, True, "Default", 450, 160)
                Lanbe.RadGrid.ImgFolder = "img/"
                Lanbe.RadGrid.ImgURLEdit = "ico16_edit.png"
                cols.Add(New Lanbe.RadGrid.GridColumn("COMMAND_Edit", True, 30, GridButtonColumnType.ImageButton, "edit"))
                cols.Add(New Lanbe.RadGrid.GridColumn("GUID", False, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
                cols.Add(New Lanbe.RadGrid.GridColumn("Description", True, "Scheme name", 120, HorizontalAlign.Center, HorizontalAlign.Right))
                cols.Add(New Lanbe.RadGrid.GridColumn("Active", True, "Active"))
                cols.Add(New Lanbe.RadGrid.GridColumn("PollIndex", True, "Poll", 1, "Polls", "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
                cols.Add(New Lanbe.RadGrid.GridColumn("COMMAND_Delete", True, "", 1, GridButtonColumnType.ImageButton, "delete", "Delete it?", "ico16_delete.png"))
                Lanbe.RadGrid.RenderTableView(page.Grid.MasterTableView, cols)
                page.Grid.MasterTableView.DataKeyNames = {"GUID"}
                page.Grid.MasterTableView.DataMember = "Schemes"
                If setup IsNot Nothing Then setup(page.Grid)
            End Sub
        AddHandler page.Grid.NeedDataSource, Sub() page.Grid.DataSource = Schemes()
        AddHandler page.Grid.ColumnCreated, Sub(s, e) Lanbe.RadGrid.RenderColumnCreated(cols, e.OwnerTableView.Columns)
        Return page
    End Function

    <Fact>
    Public Sub GeneralSettingsAndColumns_AreWhatTheGridRenders()
        Dim page As GridPage = SchemesPage().Run()

        Assert.Matches("<table id=""rGrid_mtv""[^>]*width:450px", page.Html)
        Assert.Matches("<div style=""height:160px;overflow:auto;"">\s*<table id=""rGrid_mtv""", page.Html)
        Dim header As List(Of String()) = page.Cells("rGrid_mtv_h")
        Assert.Equal({"", "&nbsp;", "Scheme&nbsp;name", "Active", "Poll", "&nbsp;"}, header.Select(Function(c) c(1)))
        Assert.Matches("align=""center"".*width:120px", header(2)(0))

        Dim row As List(Of String()) = page.Cells("rGrid_mtv_i0")
        Assert.Equal(6, row.Count)
        Assert.Matches("<input type=""image""[^>]*src=""img/ico16_edit.png""", row(0)(1))
        Assert.Contains("display:none", row(1)(0))
        Assert.Equal("g1", row(1)(1))
        Assert.Matches("align=""right"" valign=""top"".*width:120px", row(2)(0))
        Assert.Equal("First scheme", row(2)(1))
        Assert.Matches("type=""checkbox""[^>]*checked", row(3)(1))
        Assert.Equal("hourly", row(4)(1))
        Assert.Matches("src=""img/ico16_delete.png""", row(5)(1))
        Assert.Contains("confirm(&#39;Delete it?&#39;)", row(5)(1))
        Assert.Equal("daily", page.Cells("rGrid_mtv_i1")(4)(1))
        ' the grid shows the listed columns only
        Assert.DoesNotContain("not-listed", page.Html)
    End Sub

    ''' <summary>Renders the grid with the command row on top, the page's ItemCreated handler calling render.</summary>
    Private Shared Function CommandRowPage(render As Action(Of GridCommandItem)) As GridPage
        Dim page As GridPage = SchemesPage(Sub(g) g.MasterTableView.CommandItemDisplay = GridCommandItemDisplay.Top)
        AddHandler page.Grid.ItemCreated, Sub(s, e) If TypeOf e.Item Is GridCommandItem Then render(CType(e.Item, GridCommandItem))
        Return page
    End Function

    <Fact>
    Public Sub CommandRow_AddsNewRecord_OrRunsTheScript_OrStaysEmpty()
        Dim render As Action(Of GridCommandItem) = Sub(c) Lanbe.RadGrid.RenderCommandRow(c, "Add scheme", "", "ico32_add.png")
        Dim page As GridPage = CommandRowPage(render).Run()
        Dim row As String = page.Row("rGrid_mtv_ct")
        Assert.Matches("<input type=""image""[^>]*src=""img/ico32_add.png""", row)
        Dim link As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(row, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Add scheme</a>")
        Assert.True(link.Success, row)
        Assert.Null(page.Row("rGrid_mtv_ins"))
        ' the link starts an insert: the grid shows its insert row
        Dim posted As GridPage = CommandRowPage(render).Run(page, New NameValueCollection From {{"__EVENTTARGET", link.Groups(1).Value}})
        Assert.NotNull(posted.Row("rGrid_mtv_ins"))

        row = CommandRowPage(Sub(c) Lanbe.RadGrid.RenderCommandRow(c, "Add", "openForm()")).Run().Row("rGrid_mtv_ct")
        Assert.Matches("<img[^>]*onclick=""openForm\(\)""[^>]*src=""img/ico16_plus.gif""", row)
        Assert.Matches("<a[^>]*onclick=""openForm\(\); return false""[^>]*>Add</a>", row)
        Assert.DoesNotContain("__doPostBack", row)

        row = CommandRowPage(Sub(c) Lanbe.RadGrid.RenderCommandRow(c, "", "", "")).Run().Row("rGrid_mtv_ct")
        Assert.DoesNotMatch("<a |<input|<img", row)

        row = CommandRowPage(Sub(c) Lanbe.RadGrid.RenderCommandRow(c, False, "Add", "", "", New Label With {.Text = "filter box"})).Run().Row("rGrid_mtv_ct")
        Assert.Contains("filter box", row)
        Assert.DoesNotMatch("<a |<input|<img", row)
    End Sub

    <Fact>
    Public Sub RowButton_RaisesItsCommand_WithTheRowsKey()
        Dim commands As New List(Of String)
        Dim make As Func(Of GridPage) =
            Function()
                Dim p As GridPage = SchemesPage()
                AddHandler p.Grid.ItemCommand, Sub(s, e) commands.Add(e.CommandName & ":" & Lanbe.RadGrid.GetKeyValue(e.Item, "GUID"))
                Return p
            End Function
        Dim page As GridPage = make().Run()
        make().Run(page, New NameValueCollection From {{"rGrid$mtv$i1$c5.x", "4"}, {"rGrid$mtv$i1$c5.y", "4"}})
        Assert.Equal({"COMMAND_Delete:g2"}, commands)
    End Sub
End Class
