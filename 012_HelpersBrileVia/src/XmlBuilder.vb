' Offers static helpers that create a document with an XML declaration and one root element,
' append child elements with optional attributes, and write a document as the whole HTTP response.
' Callers chain them: XmlInitXmlDoc creates the document, XmlAppendNode fills it through
' DocumentElement and the returned children, and XmlResponseToPage sends it.
Imports System.Xml
Imports System.IO.StringWriter
Imports System.DirectoryServices
Imports System.Web

Partial Public Class XML
    Public Class XmlBuilder
        Public Shared Function XmlInitXmlDoc(rootNodeName As String) As XmlDocument
            Dim doc As New XmlDocument
            ' The empty standalone argument leaves the standalone attribute out of the
            ' declaration.
            Dim dec As XmlDeclaration = doc.CreateXmlDeclaration("1.0", "utf-8", "")
            Dim rootNode As XmlElement
            doc.AppendChild(dec)
            rootNode = doc.CreateElement(rootNodeName)
            doc.AppendChild(rootNode)
            Return doc
        End Function
        Public Shared Function XmlAppendNode(xmlDoc As XmlDocument, parentNode As XmlNode, nodeName As String, innerXml As String) As XmlNode
            Dim child As XmlElement
            child = xmlDoc.CreateElement(nodeName)
            parentNode.AppendChild(child)
            ' The child is appended before its markup is parsed. Invalid innerXml throws an
            ' XmlException but leaves an empty child attached to the parent.
            child.InnerXml = innerXml
            Return child
        End Function
        Public Shared Function XmlAppendNode(xmlDoc As XmlDocument, parentNode As XmlNode, nodeName As String, attribute As XmlNodeAttribute, innerXml As String) As XmlNode
            Dim child As XmlElement
            child = xmlDoc.CreateElement(nodeName)
            parentNode.AppendChild(child)
            child.InnerXml = innerXml
            ' A Nothing attribute yields a plain element, identical to the overload without
            ' attributes.
            If Not attribute Is Nothing Then
                Dim at As XmlAttribute = xmlDoc.CreateAttribute(attribute.Name)
                at.Value = attribute.Value
                child.Attributes.Append(at)
            End If
            Return child
        End Function
        Public Shared Function XmlAppendNode(xmlDoc As XmlDocument, parentNode As XmlNode, nodeName As String, attributes As List(Of XmlNodeAttribute), innerXml As String) As XmlNode
            Dim child As XmlElement
            child = xmlDoc.CreateElement(nodeName)
            parentNode.AppendChild(child)
            child.InnerXml = innerXml
            If Not attributes Is Nothing Then
                ' Attributes are appended in list order. A repeated name replaces the earlier
                ' attribute, so the last value wins.
                For Each attribute As XmlNodeAttribute In attributes
                    Dim at As XmlAttribute = xmlDoc.CreateAttribute(attribute.Name)
                    at.Value = attribute.Value
                    child.Attributes.Append(at)
                Next
            End If
            Return child
        End Function
        Public Shared Sub XmlResponseToPage(xmlDoc As XmlDocument)
            With HttpContext.Current.Response
                ' Clear discards any buffered page output, so the client receives only the XML.
                ' Close then ends the response after the flush.
                .Clear()
                .ContentType = "text/xml"
                .ContentEncoding = System.Text.Encoding.UTF8
                xmlDoc.Save(.Output)
                .Flush()
                .Close()
            End With
        End Sub

        ''' <summary>
        ''' A plain name/value pair used only to carry data into XmlAppendNode.
        ''' </summary>
        Public Class XmlNodeAttribute
            Public Name As String
            Public Value As String
            Public Sub New(_name As String, _value As String)
                Name = _name
                Value = _value
            End Sub
        End Class
    End Class
End Class
