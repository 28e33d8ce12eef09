Imports System.Globalization
Imports System.Threading
Imports System.Xml
Imports syrora.PelneLio
Imports Xunit

''' <summary>
''' Exercises the _XML helpers on small inline documents. The checks cover backslash paths that
''' start at the root element and match names without regard to case, searches by attribute, and
''' text taken from markup with line breaks. They also cover numbers read under a German culture,
''' setters that create nodes or overwrite attributes, and NamespaceStripper reducing a namespaced
''' GAEB document to local names that the same path helpers can read.
''' </summary>
Public Class XmlRules

    Private Function Doc(ByVal xml As String) As XmlDocument
        Dim xDoc As New XmlDocument
        xDoc.LoadXml(xml)
        Return xDoc
    End Function

    <Fact>
    Public Sub PathsWalkFromTheRootWithoutRegardToCase()
        Dim xDoc = Doc("<GAEB><Award><BoQ ID='B1'><BoQInfo><Name>LV</Name></BoQInfo></BoQ></Award></GAEB>")
        ' "BOQInfo" still finds BoQInfo, because names match without regard to case.
        Assert.Equal("LV", _XML.XML_getValueString(xDoc, "GAEB\Award\BoQ\BOQInfo\Name", _XML.XML_Attribut.InnerText, "-"))
        Assert.Equal("-", _XML.XML_getValueString(xDoc, "GAEB\Award\BoQ\BOQInfo\LblBoQ", _XML.XML_Attribut.InnerText, "-"))
        ' A path must begin with the root element's name; starting below it finds nothing.
        Assert.Null(_XML.XML_getNode(xDoc, "Award\BoQ"))
        Dim xBoQ = _XML.XML_getNode(xDoc, "gaeb\award\boq")
        ' An empty path returns the starting node itself.
        Assert.Same(xBoQ, _XML.XML_getNode(xBoQ, ""))
        Assert.Equal("B1", _XML.XML_getAttributString(xBoQ, "id", ""))
    End Sub

    <Fact>
    Public Sub NodesByAttributeAreFoundInEveryBranch()
        Dim xDoc = Doc("<GAEB><BoQ><BoQBody><BoQCtgy MuM_Code='01'/><BoQCtgy MuM_Code='02'><BoQBody><BoQCtgy MuM_Code='02.01'/></BoQBody></BoQCtgy></BoQBody>" &
                       "<BoQBody><BoQCtgy MuM_Code='03'/></BoQBody></BoQ></GAEB>")
        ' The document has two sibling BoQBody branches, and the match sits in the second one.
        Dim found = _XML.XML_getNodeByAttrib(xDoc, "GAEB\BoQ\BoQBody\BoQCtgy", "MuM_Code", "03")
        Assert.Single(found)
        ' FirstChild is BoQ, LastChild its second BoQBody, and FirstChild the BoQCtgy holding
        ' "03".
        Assert.Same(xDoc.DocumentElement.FirstChild.LastChild.FirstChild, found(0))
        ' "02.01" sits one BoQBody deeper than the path reaches, so it is not found.
        Assert.Empty(_XML.XML_getNodeByAttrib(xDoc, "GAEB\BoQ\BoQBody\BoQCtgy", "MuM_Code", "02.01"))
    End Sub

    <Fact>
    Public Sub MarkupBreaksBecomeLineBreaks()
        Dim xDoc = Doc("<t><p><span>Beton</span> C25/30</p><p>Schalung<br/>glatt</p></t>")
        ' Each p and each br becomes CRLF, with no break after the last paragraph, and span text
        ' joins its neighbours.
        Assert.Equal("Beton C25/30" & vbCrLf & "Schalung" & vbCrLf & "glatt", _XML.XML_getValueString(xDoc, "t", _XML.XML_Attribut.InnerXML2Text, ""))
        ' With two p elements, InnerXML returns the markup of the first.
        Assert.Equal("<span>Beton</span> C25/30", _XML.XML_getValueString(xDoc, "t\p", _XML.XML_Attribut.InnerXML, ""))
    End Sub

    <Fact>
    Public Sub NumbersUseThePointWhateverTheCulture()
        Dim culture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim xDoc = Doc("<a><preis>1234.56</preis><menge>viel</menge></a>")
            ' Under de-DE the point would normally be a group separator, but "1234.56" still reads
            ' as 1234.56.
            Assert.Equal(1234.56, _XML.XML_getValueDouble(",", xDoc, "a\preis", 0))
            ' Non-numeric text and a missing node both return the given default.
            Assert.Equal(-1.0, _XML.XML_getValueDouble(",", xDoc, "a\menge", -1))
            Assert.Equal(-1.0, _XML.XML_getValueDouble(",", xDoc, "a\fehlt", -1))
        Finally
            ' The culture is restored in Finally, so a failed assertion does not leave de-DE on
            ' the thread.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub SettersCreateNodesAndAttributes()
        Dim xDoc = Doc("<GAEB/>")
        Dim xNode = _XML.XML_setNode(xDoc, xDoc.DocumentElement, "Version", "3.2")
        _XML.XML_setAttributString(xNode, "ID", "a")
        ' Setting ID a second time overwrites the first value, so the element keeps one ID, "b".
        _XML.XML_setAttributString(xNode, "ID", "b")
        Assert.Equal("<GAEB><Version ID=""b"">3.2</Version></GAEB>", xDoc.OuterXml)
    End Sub

    <Fact>
    Public Sub StrippedDocumentsKeepOnlyLocalNames()
        Dim xDoc = Doc("<GAEB xmlns='http://www.gaeb.de/GAEB_DA_XML/DA83/3.2' xmlns:xsi='http://www.w3.org/2001/XMLSchema-instance' xsi:schemaLocation='x y'>" &
                       "<Award><BoQ ID='B1' xsi:type='t'/></Award></GAEB>")
        ' The xmlns declarations and xsi:schemaLocation are dropped; xsi:type remains, under its
        ' local name type.
        Dim stripped = New NamespaceStripper("http://www.w3.org/2000/xmlns/", "xmlns|xsi|schemaLocation").StripNamespace(xDoc)
        Assert.Equal("<GAEB><Award><BoQ ID=""B1"" type=""t"" /></Award></GAEB>", stripped.OuterXml)
        Assert.Equal("B1", _XML.XML_getAttributString(_XML.XML_getNode(stripped, "GAEB\Award\BoQ"), "ID", ""))
    End Sub

End Class
