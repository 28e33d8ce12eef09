Imports System.IO
Imports syrora.PelneLio
Imports Xunit

''' <summary>
''' Calls PlugIn.Import and PlugIn.Export the way the host does, with Gui.Run closing message boxes
''' and handing each other open form to a handler. The import test prepares a folder holding the
''' sample tender and stores it as LastDirectory. ChooseFile, called on every timer tick, then
''' selects the file and presses the accept button once it is enabled. The export test imports
''' first, passes the root row's TextLongXML as the tender attributes, captures the export form and
''' checks what it loaded.
''' </summary>
Public Class StartJobs

    ''' <summary>A folder holding only the sample tender, set as the last import folder.</summary>
    Private Function TenderFolder() As String
        Dim folder As String = Gui.NewTempFolder
        File.Copy(Path.Combine(Gui.Examples, "sample.x83"), Path.Combine(folder, "sample.x83"))
        ' Stored as the last import folder, so the file dialog opens on this folder.
        Call New INIRegistry().CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastDirectory", folder)
        Return folder
    End Function

    ''' <summary>Chooses the file in the open dialog and presses OK once the preview allows it.</summary>
    Private Sub ChooseFile(ByVal dialog As Form, ByVal name As String)
        Dim controls As New List(Of Control)
        ' walk is called inside its own lambda. This works because the lambda captures the
        ' variable, which is already assigned when walk(dialog) runs.
        Dim walk As Action(Of Control) = Sub(c)
                                             controls.Add(c)
                                             For Each child As Control In c.Controls
                                                 walk(child)
                                             Next
                                         End Sub
        walk(dialog)
        Dim files = controls.OfType(Of ListBox).First(Function(l) l.Items.Contains(name))
        ' ChooseFile runs on every 300 ms tick, so the selection is set only once and is not reset
        ' on later ticks.
        If files.SelectedItem Is Nothing Then files.SelectedItem = name
        Dim ok = controls.OfType(Of Button).First(Function(b) b Is dialog.AcceptButton)
        ' While the preview keeps OK disabled nothing is pressed, and the next tick tries again.
        If ok.Enabled Then ok.PerformClick()
    End Sub

    <Fact>
    Public Sub ImportChoosesTheFileAndReturnsImportXml()
        TenderFolder()
        Dim result As String = Nothing
        Dim messages = Gui.Run(Sub() result = New PlugIn().Import(-1, -1, -1, -1, Gui.NewTempFolder, "DE", "GAEB", False, ""),
                               Sub(f) If f.AcceptButton IsNot Nothing Then ChooseFile(f, "sample.x83"))
        Assert.Empty(messages)
        Assert.EndsWith("Import.xml", result)
        Assert.Equal(19, ImportJobs.ImportRows(result).Rows.Count)

        ' With an empty type and every form closed at once, Import returns an empty string.
        Gui.Run(Sub() result = New PlugIn().Import(-1, -1, -1, -1, Gui.NewTempFolder, "DE", "", False, ""), Sub(f) f.Close())
        Assert.Equal("", result)
    End Sub

    <Fact>
    Public Sub ExportLoadsTheTableAndTheTenderAttributes()
        TenderFolder()
        Dim importFile As String = Nothing
        ImportJobs.Import(Path.Combine(Gui.Examples, "sample.x83"), importFile)
        ' The Root row's TextLongXML carries the tender attributes that Export receives.
        Dim root = ImportJobs.ImportRows(importFile).Rows(0)("TextLongXML").ToString
        Dim shown As Formexport = Nothing
        Dim attributes As String() = Nothing
        ' The captured form is read before it is closed; afterwards only the stored references
        ' remain.
        Gui.Run(Sub() Call New PlugIn().Export(-1, -1, -1, -1, Gui.NewTempFolder, "DE", Path.Combine(Gui.Examples, "quantities.xml"), "P-001", "Musterhaus", root, Nothing),
                Sub(f)
                    shown = f
                    attributes = shown.AVAattribute
                    f.Close()
                End Sub)
        Assert.Equal(100, attributes.Length)
        Assert.Equal("GAEB", attributes(90))
        Assert.Equal("11.22.PPPP", attributes(30))
        Assert.Equal("", attributes(98))
        Assert.Equal(27, shown.dt.Rows.Count)
        ' The column type lists are strings of names, each name preceded by "|".
        Assert.Contains("|Qnt", shown.ColTypeDouble)
        Assert.Contains("|Structure", shown.ColTypeInteger)
        Assert.Equal(Gui.Texts()(43) & " GAEB", shown.Text)
        Assert.True(shown.tab_DA11.Visible)
    End Sub

End Class
