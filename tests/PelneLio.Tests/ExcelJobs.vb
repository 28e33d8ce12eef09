Imports System.IO
Imports System.Threading
Imports System.Xml
Imports syrora.PelneLio
Imports Xunit

Public Class ExcelJobs

    ''' <summary>
    ''' Puts a recorder under the program's name first on PATH; it writes the path it was asked to
    ''' open.
    ''' </summary>
    Friend Shared Function RecordProgram(ByVal program As String) As String
        Dim folder As String = Gui.NewTempFolder
        Dim record As String = Path.Combine(folder, "opened.txt")
        ' The recorder is a shell script that writes its first argument to opened.txt.
        File.WriteAllText(Path.Combine(folder, program), "#!/bin/sh" & vbLf & "printf '%s\n' ""$1"" > '" & record & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(folder, program)).WaitForExit()
        ' The folder goes in front of PATH with a colon, so a process started under this name
        ' finds the script first; the change lasts for the rest of the test process.
        Environment.SetEnvironmentVariable("PATH", folder & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return record
    End Function

    Friend Shared Function Opened(ByVal record As String) As String
        ' Polls up to 50 times at 100 ms, about five seconds, because the program runs on its own.
        ' A missing or empty record after that gives "", which fails the caller's comparison.
        For i = 1 To 50
            If File.Exists(record) AndAlso File.ReadAllText(record) <> "" Then Return File.ReadAllText(record).Trim
            Thread.Sleep(100)
        Next
        Return ""
    End Function

    Private Function Rows(ByVal file As String) As List(Of String())
        Dim xDoc As New XmlDocument
        xDoc.Load(file)
        Dim ns As New XmlNamespaceManager(xDoc.NameTable)
        ns.AddNamespace("ss", "urn:schemas-microsoft-com:office:spreadsheet")
        ' Each row becomes an array of "Type:text" strings. A cell without ss:Data/@ss:Type gives
        ' Nothing from ?., which & joins as empty, so it reads ":text".
        Return xDoc.SelectNodes("//ss:Row", ns).Cast(Of XmlNode).Select(
            Function(r) r.SelectNodes("ss:Cell", ns).Cast(Of XmlNode).Select(Function(c) c.SelectSingleNode("ss:Data/@ss:Type", ns)?.Value & ":" & c.InnerText).ToArray).ToList
    End Function

    ''' <summary>Saves the table on the Excel tab; gives the messages shown and the temp folder.</summary>
    Private Function SaveOnExcelTab(ByVal table As DataTable, ByRef folder As String) As List(Of String)
        Dim form = New ExportJobs().OpenExport(table:=table)
        Try
            form.tab_Excel.PerformClick()
            Return Gui.Run(AddressOf form.bSaveToDo)
        Finally
            ' Read in Finally and before Close, so the caller gets the form's temp folder even
            ' when the save throws.
            folder = form.Folder_Temp
            form.Close()
        End Try
    End Function

    <Fact>
    Public Sub ExcelTabSavesTheReportAndOpensIt()
        Dim record = RecordProgram("excel.exe")
        Dim table As New DataTable
        table.Columns.Add("ObjGID", GetType(Guid))
        table.Columns.Add("ObjParentGID", GetType(Guid))
        table.Columns.Add("ID", GetType(Integer))
        table.Columns.Add("Qnt", GetType(Double))
        table.Columns.Add("Label", GetType(String))
        table.Columns.Add("Structure", GetType(Integer))
        Dim gid = Guid.NewGuid
        table.Rows.Add(gid, Guid.Empty, 7, 2.5, "A", 3)
        table.Rows.Add(Guid.NewGuid, gid, 8, 1, "B", 3)
        Dim folder As String = Nothing

        Assert.Empty(SaveOnExcelTab(table, folder))
        Assert.Equal(folder & "\Report.xml", Opened(record))
        Dim cells = Rows(Path.Combine(folder, "Report.xml"))
        ' Header cells are all strings, and the first three columns are renamed: ObjGID to ID,
        ' ObjParentGID to ParentID and ID to DBID. Guid values are written as strings, integers
        ' and doubles as numbers.
        Assert.Equal({"String:ID", "String:ParentID", "String:DBID", "String:Qnt", "String:Label", "String:Structure"}, cells(0))
        Assert.Equal({"String:" & gid.ToString, "String:" & Guid.Empty.ToString, "Number:7", "Number:2.5", "String:A", "Number:3"}, cells(1))
        ' One header row plus the two data rows.
        Assert.Equal(3, cells.Count)

        table.Rows.Clear()
        ' With no rows, the only message is text 75, and no Report.xml appears in the new form's
        ' own temp folder.
        Assert.Equal({Gui.Texts()(75)}, SaveOnExcelTab(table, folder))
        Assert.False(File.Exists(Path.Combine(folder, "Report.xml")))
    End Sub

    <Fact>
    Public Sub QuantitiesWithoutLabelsGiveTheErrorList()
        Dim record = RecordProgram("excel.exe")
        ' Each value holds five tab-separated fields; the decimal comma in 2,5 comes back
        ' unchanged as text.
        Dim errors As New Dictionary(Of String, String) From {
            {"q1", "A" & vbTab & "Wand" & vbTab & "6" & vbTab & "Plan A" & vbTab & "kein Label"},
            {"q2", "B" & vbTab & "Decke" & vbTab & "2,5" & vbTab & "Plan B" & vbTab & "kein Label"}}
        Dim form = New ExportJobs().OpenExport(errors)
        Dim cells As List(Of String())
        Try
            Assert.Equal(Color.Red, form.Info3.ForeColor)
            Assert.True(form.B_ErrorList.Visible)
            form.B_ErrorList.PerformClick()
            cells = Rows(Opened(record))
        Finally
            form.Close()
        End Try

        Dim texts = Gui.Texts()
        Assert.Equal({123, 124, 125, 126, 127}.Select(Function(i) "String:" & texts(i)), cells(0))
        ' The header uses texts 123 to 127, and the second error is expected on the third row,
        ' after the header and q1's row.
        Assert.Equal({"String:B", "String:Decke", "String:2,5", "String:Plan B", "String:kein Label"}, cells(2))
        Assert.Equal(3, cells.Count)
    End Sub

End Class
