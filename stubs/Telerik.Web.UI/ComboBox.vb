' Stand-in for Telerik UI for ASP.NET AJAX (Telerik.Web.UI), which no package registry serves: the combo box,
' written from this program's calls only. It renders a plain <select>; $find(clientID).get_value() reads it.
Imports System.Collections.ObjectModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Class RadComboBoxItem
        Public Property Text As String = ""
        Public Property Value As String = ""
        Friend Owner As RadComboBoxItemCollection
        Private _selected As Boolean

        Public Sub New()
        End Sub
        Public Sub New(text As String, value As String)
            Me.Text = text
            Me.Value = value
        End Sub

        ''' <summary>Selecting an item unselects the other items of its combo box.</summary>
        Public Property Selected As Boolean
            Get
                Return _selected
            End Get
            Set(value As Boolean)
                If value AndAlso Owner IsNot Nothing Then
                    For Each other As RadComboBoxItem In Owner
                        other._selected = False
                    Next
                End If
                _selected = value
            End Set
        End Property
    End Class

    ''' <summary>The items; changed after the combo box tracks its view state, they are kept there from then on.</summary>
    Public Class RadComboBoxItemCollection
        Inherits Collection(Of RadComboBoxItem)
        Private ReadOnly _combo As RadComboBox
        Friend Sub New(combo As RadComboBox)
            _combo = combo
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As RadComboBoxItem)
            item.Owner = Me
            MyBase.InsertItem(index, item)
            _combo.ItemsChanged()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _combo.ItemsChanged()
        End Sub
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)
        Public Property DataSource As Object
        Public Property DataTextField As String = ""
        Public Property DataValueField As String = ""
        Public Property AutoPostBack As Boolean
        Public ReadOnly Property Items As RadComboBoxItemCollection
        Private _itemsInState As Boolean
        Private _old As RadComboBoxItem

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Select)
            Items = New RadComboBoxItemCollection(Me)
        End Sub

        Friend Sub ItemsChanged()
            If IsTrackingViewState Then _itemsInState = True
        End Sub

        Public ReadOnly Property SelectedItem As RadComboBoxItem
            Get
                Return Items.FirstOrDefault(Function(i) i.Selected)
            End Get
        End Property

        Public Function FindItemByValue(value As String) As RadComboBoxItem
            Return Items.FirstOrDefault(Function(i) i.Value = value)
        End Function

        ''' <summary>Replaces the items by the rows of DataSource (DataTextField / DataValueField).</summary>
        Public Overrides Sub DataBind()
            MyBase.DataBind()
            Items.Clear()
            Dim source As Object = DataSource
            If TypeOf source Is DataTable Then source = DirectCast(source, DataTable).DefaultView
            If TypeOf source Is IEnumerable Then
                For Each record As Object In DirectCast(source, IEnumerable)
                    Items.Add(New RadComboBoxItem(
                        CStr(If(DataTextField = "", record.ToString(), DataBinder.GetPropertyValue(record, DataTextField, Nothing))),
                        CStr(If(DataValueField = "", record.ToString(), DataBinder.GetPropertyValue(record, DataValueField, Nothing)))))
                Next
            End If
        End Sub

        Protected Overrides Function SaveViewState() As Object
            Dim list As String() = Nothing
            If _itemsInState Then list = Items.SelectMany(Function(i) New String() {i.Text, i.Value}).ToArray()
            Return New Object() {MyBase.SaveViewState(), list, Items.IndexOf(SelectedItem)}
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Object() = DirectCast(savedState, Object())
            MyBase.LoadViewState(state(0))
            Dim list As String() = DirectCast(state(1), String())
            If list IsNot Nothing Then
                Items.Clear()
                For i As Integer = 0 To list.Length - 1 Step 2
                    Items.Add(New RadComboBoxItem(list(i), list(i + 1)))
                Next
                _itemsInState = True
            End If
            Dim selected As Integer = CInt(state(2))
            If selected >= 0 AndAlso selected < Items.Count Then Items(selected).Selected = True
            _old = If(SelectedItem, Items.FirstOrDefault())
        End Sub

        ''' <summary>Selects the posted item; a change from the item shown at the last render raises SelectedIndexChanged.</summary>
        Public Function LoadPostData(postDataKey As String, postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As RadComboBoxItem = FindItemByValue(postCollection(postDataKey))
            If posted Is Nothing Then Return False
            posted.Selected = True
            Return _old Is Nothing OrElse posted.Value <> _old.Value
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs)
        End Sub

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            If Page IsNot Nothing Then ClientScripts.Register(Me, String.Format("TelerikStandIn.combo('{0}');", ClientID))
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack AndAlso Page IsNot Nothing Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For Each item As RadComboBoxItem In Items
                writer.AddAttribute(HtmlTextWriterAttribute.Value, item.Value)
                If item.Selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
                writer.RenderBeginTag(HtmlTextWriterTag.Option)
                writer.WriteEncodedText(item.Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class
End Namespace
