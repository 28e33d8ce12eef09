Imports System.Xml
Imports System.Globalization

''' <summary>
''' Reads and writes XML nodes by paths: element names joined by "\", walked down from the node
''' given and compared without regard to case. For an XmlDocument the first name is the root
''' element; an empty path means the node itself.
''' </summary>
Module _XML

    Enum XML_Attribut
        InnerText
        InnerXML
        InnerXML2Text
    End Enum

    Function XML_getNode(ByVal nNode As XmlNode, ByVal nPfad As String) As XmlNode
        Dim xNodes As List(Of XmlNode) = XML_getNodes(nNode, nPfad, True)
        If xNodes.Count = 0 Then Return Nothing
        Return xNodes(0)
    End Function

    ''' <summary>
    ''' Every node on the path, in all branches, whose attribute nAttribut has the value nWert.
    ''' </summary>
    Function XML_getNodeByAttrib(ByVal nNode As XmlNode, ByVal nPfad As String, ByVal nAttribut As String, ByVal nWert As String) As List(Of XmlNode)
        Return XML_getNodes(nNode, nPfad, False).FindAll(Function(x) XML_getAttributString(x, nAttribut, Nothing) = nWert)
    End Function

    ''' <summary>
    ''' Walks the path level by level; nFirstOnly follows only the first matching child.
    ''' </summary>
    Private Function XML_getNodes(ByVal nNode As XmlNode, ByVal nPfad As String, ByVal nFirstOnly As Boolean) As List(Of XmlNode)
        Dim xNodes As New List(Of XmlNode)
        If nNode Is Nothing Then Return xNodes
        xNodes.Add(nNode)
        For Each xName As String In Split(nPfad, "\")
            If xName = "" Then Continue For
            Dim xNext As New List(Of XmlNode)
            For Each xNode As XmlNode In xNodes
                For Each xChild As XmlNode In xNode.ChildNodes
                    If xChild.NodeType = XmlNodeType.Element AndAlso String.Equals(xChild.Name, xName, StringComparison.OrdinalIgnoreCase) Then
                        xNext.Add(xChild)
                        If nFirstOnly Then Exit For
                    End If
                Next
                If nFirstOnly AndAlso xNext.Count > 0 Then Exit For
            Next
            xNodes = xNext
        Next
        Return xNodes
    End Function

    Function XML_getValueString(ByVal nNode As XmlNode, ByVal nPfad As String, ByVal nAttribut As XML_Attribut, ByVal nDefault As String) As String
        Dim xNode As XmlNode = XML_getNode(nNode, nPfad)
        If xNode Is Nothing Then Return nDefault
        Select Case nAttribut
            Case XML_Attribut.InnerXML
                Return xNode.InnerXml
            Case XML_Attribut.InnerXML2Text
                Return XML_Node2Text(xNode).Trim(ChrW(13), ChrW(10))
            Case Else
                Return xNode.InnerText
        End Select
    End Function

    ''' <summary>
    ''' The text of a node with a line break where the markup breaks a line: after a br and after
    ''' each paragraph.
    ''' </summary>
    Private Function XML_Node2Text(ByVal nNode As XmlNode) As String
        If nNode.NodeType = XmlNodeType.Text OrElse nNode.NodeType = XmlNodeType.CDATA Then Return nNode.Value
        Dim xText As String = ""
        For Each xChild As XmlNode In nNode.ChildNodes
            xText &= XML_Node2Text(xChild)
        Next
        Select Case nNode.Name.ToLower
            Case "br", "p"
                xText &= vbCrLf
        End Select
        Return xText
    End Function

    Function XML_getValueDouble(ByVal nDecimalSep As String, ByVal nNode As XmlNode, ByVal nPfad As String, ByVal nDefault As Double) As Double
        Dim xValue As Double
        If Double.TryParse(XML_getValueString(nNode, nPfad, XML_Attribut.InnerText, "").Trim, NumberStyles.Float, CultureInfo.InvariantCulture, xValue) Then Return xValue
        Return nDefault
    End Function

    Function XML_getAttributString(ByVal nNode As XmlNode, ByVal nName As String, ByVal nDefault As String) As String
        If nNode Is Nothing OrElse nNode.Attributes Is Nothing Then Return nDefault
        For Each xAttr As XmlAttribute In nNode.Attributes
            If String.Equals(xAttr.Name, nName, StringComparison.OrdinalIgnoreCase) Then Return xAttr.Value
        Next
        Return nDefault
    End Function

    Sub XML_setAttributString(ByVal nNode As XmlNode, ByVal nName As String, ByVal nWert As String)
        Dim xAttr As XmlAttribute = nNode.Attributes(nName)
        If xAttr Is Nothing Then xAttr = nNode.Attributes.Append(nNode.OwnerDocument.CreateAttribute(nName))
        xAttr.Value = nWert
    End Sub

    ''' <summary>
    ''' Appends a child element with the text nWert to nParent and returns it.
    ''' </summary>
    Function XML_setNode(ByVal nDoc As XmlDocument, ByVal nParent As XmlNode, ByVal nName As String, ByVal nWert As String) As XmlNode
        Dim xNode As XmlNode = nParent.AppendChild(nDoc.CreateElement(nName, nParent.NamespaceURI))
        If nWert <> "" Then xNode.InnerText = nWert
        Return xNode
    End Function

End Module
