' Finds every node whose value equals a given string in a RadDropDownTree's embedded tree,
' searching depth-first by recursion. Each match is selected, collapsed and revealed, and the
' owning dropdown's SelectedValue is set.
Imports Telerik.Web.UI

Public Class DropDownTree
    Public Shared Sub SetSelectedItem(value As String, dropDownTree As RadDropDownTree)
        Dim radTreeView As RadTreeView = dropDownTree.EmbeddedTree
        SelectTreeNode(value, radTreeView.Nodes)
    End Sub

    Private Shared Sub SelectTreeNode(value As String, nodes As RadTreeNodeCollection)
        For Each node As RadTreeNode In nodes
            ' A matching node's children are not searched, but the loop goes on to its siblings.
            If node.Value = value Then
                node.Selected = True
                node.Expanded = False
                node.ExpandParentNodes()
                ' Reaches the owning dropdown through the tree's NamingContainer, so its
                ' SelectedValue matches the node.
                TryCast(node.TreeView.NamingContainer, RadDropDownTree).SelectedValue = value
            Else
                SelectTreeNode(value, node.Nodes)
            End If
        Next
    End Sub
End Class
