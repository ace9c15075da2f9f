' Shared helpers for ASP.NET Web Forms controls: reading a posted checkbox, selecting list items
' by value, applying preset widths and CSS classes to buttons and text boxes, configuring
' required-field validators with an image message, and building a two-level navigation menu.
' DrawMenu ties client and server together: it registers a jQuery hover script and builds nested
' ul/li markup whose links carry the CSS class that the script selects on. RequiredFieldValidator
' keeps its image folder and file name in shared fields, so values set through its properties
' apply to every later InitValidator call in the application.
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class Controls
    ''' <summary>
    ''' Lire la valeur (0 ou 1) d'un CheckBox
    ''' </summary>
    ''' <param name="cBox">La CheckBox (runat server)</param>
    ''' <returns>0 ou 1</returns>
    ''' <remarks></remarks>
    Public Shared Function GetCheckBoxValue(cBox As CheckBox) As Integer
        ' Reads the raw posted value by UniqueID rather than the Checked property; a checked box
        ' posts "on", while an unchecked box is not posted at all, so the lookup gives Nothing,
        ' which does not equal "on" and yields 0.
        Return IIf(HttpContext.Current.Request(cBox.UniqueID) = "on", 1, 0)
    End Function

    ''' <summary>
    ''' Sélectionner un item par sa valeur
    ''' </summary>
    ''' <param name="dropDownControl">DropDownList à manipuler</param>
    ''' <param name="value">Valeur de l'item à sélectionner</param>
    ''' <remarks></remarks>
    Public Shared Sub SetSelectedItem(ByRef dropDownControl As DropDownList, ByVal value As String)
        Dim i As Integer
        ' The -1 sentinel means that when no item matches, the current selection is left as it is
        ' instead of being cleared.
        Dim selectIndex As Integer = -1
        For i = 0 To dropDownControl.Items.Count - 1
            ' Exit For makes the first item with a matching value win when values are duplicated.
            If dropDownControl.Items(i).Value = value Then
                selectIndex = i
                Exit For
            End If
        Next
        If selectIndex > -1 Then
            dropDownControl.SelectedIndex = selectIndex
        End If
    End Sub

    ''' <summary>
    ''' Sélectionner un item par sa valeur dans un RadioButtonList (même méthode que DropDown)
    ''' </summary>
    ''' <param name="dropDownControl"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetSelectedItem(ByRef dropDownControl As RadioButtonList, ByVal value As String)
        ' Same search as the DropDownList overload: first match selected, no match leaves the
        ' selection unchanged.
        Dim i As Integer
        Dim selectIndex As Integer = -1
        For i = 0 To dropDownControl.Items.Count - 1
            If dropDownControl.Items(i).Value = value Then
                selectIndex = i
                Exit For
            End If
        Next
        If selectIndex > -1 Then
            dropDownControl.SelectedIndex = selectIndex
        End If
    End Sub

    Public Class Button
        ''' <summary>
        ''' Paramètre de bases prédéfini du bouton
        ''' </summary>
        ''' <param name="ctrl">Le bouton</param>
        ''' <remarks></remarks>
        Public Shared Sub InitButton(ctrl As Web.UI.WebControls.Button, ByVal cssClass As String)
            ctrl.CssClass = cssClass
        End Sub
    End Class

    Public Class TextBox
        ''' <summary>
        ''' Scripts par défaut d'une textBox
        ''' </summary>
        ''' <param name="ctrl">La textBox</param>
        ''' <param name="textMode">Model du text</param>
        ''' <param name="columns">Largeur visuel du champ</param>
        ''' <param name="maxLength">Nombre de caractères autorisés</param>
        ''' <remarks></remarks>
        Public Shared Sub InitTextBox(ctrl As Web.UI.WebControls.TextBox, ByVal textMode As TextBoxMode, columns As Integer, ByVal maxLength As Integer, ByVal cssClass As String)
            ' Columns sets the visible width in characters; MaxLength has no effect when textMode
            ' is MultiLine.
            ctrl.Columns = columns
            ctrl.TextMode = textMode
            ctrl.MaxLength = maxLength
            ctrl.CssClass = cssClass
        End Sub
    End Class

    Public Class RequiredFieldValidator

#Region "Members"
        ''' <summary>
        ''' Default relative path, resolved by the browser against the page URL; being shared, it is
        ''' one value for the whole application.
        ''' </summary>
        Private Shared _imagesFolder As String = "../../images/"
        Private Shared _imageName As String = "ico16_false.png"
#End Region

        ''' <summary>
        ''' The property is untyped, so any assigned value is stored through implicit conversion to
        ''' String.
        ''' </summary>
        Public Shared WriteOnly Property ImagesFolder()
            Set(value)
                _imagesFolder = value
            End Set
        End Property

        Public Shared WriteOnly Property ImageName()
            Set(value)
                _imageName = value
            End Set
        End Property

        ''' <summary>
        ''' Initialise un RequiredFieldValidator
        ''' </summary>
        ''' <param name="validator">Le control à initialiser</param>
        ''' <param name="controlToValidate">Le control à valider (Control Web)</param>
        ''' <remarks></remarks>
        Public Shared Sub InitValidator(validator As Web.UI.WebControls.RequiredFieldValidator, controlToValidate As Web.UI.Control)
            ' ControlToValidate takes the server ID, not the ClientID, so the validator and the
            ' target must share a naming container.
            validator.ControlToValidate = controlToValidate.ID
            ' The validator's inline text becomes an image; the folder must end with a slash,
            ' since "../../images/" & "ico16_false.png" is plain concatenation.
            validator.Text = HelpersBrileVia.HTML.ImageTag(_imagesFolder & _imageName, "", "", "")
        End Sub
    End Class

    Public Class Menu

        Public Class MenuItem

            ''' <summary>
            ''' Parent links items into a tree; Nothing marks a top-level entry.
            ''' </summary>
            Public Parent As MenuItem
            Public Label As String
            Public IconURL As String
            Public NavigationUrl As String
            Public CssClass As String

            Public Sub New(_parent As MenuItem, _label As String, _iconURL As String, _navigationUrl As String, _cssClass As String)
                Parent = _parent
                Label = _label
                IconURL = _iconURL
                NavigationUrl = _navigationUrl
                CssClass = _cssClass
            End Sub

            ''' <summary>
            ''' This overload leaves CssClass as Nothing, which String.Format later renders as an
            ''' empty string.
            ''' </summary>
            Public Sub New(_parent As MenuItem, _label As String, _iconURL As String, _navigationUrl As String)
                Parent = _parent
                Label = _label
                IconURL = _iconURL
                NavigationUrl = _navigationUrl
            End Sub
        End Class

        Public Shared Sub DrawMenu(menuItems As List(Of MenuItem), menuContainer As HtmlGenericControl, infoContainer As HtmlGenericControl)
            ' This class is both the jQuery selector in the script and part of every link's class,
            ' so the two must stay identical.
            Const listItemCssClass As String = "obnorel_menu_li"

            ' === Registering helper JS script
            Dim jSHelper As New StringBuilder
            With jSHelper
                .Append(Environment.NewLine & "$(function(){")

                ' ClientID is used because the script runs in the browser against rendered element
                ' ids.
                .AppendFormat(Environment.NewLine & "  var $infoContainer = $('#{0}');", infoContainer.ClientID)
                .AppendFormat(Environment.NewLine & "  $('.{0}').hover(", listItemCssClass)
                ' On hover-in the info box shows the link's title (the item label); on hover-out
                ' it is reset to a non-breaking space.
                .Append(Environment.NewLine & "            function(){ $infoContainer.html($(this).attr('title')) },")
                .Append(Environment.NewLine & "            function(){ $infoContainer.html('&nbsp;') }")
                .Append(Environment.NewLine & "        );")

                .Append(Environment.NewLine & "});")
            End With

            Scripts.RegisterBlockHeader(jSHelper.ToString, "js_obnorel_menu")


            ' === Populating
            ' == Main items first
            Dim baseUL = New HtmlGenericControl("ul")
            menuContainer.Controls.Add(baseUL)

            ' Only roots are taken here, in list order; only roots and their direct children are
            ' ever rendered, so deeper descendants never appear.
            For Each mainItem In menuItems.FindAll(Function(x) x.Parent Is Nothing)
                ' We add the element
                Dim listItemContainer = New HtmlGenericControl("li")
                baseUL.Controls.Add(listItemContainer)

                Dim listItemLink = New HyperLink()
                listItemContainer.Controls.Add(listItemLink)

                listItemLink.Attributes.Add("title", mainItem.Label)
                ' With ImageUrl set the link renders as an image, and the label travels only in
                ' the title attribute that the hover script reads.
                listItemLink.ImageUrl = mainItem.IconURL
                listItemLink.NavigateUrl = mainItem.NavigationUrl
                ' For example, CssClass "home" gives "obnorel_menu_li home"; a Nothing CssClass
                ' leaves a trailing space.
                listItemLink.CssClass = String.Format("{0} {1}", listItemCssClass, mainItem.CssClass)

                ' ==== Now handle sub items
                Dim listSubItemContainer As HtmlGenericControl
                With mainItem
                    ' Is compares references, so a child must point to the same MenuItem instance
                    ' as its parent entry in the list, not to an equal copy; the whole list is
                    ' rescanned for each root.
                    Dim subLevelItem As List(Of MenuItem) = menuItems.FindAll(Function(subItem) subItem.Parent Is mainItem)
                    ' Roots without children get no nested ul at all.
                    If subLevelItem.Count > 0 Then
                        listSubItemContainer = New HtmlGenericControl("ul")
                        listItemContainer.Controls.Add(listSubItemContainer)

                        For Each subMenuItem In subLevelItem
                            Dim subListItemContainer As New HtmlGenericControl("li")
                            listSubItemContainer.Controls.Add(subListItemContainer)

                            Dim subListItemLink = New HyperLink()
                            subListItemContainer.Controls.Add(subListItemLink)
                            subListItemLink.Attributes.Add("title", subMenuItem.Label)
                            subListItemLink.ImageUrl = subMenuItem.IconURL
                            subListItemLink.NavigateUrl = subMenuItem.NavigationUrl
                            subListItemLink.CssClass = String.Format("{0} {1}", listItemCssClass, subMenuItem.CssClass)
                        Next
                    End If
                End With

            Next
        End Sub
    End Class
End Class
