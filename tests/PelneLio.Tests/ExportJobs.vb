Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports syrora.PelneLio
Imports Xunit

Public Class ExportJobs

    ''' <summary>
    ''' Two titles, an item with two Structure 3 children (one with decimals), an item with a zero
    ''' quantity and an item under another title with one child.
    ''' </summary>
    Private Function Quantities() As DataTable
        Dim table As New DataTable("Quantities")
        table.Columns.Add("ID", GetType(Integer))
        For Each name In {"Type", "Code", "WBSKey"}
            table.Columns.Add(name, GetType(String))
        Next
        table.Columns.Add("QntEXIST", GetType(Integer))
        table.Columns.Add("Qnt", GetType(Double))
        table.Columns.Add("ObjGID", GetType(String))
        table.Columns.Add("ItemGID", GetType(String))
        table.Columns.Add("Structure", GetType(Integer))
        For Each name In {"Label", "Comments", "Drawing", "Sheet", "Description", "Category", "Expression"}
            table.Columns.Add(name, GetType(String))
        Next
        ' QntEXIST is 1 when the quantity is non-zero or the row is a title, so only item 6 gets
        ' 0. Structure is 1 for titles, 2 for items and 3 for quantity rows, which point to their
        ' item through ItemGID; item 3's 8.25 equals its children's 6 plus 2.25.
        Dim add = Sub(id As Integer, type As String, code As String, qnt As Double, obj As String, item As String, struct As Integer, label As String)
                      table.Rows.Add(id, type, code, "K" & id, If(qnt <> 0 OrElse type = "Title", 1, 0), qnt, obj, item, struct, label, "Notiz " & id, "Plan A", "", "Wand " & id, "", "2*3")
                  End Sub
        add(1, "Title", "01", 0, "t1", "", 1, "")
        add(2, "Title", "01.02", 0, "t2", "", 1, "")
        add(3, "Item", "01.02.0010", 8.25, "i1", "", 2, "")
        add(4, "Quantity", "", 6, "q1", "i1", 3, "A")
        add(5, "Quantity", "", 2.25, "q2", "i1", 3, "B")
        add(6, "Item", "01.02.0020_A", 0, "i2", "", 2, "")
        add(7, "Title", "01.03", 0, "t3", "", 1, "")
        add(8, "Item", "01.03.0010", 4, "i3", "", 2, "")
        add(9, "Quantity", "", 4, "q3", "i3", 3, "")
        Return table
    End Function

    Private Function Attributes() As String()
        ' All 100 attributes start empty; OpenExport overwrites index 90 with the requested kind.
        Dim values(99) As String
        For i = 0 To 99
            values(i) = ""
        Next
        values(4) = "LV1"
        values(5) = "Rohbau"
        values(29) = "11.22.PPPP.I"
        values(30) = "11.22.PPPP"
        values(31) = "11"
        values(32) = "22"
        values(33) = "PPPP"
        values(34) = "I"
        values(90) = "GAEB"
        values(96) = "BoQ1"
        Return values
    End Function

    Friend Function OpenExport(Optional ByVal errors As Dictionary(Of String, String) = Nothing, Optional ByVal kind As String = "GAEB", Optional ByVal table As DataTable = Nothing) As Formexport
        Dim values = Attributes()
        values(90) = kind
        ' Each form gets its own fresh temp folder and program folder, and the three ColType
        ' strings name the typed columns, separated by pipes.
        Dim form As New Formexport With {.nLeft = -1, .nTop = -1, .nRight = -1, .nBottom = -1, .Folder_Temp = Gui.NewTempFolder,
            .LanguageAttribute = Gui.Texts, .LanguageID = "DE", .dt = If(table, Quantities()), .AVAattribute = values,
            .ProjectCode = "P-001", .ProjectTitle = "Musterhaus", .ColTypeInteger = "ID|QntEXIST|Structure", .ColTypeDouble = "Qnt",
            .ColTypeGUI = "ObjGID|ItemGID", .PRGPath = Gui.NewTempFolder}
        If errors IsNot Nothing Then form.ErrorLabelQuantityList = errors
        ' Shown non-modally, so callers drive the form directly and must close it themselves.
        form.Show()
        Return form
    End Function

    ''' <summary>Clicks the tab, sets the boxes as given (all others off) and runs the export.</summary>
    Private Function Export(ByVal tab As String, ByVal exportName As String, ParamArray ByVal checked() As String) As String()
        Dim form = OpenExport()
        Try
            CType(form.Controls("tab_" & tab), Button).PerformClick()
            ' Every pan_GAEB check box whose name starts with L is set, checked only when listed,
            ' so each export starts from a known set.
            For Each box In form.pan_GAEB.Controls.OfType(Of CheckBox).Where(Function(b) b.Name.StartsWith("L"))
                box.Checked = checked.Contains(box.Name)
            Next
            form.T100.Value = 1
            form.T101.Value = 10
            Dim file As String = Path.Combine(Gui.NewTempFolder, "export." & tab)
            ' The DA11 exporter takes a second Boolean that is True only for DA11s. The method is
            ' non-public, so it is found and called through reflection, and its returned count
            ' must be positive.
            Dim args As Object() = If(tab.StartsWith("DA11"), {file, tab = "DA11s"}, {file})
            Dim count As Integer = GetType(Formexport).GetMethod(exportName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
            Assert.True(count > 0)
            Return IO.File.ReadAllLines(file)
        Finally
            form.Close()
        End Try
    End Function

    <Fact>
    Public Sub DA11WritesOneRecordPerChildWithSheetNumbers()
        Dim lines = Export("DA11", "Exp_DA11", "L116")
        ' One record per quantity row q1, q2 and q3, with three decimals: 6.000, 2.250 and 4.000.
        Assert.Equal(3, lines.Length)
        Assert.All(lines, Sub(l) Assert.StartsWith("11", l))
        Assert.Contains("6.000=", lines(0))
        Assert.Contains("2.250=", lines(1))
        Assert.Contains("4.000=", lines(2))
    End Sub

    <Fact>
    Public Sub DA11WithOnlyTotalsWritesItemsAndZerosOnRequest()
        Dim lines = Export("DA11", "Exp_DA11", "L102", "L115", "L116")
        ' With L102 and L115 added, three lines are still expected, the first holding item 3's
        ' total 8.250 and the second containing 910=.
        Assert.Equal(3, lines.Length)
        Assert.Contains("8.250=", lines(0))
        Assert.Contains("910=", lines(1))
    End Sub

    <Fact>
    Public Sub DA11sAddsHeaderAndTrailer()
        Dim lines = Export("DA11s", "Exp_DA11", "L116")
        ' DA11s writes the three child records as S4 lines between an S0DA11S header and an S9
        ' trailer.
        Assert.StartsWith("S0DA11S", lines(0))
        Assert.StartsWith("S9", lines.Last)
        Assert.Equal(3, lines.Count(Function(l) l.StartsWith("S4")))
    End Sub

    <Fact>
    Public Sub DA12WritesHeadItemsAndEnd()
        Dim lines = Export("DA12", "Exp_DA12", "L116")
        Assert.StartsWith("00", lines(0))
        Assert.Contains(lines, Function(l) l.StartsWith("1201"))
        Assert.StartsWith("99", lines.Last)
        ' Item lines are picked by their prefix and a space at index 18; the two expected carry
        ' the children of item 3 in table order.
        Dim item = lines.Where(Function(l) l.StartsWith("122001020010") AndAlso l(18) = " ").ToArray
        Assert.Equal(2, item.Length)
        Assert.Contains("6.000=", item(0))
        Assert.Contains("2.250=", item(1))
    End Sub

    <Fact>
    Public Sub X31NestsCategoriesAndItems()
        Dim lines = Export("X31", "Exp_X31", "L116")
        Dim xDoc As New XmlDocument
        ' The lines are joined back into one document, and the namespace is taken from its root,
        ' so the query does not fix it.
        xDoc.LoadXml(String.Join(vbLf, lines))
        Dim ns As New XmlNamespaceManager(xDoc.NameTable)
        ns.AddNamespace("g", xDoc.DocumentElement.NamespaceURI)
        ' Only items under the subcategories of category 01 are counted. The first must be 0010
        ' with two QTakeoff nodes, one per child q1 and q2, and the output must not contain
        ' MuM_Code anywhere.
        Dim items = xDoc.SelectNodes("/g:GAEB/g:QtyDeterm/g:BoQ/g:BoQBody/g:BoQCtgy[@RNoPart='01']/g:BoQBody/g:BoQCtgy/g:BoQBody/g:Itemlist/g:Item", ns)
        Assert.Equal(2, items.Count)
        Assert.Equal("0010", items(0).Attributes("RNoPart").Value)
        Assert.Equal(2, items(0).SelectNodes(".//g:QTakeoff", ns).Count)
        Assert.DoesNotContain("MuM_Code", xDoc.OuterXml)
    End Sub

    <Fact>
    Public Sub ExportsThatCannotWriteTheirFileReportNothingExported()
        Dim form = OpenExport()
        Try
            ' The subfolder missing is never created, so no exporter can write its file. Each must
            ' return 0, since an exception would surface from Invoke and fail the test.
            Dim file As String = Path.Combine(Gui.NewTempFolder, "missing", "export")
            For Each kind In {"DA11", "DA12", "X31"}
                CType(form.Controls("tab_" & kind), Button).PerformClick()
                Dim args As Object() = If(kind = "DA11", {file, False}, {file})
                Assert.Equal(0, CInt(GetType(Formexport).GetMethod("Exp_" & kind, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)))
            Next
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAndTheLastTabComeBack()
        ' The sheet number, from 2 to 501, differs between runs, so a value saved earlier is
        ' unlikely to match. It and the toggled L105 must survive closing and reopening the form.
        Dim sheet As Integer = 2 + Environment.TickCount Mod 500
        Dim form = OpenExport()
        form.tab_DA12.PerformClick()
        form.T100.Value = sheet
        form.L105.Checked = Not form.L105.Checked
        Dim drawing As Boolean = form.L105.Checked
        form.tab_Excel.PerformClick()
        form.Close()

        form = OpenExport()
        Try
            ' The reopened form starts on the tab that was active when the first one closed.
            Assert.Equal("Excel", form.Aktiv.Tag)
            Assert.True(form.pan_EXCEL.Visible)
            form.tab_DA12.PerformClick()
            Assert.Equal(sheet, form.T100.Value)
            Assert.Equal(drawing, form.L105.Checked)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OnormTabShowsTheHintAndNoSave()
        ' With kind ONORM, the DA11 tab is hidden, and the ONLV tab shows its panel with text 103
        ' and no Save button.
        Dim form = OpenExport(kind:="ONORM")
        Try
            Assert.False(form.tab_DA11.Visible)
            form.tab_ONLV.PerformClick()
            Assert.True(form.pan_ONORM.Visible)
            Assert.Equal(Gui.Texts()(103), form.L200.Text)
            Assert.False(form.B_Save.Visible)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutLicenceTheListGeneratorShowsItsHint()
        Dim form = OpenExport()
        Try
            form.tab_Excel.PerformClick()
            ' Without a licence, the template control stays hidden and L301 starts with text 112,
            ' whose #### marks become line breaks.
            Assert.False(form.VorlagenHG.Visible)
            Assert.StartsWith(Gui.Texts()(112).Replace("####", vbCrLf), form.L301.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsWritesTheChosenFileRemembersItsFolderAndOpensIt()
        Dim record As String = ExcelJobs.RecordProgram("iexplore.exe")
        Dim folder As String = Gui.NewTempFolder
        Dim form = OpenExport()
        Try
            form.tab_X31.PerformClick()
            ' Menu entry 4 is invoked directly; any form Gui.Run hands over other than the export
            ' form itself is treated as the save dialog, filled in and accepted.
            Gui.Run(Sub() form.cMenu_Click(New ToolStripMenuItem With {.Tag = 4}, EventArgs.Empty),
                    Sub(f)
                        If f Is form Then Return
                        ' The file-name box is the plain ComboBox with DropDown style; the exact
                        ' type check skips derived combo boxes with the same style.
                        Dim fileName = f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType Is GetType(ComboBox))
                        ' No extension is typed; the export adds .x31, as the file loaded below
                        ' shows.
                        fileName.Text = Path.Combine(folder, "bill")
                        CType(f.AcceptButton, Button).PerformClick()
                    End Sub)
        Finally
            form.Close()
        End Try
        Dim xDoc As New XmlDocument
        xDoc.Load(Path.Combine(folder, "bill.x31"))
        Assert.Equal("GAEB", xDoc.DocumentElement.Name)
        ' After saving, the recorded program is asked to open tmp.xml in the form's temp folder,
        ' joined with a backslash, and the chosen folder is stored under the X31 value.
        Assert.Equal(form.Folder_Temp & "\tmp.xml", ExcelJobs.Opened(record))
        Assert.Equal(folder, New INIRegistry().QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "X31", ""))
    End Sub

End Class
