Imports System.IO
Imports syrora.PelneLio.CustomControls
Imports Xunit

Public Class DialogJobs

    ''' <summary>
    ''' Walks the tree depth-first, parent before children, and includes the root itself. One list
    ''' then holds controls nested in panels, such as the filter combo in the dialog's bottom panel.
    ''' </summary>
    Private Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control) From {parent}
        For Each child As Control In parent.Controls
            found.AddRange(AllControls(child))
        Next
        Return found
    End Function

    <Fact>
    Public Sub PreviewReadsTheChosenFileAndOnlyThenAllowsOk()
        Dim folder As String = Gui.NewTempFolder
        File.Copy(Path.Combine(Gui.Examples, "sample.x83"), Path.Combine(folder, "sample.x83"))
        File.Copy(Path.Combine(Gui.Examples, "sample.onlv"), Path.Combine(folder, "sample.onlv"))
        File.WriteAllText(Path.Combine(folder, "broken.x83"), "<GAEB><Award>")
        Dim preview As New MyOpenFileDialogControl(folder, Gui.Texts, "1.0", False, "", "")
        Dim seen As New List(Of String)
        Dim steps As New Queue(Of Action(Of List(Of Control)))
        Dim choose = Sub(controls As List(Of Control), name As String)
                         ' Takes the first ListBox holding the name, which for a file name is the
                         ' file list. Setting SelectedItem raises its selection change, so the
                         ' preview has already reacted before the next line takes its snapshot.
                         controls.OfType(Of ListBox).First(Function(l) l.Items.Contains(name)).SelectedItem = name
                         seen.Add(name & ":" & preview.Label101.Text.Trim & ":" & preview.Label104.Text.Trim & ":" & preview.FileDlgEnableOkBtn & ":" & preview.Label0.ForeColor.Name)
                     End Sub
        steps.Enqueue(Sub(c) choose(c, "sample.x83"))
        steps.Enqueue(Sub(c) choose(c, "broken.x83"))
        steps.Enqueue(Sub(c)
                          ' Switching the filter refills the file list with that filter's matches,
                          ' so sample.onlv must match the fifth filter or First finds no list and
                          ' throws.
                          c.OfType(Of ComboBox).Single.SelectedIndex = 4
                          choose(c, "sample.onlv")
                      End Sub)
        Dim result As DialogResult
        Gui.Run(Sub() result = preview.ShowDialog(),
                Sub(f)
                    ' Each call runs the next queued step on all controls of the form it gets.
                    ' Once the queue is empty it closes the form without OK, so ShowDialog returns
                    ' Cancel and FileDlgFileName stays "".
                    If steps.Count > 0 Then steps.Dequeue()(AllControls(f)) Else f.Close()
                End Sub)

        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal("", preview.FileDlgFileName)
        Assert.Equal({"sample.x83:P-001:11.22.PPPP.I:True:Black",
                      "broken.x83:::False:Red",
                      "sample.onlv:sample:11.22.PPI:True:Black"}, seen)
    End Sub

End Class
