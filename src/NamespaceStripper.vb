Imports System.Xml

''' <summary>
''' Copies an XML document without namespaces: the namespace declarations and the named attributes
''' are dropped, and every element and attribute stands under its bare local name.
''' </summary>
Class NamespaceStripper

    Private m_NamespaceURI As String
    Private m_Attribute() As String

    ''' <param name="nNamespaceURI">Namespace of the declarations to drop</param>
    ''' <param name="nAttribute">Local names of the attributes to drop, joined by "|"</param>
    Sub New(ByVal nNamespaceURI As String, ByVal nAttribute As String)
        m_NamespaceURI = nNamespaceURI
        m_Attribute = Split(nAttribute, "|")
    End Sub

    Function StripNamespace(ByVal nDoc As XmlDocument) As XmlDocument
        Dim xDoc As New XmlDocument
        xDoc.PreserveWhitespace = nDoc.PreserveWhitespace
        For Each xNode As XmlNode In nDoc.ChildNodes
            If xNode.NodeType <> XmlNodeType.DocumentType Then xDoc.AppendChild(StripNode(xDoc, xNode))
        Next
        Return xDoc
    End Function

    Private Function StripNode(ByVal nDoc As XmlDocument, ByVal nNode As XmlNode) As XmlNode
        If nNode.NodeType <> XmlNodeType.Element Then Return nDoc.ImportNode(nNode, False)
        Dim xElement As XmlElement = nDoc.CreateElement(nNode.LocalName)
        For Each xAttr As XmlAttribute In nNode.Attributes
            If xAttr.NamespaceURI <> m_NamespaceURI AndAlso Array.IndexOf(m_Attribute, xAttr.LocalName) < 0 Then
                xElement.SetAttribute(xAttr.LocalName, xAttr.Value)
            End If
        Next
        For Each xChild As XmlNode In nNode.ChildNodes
            xElement.AppendChild(StripNode(nDoc, xChild))
        Next
        Return xElement
    End Function

End Class
