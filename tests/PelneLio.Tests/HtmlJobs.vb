Imports System.IO
Imports syrora.PelneLio
Imports Xunit

''' <summary>
''' Imports the sample GAEB tender, takes one item's long text from the import table and converts it
''' to HTML. The checks confirm that the embedded image is written as a file into the given folder
''' and linked by a lower-cased path, not kept inline as base64. A second conversion checks that
''' complement blocks are dropped.
''' </summary>
Public Class HtmlJobs

    <Fact>
    Public Sub LongTextBecomesHtmlWithItsImageAsFile()
        Dim importFile As String = Nothing
        ImportJobs.Import(Path.Combine(Gui.Examples, "sample.x83"), importFile)
        Dim row = ImportJobs.ImportRows(importFile).Select("[KEY] = 'ITEM-01-01-0020'")(0)
        ' The conversion reads its font from this user setting, so the value is written first and
        ' removed right after the conversion.
        Call New INIRegistry().CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "HTML_FontFace", "Verdana")
        Dim folder As String = Gui.NewTempFolder

        Dim html As String = New MuMfunction().Convert_TextLongXML2HTML(row("TextLongXML").ToString, "ITEM-01-01-0020", folder)
        Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\ValvoZa\QTO", True).DeleteValue("HTML_FontFace")

        Dim image As String = Directory.GetFiles(folder).Single
        ' Compares the first four bytes of the single written file with fixed signature bytes.
        Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, File.ReadAllBytes(image).Take(4).ToArray)
        Assert.Contains("src=""" & (folder & "\imgITEM-01-01-0020_001.png").ToLower & """", html)
        Assert.DoesNotContain("base64", html)
        Assert.Contains("font-family: Verdana", html)
        ' An empty complement block goes, and the text after it stays.
        html = New MuMfunction().Convert_TextLongXML2HTML("<p>A</p><ComplTSA></ComplTSA><p>Mitte</p><ComplTSA>x</ComplTSA>", "X", folder)
        Assert.Contains("Mitte", html)
        Assert.DoesNotContain("Compl", html)
    End Sub

End Class
