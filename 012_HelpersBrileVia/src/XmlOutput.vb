' Converts an XmlDocument to a string and builds simple XML responses. XMLResponse takes a root
' name, a sub-root name and a list of Node name/markup pairs. It builds root, then sub-root, then
' one element per Node, and writes the result as the entire HTTP response. All three properties
' must be set before ResponseToPage runs.
Imports System.Xml
Imports System.IO
Imports System.IO.StringWriter
Imports System.DirectoryServices
Imports System.Web

Partial Public Class XML
    Partial Public Class Converts
        Public Shared Function XmlDocToString(xmlDoc As XmlDocument) As String
            Dim memoryStream As New MemoryStream
            xmlDoc.Save(memoryStream)
            ' The stream's bytes are decoded as UTF-8 text.
            Dim result As String = InOut.MemoryStreamToString(memoryStream, System.Text.Encoding.UTF8)
            memoryStream.Dispose()
            memoryStream.Close()
            ' A declaration found past position 0 means something precedes it, such as a byte
            ' order mark character. Everything before "<?xml" is cut off, so the string starts
            ' with the declaration.
            If result > "" AndAlso result.IndexOf("<?xml") > 0 Then
                result = result.Substring(result.IndexOf("<?xml"))
            End If
            Return result
        End Function

    End Class

    Partial Public Class XMLResponse
        ''' <summary>
        ''' Shared by every instance, and each build overwrites it. The lock makes building and
        ''' capturing one step, so each call keeps its own document.
        ''' </summary>
        Friend Shared xmlDoc As XmlDocument
        Private Shared ReadOnly _xmlDocLock As New Object
        Private _rootNodeName As String
        Private _subRootNodeName As String
        Private _nodes As List(Of Node)

        Public WriteOnly Property RootNodeName As String
            Set(value As String)
                _rootNodeName = value
            End Set
        End Property
        Public WriteOnly Property SubRootNodeName As String
            Set(value As String)
                _subRootNodeName = value
            End Set
        End Property
        Public WriteOnly Property Nodes As List(Of Node)
            Set(value As List(Of Node))
                _nodes = value
            End Set
        End Property


        Private Sub BuildXmlDocument()
            Dim child As XmlNode
            ' This document has no XML declaration, unlike the one from XmlInitXmlDoc.
            xmlDoc = New XmlDocument()
            Dim root As XmlElement = xmlDoc.CreateElement(_rootNodeName)
            xmlDoc.AppendChild(root)
            Dim subRoot As XmlElement = xmlDoc.CreateElement(_subRootNodeName)
            root.AppendChild(subRoot)

            ' Nodes must have been set, and each NodeName must be a valid element name. Otherwise
            ' CreateElement or the loop throws.
            For Each node As Node In _nodes
                child = xmlDoc.CreateElement(node.NodeName)
                child.InnerXml = node.InnerXml
                subRoot.AppendChild(child)
            Next
        End Sub

        Public Sub ResponseToPage()
            Dim doc As XmlDocument
            SyncLock _xmlDocLock
                BuildXmlDocument()
                ' The reference is captured under the lock so that the slower response write can
                ' happen outside it.
                doc = xmlDoc
            End SyncLock
            ' Clears earlier output and closes the response, so nothing else on the page is sent
            ' after the XML.
            With HttpContext.Current.Response
                .Clear()
                .ContentType = "text/xml"
                .ContentEncoding = System.Text.Encoding.UTF8
                doc.Save(.Output)
                .Flush()
                .Close()
            End With
        End Sub

        ''' <summary>
        ''' A name plus raw inner markup; InnerXml is parsed when the document is built, so it must
        ''' be well-formed.
        ''' </summary>
        Public Class Node
            Public NodeName As String
            Public InnerXml As String

            Sub New(_nodeName As String, _innerXml As String)
                NodeName = _nodeName
                InnerXml = _innerXml
            End Sub
        End Class
    End Class

End Class
