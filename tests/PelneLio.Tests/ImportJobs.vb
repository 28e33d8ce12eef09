Imports System.IO
Imports System.Xml
Imports syrora.PelneLio
Imports Xunit

''' <summary>
''' Drives FormImport on GAEB (.x83) and ÖNORM (.onlv) tenders, through Gui.Run so that message
''' boxes are recorded and closed. It then reads the Import.xml it writes back as a DataTable. Most
''' tests use Tender to copy the sample file, change one element by ID and save the copy. Each test
''' then checks which message appears, whether nResult is a file or empty, and which rows the table
''' holds.
''' </summary>
Public Class ImportJobs

    ''' <summary>Runs FormImport as the start does; returns its nResult and the messages shown.</summary>
    Friend Shared Function Import(ByVal file As String, ByRef result As String) As List(Of String)
        ' Every import gets a fresh temp folder, so one run's files cannot mix with another's.
        Dim form As New FormImport With {.Folder_Temp = Gui.NewTempFolder, .LanguageAttribute = Gui.Texts, .LanguageID = "DE",
            .nLeft = -1, .nTop = -1, .nRight = -1, .nBottom = -1}
        ' Only a name ending exactly in ".onlv" is treated as ÖNORM; any other file goes in as
        ' GAEB.
        If file.EndsWith(".onlv") Then form.ONORM_File = file Else form.GAEB_File = file
        ' No onForm is given, so the timer only closes message boxes and the import form must
        ' close itself for ShowDialog to return.
        Dim messages = Gui.Run(Sub() form.ShowDialog())
        ' The tests expect an empty nResult when the import fails.
        result = form.nResult
        Return messages
    End Function

    Friend Shared Function ImportRows(ByVal importFile As String) As DataTable
        Dim data As New DataSet
        ' Only the first table of the data set is used; an import file with no table makes
        ' Tables(0) throw.
        data.ReadXml(importFile)
        Return data.Tables(0)
    End Function

    ''' <summary>The sample tender, changed by edit and saved as a new file.</summary>
    Private Function Tender(ByVal edit As Action(Of XmlDocument)) As String
        ' The edit changes the loaded copy only, and the result is saved to a new temp folder, so
        ' the sample in examples stays as it is.
        Dim xDoc As New XmlDocument
        xDoc.Load(Path.Combine(Gui.Examples, "sample.x83"))
        edit(xDoc)
        Dim file As String = Path.Combine(Gui.NewTempFolder, "tender.x83")
        xDoc.Save(file)
        Return file
    End Function

    Private Function ById(ByVal xDoc As XmlDocument, ByVal id As String) As XmlElement
        ' The XPath matches an element at any depth whose ID attribute equals id, and returns the
        ' first match or Nothing.
        Return xDoc.SelectSingleNode("//*[@ID='" & id & "']")
    End Function

    <Fact>
    Public Sub GaebTenderBecomesImportXml()
        Dim result As String = Nothing
        Assert.Empty(Import(Path.Combine(Gui.Examples, "sample.x83"), result))
        Assert.EndsWith("Import.xml", result)
        Dim rows = ImportRows(result)
        Assert.Equal("Root", rows.Rows(0)("Type"))
        Assert.Contains("<!--attributes", rows.Rows(0)("TextLongXML").ToString)
        Dim item = rows.Select("[KEY] = 'ITEM-01-01-0030-B'")(0)
        Assert.Equal("Item", item("Type"))
        Assert.Equal("01.01.0030_B", item("WBS"))
        Assert.Equal("m3", item("UnitType"))
        Assert.Equal(21.4, CDbl(item("UnitPrice")))
        ' These counts, 5 titles, 8 items and 5 texts plus the Root row, make the 19 rows that
        ' StartJobs expects from the same sample.
        Assert.Equal(5, rows.Select("[Type] = 'Title'").Length)
        Assert.Equal(8, rows.Select("[Type] = 'Item'").Length)
        Assert.Equal(5, rows.Select("[Type] = 'Text'").Length)
        Assert.Equal("GAEB", New INIRegistry().QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastType", ""))
    End Sub

    <Fact>
    Public Sub PaddedNumbersThatMeetAreDuplicates()
        ' RNoPart "10" on item 0020 pads to 0010, which is the number of the existing item
        ' 01.01.0010, so the two collide.
        Dim file = Tender(Sub(x) ById(x, "ITEM-01-01-0020").SetAttribute("RNoPart", "10"))
        Dim result As String = Nothing
        Dim messages = Import(file, result)
        Assert.Single(messages)
        Assert.StartsWith(Gui.Texts()(99), messages(0))
        Assert.Contains("01.01.0010", messages(0))
        ' The message names only the colliding number, not unrelated items such as 0030.
        Assert.DoesNotContain("01.01.0030", messages(0))
        Assert.Equal("", result)
    End Sub

    <Fact>
    Public Sub MissingTitleLevelsAskWhetherToGoOn()
        Dim file = Tender(Sub(x)
                              Dim title = ById(x, "CTGY-02-01")
                              ' The title CTGY-02-01 is replaced by its own item list, so its
                              ' items sit directly under title 02 with one level missing.
                              title.ParentNode.ReplaceChild(title("BoQBody")("Itemlist"), title)
                          End Sub)
        Dim result As String = Nothing
        Dim messages = Import(file, result)
        Assert.Single(messages)
        Assert.StartsWith(Gui.Texts()(84), messages(0))
        ' The import still runs after the question. The missing level shows as blanks in the WBS,
        ' for example "02.  .".
        Assert.Contains(ImportRows(result).Rows.Cast(Of DataRow), Function(r) r("KEY").ToString = "ITEM-02-01-0010" AndAlso r("WBS").ToString.StartsWith("02.  ."))
    End Sub

    <Fact>
    Public Sub UnreadableTenderGivesTheReadError()
        Dim file = Path.Combine(Gui.NewTempFolder, "broken.x83")
        ' An unclosed document, so reading the XML itself fails.
        IO.File.WriteAllText(file, "<GAEB><Award>")
        Dim result As String = Nothing
        Dim messages = Import(file, result)
        Assert.Single(messages)
        Assert.StartsWith(Gui.Texts()(20), messages(0))
        Assert.Equal("", result)
        ' An item without its ID fails below the top level: the import must not report success.
        messages = Import(Tender(Sub(x) ById(x, "ITEM-01-02-0020").RemoveAttribute("ID")), result)
        Assert.Single(messages)
        Assert.StartsWith(Gui.Texts()(20), messages(0))
        Assert.Equal("", result)
    End Sub

    <Fact>
    Public Sub OnormTenderBecomesImportXmlWithItsGraphic()
        Dim result As String = Nothing
        Assert.Empty(Import(Path.Combine(Gui.Examples, "sample.onlv"), result))
        Dim rows = ImportRows(result)
        Assert.Equal("Root", rows.Rows(0)("Type"))
        Assert.Equal(14, rows.Rows.Count)
        Dim item = rows.Select("[WBS] = '01.01.01A'")(0)
        Assert.Equal("m3", item("UnitType"))
        Assert.Equal(12.5, CDbl(item("UnitPrice")))
        ' In ÖNORM imports the graphic stays inside TextLongXML as a base64 image element;
        ' HtmlJobs covers its later export to a file.
        Assert.Matches("<image Encoding=""base64""[^>]*>iVBOR", item("TextLongXML").ToString)
        Assert.Equal(5, rows.Select("[Type] = 'Title'").Length)
        ' Positions without a marker element keep their unit and price.
        Dim file = Path.Combine(Gui.NewTempFolder, "tender.onlv")
        ' Removes every pzzv block that holds only an empty normalposition.
        IO.File.WriteAllText(file, Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(Path.Combine(Gui.Examples, "sample.onlv")), "<pzzv>\s*<normalposition />\s*</pzzv>", ""))
        Assert.Empty(Import(file, result))
        rows = ImportRows(result)
        Assert.Equal("m", rows.Select("[WBS] = '01.01.01B'")(0)("UnitType"))
        Assert.Equal(3.1, CDbl(rows.Select("[TextShort] = 'Humus abtragen'")(0)("UnitPrice")))
        Assert.Equal("ONORM", New INIRegistry().QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastType", ""))
    End Sub

    <Fact>
    Public Sub OnormDuplicatesAreNamed()
        Dim file = Path.Combine(Gui.NewTempFolder, "tender.onlv")
        ' Renaming ftnr B to A gives two positions numbered 01.01.01A.
        IO.File.WriteAllText(file, IO.File.ReadAllText(Path.Combine(Gui.Examples, "sample.onlv")).Replace("ftnr=""B""", "ftnr=""A"""))
        Dim result As String = Nothing
        Dim messages = Import(file, result)
        Assert.Single(messages)
        Assert.StartsWith(Gui.Texts()(20), messages(0))
        ' The message ends with text 41, a line break and the duplicated number.
        Assert.EndsWith(Gui.Texts()(41) & vbCrLf & "01.01.01A", messages(0))
        Assert.Equal("", result)
    End Sub

End Class
