Imports System.IO
Imports syrora.PelneLio

''' <summary>
''' Example host: does the quantity take-off program's part and no more.
'''   import [GAEB|ONORM] [.EXT]           prints the path of Import.xml ("" when nothing came);
'''                                        with .EXT in update mode, that extension preselected
'''   export QUANTITIES.xml IMPORT.xml     shows the export form for that quantity table; its
'''                                        quantities without a label are the error list
'''   html IMPORT.xml KEY                  prints the HTML of that row's long text
''' </summary>
Module Host

    <STAThread>
    Sub Main(ByVal args As String())
        Dim tempFolder As String = Path.Combine(Path.GetTempPath, "QTOHost")
        Directory.CreateDirectory(tempFolder)
        Select Case If(args.Length > 0, args(0).ToLower, "")
            Case "import"
                Console.WriteLine(New PlugIn().Import(-1, -1, -1, -1, tempFolder, "DE", If(args.Length > 1, args(1).ToUpper, ""), args.Length > 2, If(args.Length > 2, args(2), "")))
            Case "export"
                Dim root As DataRow = ImportRows(args(2), "[Type] = 'Root'")
                Dim quantities As New DataSet
                quantities.ReadXml(args(1))
                Dim errors As New Dictionary(Of String, String)
                For Each row As DataRow In quantities.Tables(0).Select("[Structure] = 4 and Label = ''")
                    errors(row("ObjGID").ToString) = String.Join(vbTab, row("Label"), row("Description"), row("Qnt"), row("Drawing"), "Label fehlt")
                Next
                Call New PlugIn().Export(-1, -1, -1, -1, tempFolder, "DE", args(1), "P-001", "Sample project", root("TextLongXML").ToString, errors)
            Case "html"
                Dim row As DataRow = ImportRows(args(1), "[KEY] = '" & args(2).Replace("'", "''") & "'")
                Console.WriteLine(New MuMfunction().Convert_TextLongXML2HTML(row("TextLongXML").ToString, row("KEY").ToString, tempFolder))
            Case Else
                Console.WriteLine("usage: Host import [GAEB|ONORM] [.EXT] | export QUANTITIES.xml IMPORT.xml | html IMPORT.xml KEY")
        End Select
    End Sub

    Private Function ImportRows(ByVal importFile As String, ByVal filter As String) As DataRow
        Dim import As New DataSet
        import.ReadXml(importFile)
        Return import.Tables(0).Select(filter)(0)
    End Function

End Module
