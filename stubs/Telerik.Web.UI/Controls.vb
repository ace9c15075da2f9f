' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: tab strip and
' multi-page, editor, date picker and calendar, chart, progress controls and drop-down tree (the members the
' grid helpers name only), written from this program's calls only; plain HTML, no skins.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

#Region "tab strip and multi-page"
    Public Class RadTab
        Public Property Text As String = ""
        ''' <summary>ID of the RadPageView (in the same naming container) that the tab shows.</summary>
        Public Property PageViewID As String = ""
    End Class

    Public Class RadTabCollection
        Inherits Collection(Of RadTab)
    End Class

    ''' <summary>Tabs switching page views on the client; the selected tab is posted back in a hidden field.</summary>
    <ParseChildren(True), PersistChildren(False)>
    Public Class RadTabStrip
        Inherits WebControl
        Implements IPostBackDataHandler

        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As New RadTabCollection

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return If(ViewState("SelectedIndex"), 0)
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Private Function PageView(tab As RadTab) As RadPageView
            If tab.PageViewID = "" Then Return Nothing
            Return TryCast(NamingContainer.FindControl(tab.PageViewID), RadPageView)
        End Function

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ClientScripts.Register(Me, "")
            If SelectedIndex < Tabs.Count Then
                Dim view As RadPageView = PageView(Tabs(SelectedIndex))
                Dim multiPage As RadMultiPage = If(view Is Nothing, Nothing, TryCast(view.Parent, RadMultiPage))
                If multiPage IsNot Nothing Then multiPage.SelectedIndex = multiPage.PageViews.ToList().IndexOf(view)
            End If
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.Write("<input type=""hidden"" id=""{0}_sel"" name=""{1}"" value=""{2}"" />", ClientID, UniqueID, SelectedIndex)
            For i As Integer = 0 To Tabs.Count - 1
                Dim view As RadPageView = PageView(Tabs(i))
                writer.AddAttribute(HtmlTextWriterAttribute.Href, "#")
                writer.AddAttribute(HtmlTextWriterAttribute.Class, If(i = SelectedIndex, "rtsLink rtsSelected", "rtsLink"))
                writer.AddAttribute(HtmlTextWriterAttribute.Onclick, String.Format("return TelerikStandIn.tab(this, '{0}_sel', {1}, '{2}');",
                                    ClientID, i, If(view Is Nothing, "", view.ClientID)))
                writer.RenderBeginTag(HtmlTextWriterTag.A)
                writer.WriteEncodedText(Tabs(i).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index As Integer
            If Integer.TryParse(postCollection(postDataKey), index) Then SelectedIndex = index
            Return False
        End Function
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class RadPageView
        Inherits Panel
        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "rmpView")
        End Sub
    End Class

    Public Class RadPageViewCollection
        Implements IEnumerable(Of RadPageView)
        Private ReadOnly _owner As RadMultiPage
        Friend Sub New(owner As RadMultiPage)
            _owner = owner
        End Sub
        Public Sub Add(pageView As RadPageView)
            _owner.Controls.Add(pageView)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of RadPageView) Implements IEnumerable(Of RadPageView).GetEnumerator
            Return _owner.Controls.OfType(Of RadPageView)().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' Shows the selected page view (set by the tab strip on each request); the others are rendered hidden so
    ''' the tab strip can switch on the client.
    ''' </summary>
    <ParseChildren(False), PersistChildren(True)>
    Public Class RadMultiPage
        Inherits WebControl
        Public ReadOnly Property PageViews As RadPageViewCollection
        Friend Property SelectedIndex As Integer

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
            PageViews = New RadPageViewCollection(Me)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim i As Integer = 0
            For Each view As RadPageView In PageViews
                If i = SelectedIndex Then view.Style.Remove("display") Else view.Style("display") = "none"
                i += 1
            Next
            MyBase.RenderContents(writer)
        End Sub
    End Class
#End Region

#Region "editor, date picker, calendar"
    ''' <summary>
    ''' A text area whose Content is posted back. The form sends it URI-encoded in a hidden field, as HTML in a
    ''' posted field would fail ASP.NET's request validation.
    ''' </summary>
    Public Class RadEditor
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Textarea)
        End Sub

        Public Property Content As String
            Get
                Return If(CStr(ViewState("Content")), "")
            End Get
            Set(value As String)
                ViewState("Content") = value
            End Set
        End Property

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Page.ClientScript.RegisterOnSubmitStatement(GetType(RadEditor), ClientID,
                String.Format("document.getElementById('{0}_post').value = encodeURIComponent(document.getElementById('{0}').value);", ClientID))
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Rows, "12")
            writer.AddAttribute(HtmlTextWriterAttribute.Cols, "80")
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.Write("<input type=""hidden"" id=""{0}_post"" name=""{1}"" />", ClientID, UniqueID)
            MyBase.Render(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.WriteEncodedText(Content)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Content = Uri.UnescapeDataString(If(postCollection(postDataKey), ""))
            Return False
        End Function
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class RadDateInput
        Public Property DateFormat As String = ""
        Public Property DisplayDateFormat As String = ""
    End Class

    ''' <summary>A browser date input (posted as yyyy-MM-dd under the control's UniqueID).</summary>
    Public MustInherit Class DateInputControl
        Inherits WebControl
        Implements IPostBackDataHandler
        Friend Value As Date?

        Protected Sub New()
            MyBase.New(HtmlTextWriterTag.Input)
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Type, "date")
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If Value.HasValue Then writer.AddAttribute(HtmlTextWriterAttribute.Value, Value.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As Date
            If Date.TryParseExact(postCollection(postDataKey), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, posted) Then Value = posted Else Value = Nothing
            Return False
        End Function
        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub
    End Class

    Public Class RadDatePicker
        Inherits DateInputControl
        Public ReadOnly Property DateInput As New RadDateInput
        Public Property RegisterWithScriptManager As Boolean
        Public Property SelectedDate As Date?
            Get
                Return Value
            End Get
            Set(value As Date?)
                Me.Value = value
            End Set
        End Property
    End Class

    Public Class RadCalendar
        Inherits DateInputControl
        Public Property SelectedDate As Date
            Get
                Return Value.GetValueOrDefault()
            End Get
            Set(value As Date)
                Me.Value = value
            End Set
        End Property
    End Class
#End Region

#Region "chart, progress"
    Public Class ChartSeriesItem
        Public Property YValue As Double
        Public Property Label As String = ""
    End Class

    Public Class ChartSeries
        Public Property Name As String = ""
        Public ReadOnly Property Items As New List(Of ChartSeriesItem)
        Public Sub AddItem(value As Double, label As String)
            Items.Add(New ChartSeriesItem With {.YValue = value, .Label = label})
        End Sub
    End Class

    ''' <summary>Draws its series as a table: one row per item label, one column per series.</summary>
    Public Class RadChart
        Inherits WebControl
        Public ReadOnly Property Series As New List(Of ChartSeries)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Table)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            writer.Write("<tr><th></th>")
            For Each s As ChartSeries In Series
                writer.Write("<th>{0}</th>", System.Web.HttpUtility.HtmlEncode(s.Name))
            Next
            writer.Write("</tr>")
            Dim rows As Integer = If(Series.Count = 0, 0, Series.Max(Function(s) s.Items.Count))
            For i As Integer = 0 To rows - 1
                Dim label As String = Series.Where(Function(s) i < s.Items.Count).First().Items(i).Label
                writer.Write("<tr><td>{0}</td>", System.Web.HttpUtility.HtmlEncode(label))
                For Each s As ChartSeries In Series
                    writer.Write("<td style=""text-align:right"">{0}</td>", If(i < s.Items.Count, s.Items(i).YValue.ToString(), ""))
                Next
                writer.Write("</tr>")
            Next
        End Sub
    End Class

    ''' <summary>Upload progress needs the vendor's upload module; renders nothing.</summary>
    Public Class RadProgressManager
        Inherits WebControl
        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    Public Class RadProgressArea
        Inherits WebControl
        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class
#End Region

#Region "drop-down tree"
    Public Class RadTreeNode
        Public Property Value As String = ""
        Public Property Selected As Boolean
        Public Property Expanded As Boolean
        Public ReadOnly Property Nodes As RadTreeNodeCollection
        Friend ParentNode As RadTreeNode
        Friend Tree As RadTreeView

        Public Sub New()
            Nodes = New RadTreeNodeCollection(Nothing, Me)
        End Sub

        Public ReadOnly Property TreeView As RadTreeView
            Get
                Return If(ParentNode Is Nothing, Tree, ParentNode.TreeView)
            End Get
        End Property

        Public Sub ExpandParentNodes()
            Dim node As RadTreeNode = ParentNode
            While node IsNot Nothing
                node.Expanded = True
                node = node.ParentNode
            End While
        End Sub
    End Class

    Public Class RadTreeNodeCollection
        Inherits Collection(Of RadTreeNode)
        Private ReadOnly _tree As RadTreeView, _parent As RadTreeNode
        Friend Sub New(tree As RadTreeView, parent As RadTreeNode)
            _tree = tree
            _parent = parent
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As RadTreeNode)
            item.Tree = _tree
            item.ParentNode = _parent
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class RadTreeView
        Inherits Control
        Public ReadOnly Property Nodes As RadTreeNodeCollection
        Public Sub New()
            Nodes = New RadTreeNodeCollection(Me, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' The embedded tree's naming container. No page of this program shows one: only the members that
    ''' HelpersLanbeVia.DropDownTree uses.
    ''' </summary>
    Public Class RadDropDownTree
        Inherits WebControl
        Implements INamingContainer
        Public ReadOnly Property EmbeddedTree As New RadTreeView
        Public Property SelectedValue As String = ""

        Public Sub New()
            Controls.Add(EmbeddedTree)
        End Sub
    End Class
#End Region
End Namespace
