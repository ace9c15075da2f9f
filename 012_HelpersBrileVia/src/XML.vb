' Edits and builds XML in place. SetNodeValue loads a file, changes the text of the "value" child
' under the first XPath match, and saves the file back. MakeXPath walks a slash-separated path and
' creates each missing element as it goes, returning the deepest node.
Imports System.Xml
Imports System.IO.StringWriter
Imports System.DirectoryServices
Imports System.Web

Partial Public Class XML
    Public Shared Function SetNodeValue(xmlPath As String, selectNodeXPath As String, value As String) As Boolean
        Dim ndDoc As New XmlDocument()
        ndDoc.Load(xmlPath)
        Dim root As XmlNode = ndDoc.DocumentElement()
        ' Matches the first node for selectNodeXPath, for example field[id="software_folder_path"];
        ' only its first value child is changed.
        Dim node As XmlNode = root.SelectSingleNode(selectNodeXPath)
        Dim valueNode As XmlNode
        If Not node Is Nothing Then
            valueNode = node.SelectSingleNode("value")
            If Not valueNode Is Nothing Then
                valueNode.InnerText = value
            End If
        End If
        ' The file is saved even when nothing matched, so it is rewritten in every case.
        ndDoc.Save(xmlPath)
        ' Returns True only when both the matched node and its "value" child exist.
        Return Not node Is Nothing AndAlso Not valueNode Is Nothing
    End Function
    Public Shared Function MakeXPath(doc As XmlDocument, parent As XmlNode, xpath As String, innerXml As String) As XmlNode
        Dim node As XmlNode
        ' For "/a/b/c/", trimming and splitting give {"a","b","c"}. The first pass handles "a" and
        ' then recurses with "b/c". An empty path splits to {""} and returns parent, which ends
        ' the recursion.
        Dim nodes As String() = xpath.Trim("/"c).Split("/"c)
        Dim name As String = nodes(0)
        Dim i As Integer
        If String.IsNullOrEmpty(name) Then Return parent
        node = parent.SelectSingleNode(name)
        If node Is Nothing Then
            node = parent.AppendChild(doc.CreateElement(name))
            ' innerXml is applied only to a newly created first element, because the recursion
            ' passes "". An existing element keeps its content.
            node.InnerXml = innerXml
        End If
        ' The array has nodes.Length - 1 slots; a single segment gives an empty array, which joins
        ' to "" and ends the recursion.
        Dim children(nodes.Length - 2) As String
        For i = 0 To nodes.Length - 2
            children.SetValue(nodes(i + 1), i)
        Next
        Dim remainder As String = String.Join("/", children)
        Return MakeXPath(doc, node, remainder, "")
    End Function

End Class
