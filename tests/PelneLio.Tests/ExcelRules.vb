Imports System.IO
Imports System.Xml
Imports syrora.PelneLio
Imports Xunit

Public Class ExcelRules

    <Fact>
    Public Sub CellsAreTypedByKindAndHeader()
        Dim file As String = Path.Combine(Gui.NewTempFolder, "cells")
        ' The file name has no extension; ExcelxmlENDE returns it with .xml appended, and the last
        ' START argument becomes the worksheet name checked below.
        Assert.True(_ExcelXML.ExcelxmlSTART("", file, 0, ",", "Autor", "Report"))
        ' excelXNEW and ExcelXEND bracket the row and add no cells, so the six calls between them
        ' give the six cells counted below.
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelXNEW)
        ' With 1 in the third argument, the value is written as a String cell with style Head even
        ' though the kind is excelLONG; with 0, the value 42 becomes Number.
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelLONG, "Anzahl", 1, "")
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, "A & B")
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelLONG, 42, 0, "")
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelDOUB, 2.5, 0, "")
        ' The text "1,75" is expected back as Number 1.75, and DBNull as a cell with no Data type
        ' and no text.
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelDOUB, "1,75", 0, "")
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelDOUB, DBNull.Value, 0, "")
        _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.ExcelXEND)
        Dim written As String = _ExcelXML.ExcelxmlENDE("", True, False)
        Assert.Equal(file & ".xml", written)

        Dim xDoc As New XmlDocument
        xDoc.Load(written)
        Dim ns As New XmlNamespaceManager(xDoc.NameTable)
        ns.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet")
        Assert.Equal("Report", xDoc.SelectSingleNode("//ss:Worksheet/@ss:Name", ns).Value)
        Dim cells = xDoc.SelectNodes("//ss:Row/ss:Cell", ns)
        Assert.Equal(6, cells.Count)
        Assert.Equal("Head", cells(0).Attributes("ss:StyleID").Value)
        Dim typed = Function(i As Integer) cells(i).SelectSingleNode("ss:Data/@ss:Type", ns)?.Value & ":" & cells(i).InnerText
        Assert.Equal("String:Anzahl", typed(0))
        Assert.Equal("String:A & B", typed(1))
        Assert.Equal("Number:42", typed(2))
        Assert.Equal("Number:2.5", typed(3))
        Assert.Equal("Number:1.75", typed(4))
        Assert.Equal(":", typed(5))
    End Sub

End Class
