' Reads and sets a Telerik RadComboBox selection by item value. Reading gives Nothing when no item
' is selected. Setting leaves the selection unchanged when no item has that value.
Imports Telerik.Web.UI
Public Class RadComboBox

    Public Shared Function GetSelectedValue(radCombo As Telerik.Web.UI.RadComboBox) As Object
        Dim returnValue As Object = Nothing
        Dim selectedItem As RadComboBoxItem = radCombo.SelectedItem
        If selectedItem IsNot Nothing Then
            returnValue = selectedItem.Value
        End If
        Return returnValue
    End Function

    'To select an item in a combobox
    Public Shared Sub SetSelectedItemList(ByRef radCombo As Telerik.Web.UI.RadComboBox, value As Object)
        Dim radComboItem As RadComboBoxItem = Nothing
        ' CStr turns the value into text to match against item values, so 5 finds an item whose
        ' value is "5".
        radComboItem = radCombo.FindItemByValue(CStr(value))
        If radComboItem Is Nothing = False Then
            radComboItem.Selected = True
        End If
    End Sub
End Class
