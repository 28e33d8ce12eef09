' Builds an HTML summary for an imported file and provides two small text helpers. AVAheader reads
' the AVAattribute and LanguageAttribute arrays, GAEB_File, LanguageID and the file path. It lays
' out label and value rows in a borderless table, then appends a hidden HTML comment that repeats
' the raw values under numeric keys. It only reads that state, so the state must hold the current
' import's values before the call. GetDecimalChar reports the decimal separator, and
' ReplaceStructure normalises a structure string by removing spaces and collapsing runs of dots.
Option Compare Text
Imports System.IO
Imports System.Data.OleDb
Imports System.Globalization.CultureInfo
Imports System.Windows.forms
Imports System.Math
Partial Friend Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the whole block as one string. nType appears only under key 90 of the hidden block,
    ''' while nFile feeds both the visible file rows and keys 91 to 94. Under On Error Resume Next,
    ''' a statement that throws is skipped and building continues with the next statement.
    ''' </summary>
    Private Function AVAheader(ByVal nType As String, ByVal nFile As String) As String
        '---create header
        On Error Resume Next
        Dim html_file As String
        html_file = "<table width=""100%"" border=""0"" cellpadding=""2"" cellspacing=""0"">"
        html_file = html_file + "<tr>"
        ' Spaces become &nbsp; so a label or value never wraps inside its cell. Label and
        ' attribute indexes do not match: each row pairs them in display order, e.g. label 3
        ' shows attribute 1.
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(1).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        ' Width 100% on this first value cell widens the whole value column, which leaves the
        ' label column at the width of its longest label.
        html_file = html_file + " <td valign='top' width=""100%"">" & AVAattribute(2).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(2).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(3).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(3).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(1).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(4).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        ' Attribute 29 is the only value rendered in bold.
        html_file = html_file + " <td valign='top'><b>" & AVAattribute(29).ToString.Replace(" ", "&nbsp;") & "</b>&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        ' Rows made only of &nbsp; cells act as blank spacers between the groups of rows.
        html_file = html_file + "<tr>"
        html_file = html_file + "<td valign='top'>&nbsp;</td>"
        html_file = html_file + "<td valign='top'>&nbsp;</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + "<td valign='top'>" & LanguageAttribute(5).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "<td valign='top'>" & AVAattribute(4).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(6).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(5).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(7).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(17).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(8).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(8).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(9).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(9).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(10).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        ' Attributes 20, 21 and 19 are converted with CInt and shown with digit grouping from the
        ' current culture. For example, 1234567 becomes 1,234,567 where the comma is the group
        ' separator. All other values are shown as stored.
        html_file = html_file + " <td valign='top'>" & Format(CInt(AVAattribute(20).ToString), "#,##0").Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(11).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & Format(CInt(AVAattribute(21).ToString), "#,##0").Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(12).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & Format(CInt(AVAattribute(19).ToString), "#,##0").Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + "<td>&nbsp;</td>"
        html_file = html_file + "<td>&nbsp;</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        ' Label 87 is paired with attribute 0, outside the otherwise running label numbers.
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(87).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & AVAattribute(0).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(14).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "<td valign='top'>" & AVAattribute(6).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + "<td valign='top'>" & LanguageAttribute(15).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "<td valign='top'>" & AVAattribute(7).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + "<td>&nbsp;</td>"
        html_file = html_file + "<td>&nbsp;</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(30).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        ' Shows only the file name, without directory or extension. For example, C:\Data\Offer
        ' 1.dat becomes Offer&nbsp;1.
        html_file = html_file + "<td valign='top'>" & Path.GetFileNameWithoutExtension(nFile).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + " <td valign='top'>" & LanguageAttribute(31).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + " <td valign='top'>" & GAEB_File.ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "<tr>"
        html_file = html_file + "<td valign='top'>" & LanguageAttribute(32).Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        ' The last-write time is rendered with the current culture's date and time format, and its
        ' spaces are also turned into &nbsp;.
        html_file = html_file + "<td valign='top'>" & System.IO.File.GetLastWriteTime(nFile).ToString.Replace(" ", "&nbsp;") & "&nbsp;&nbsp</td>"
        html_file = html_file + "</tr>"
        html_file = html_file + "</table>"
        ' The attribute list sits inside an HTML comment, so a browser does not display it. Each
        ' entry is |key=value, and values are raw: unlike the table, there is no &nbsp; and no
        ' number formatting.
        html_file = html_file + "<!--attributes"
        html_file = html_file + "|0=" & AVAattribute(0).ToString
        html_file = html_file + "|1=" & AVAattribute(1).ToString
        html_file = html_file + "|2=" & AVAattribute(2).ToString
        html_file = html_file + "|3=" & AVAattribute(3).ToString
        html_file = html_file + "|4=" & AVAattribute(4).ToString
        html_file = html_file + "|5=" & AVAattribute(5).ToString
        html_file = html_file + "|6=" & AVAattribute(6).ToString
        html_file = html_file + "|7=" & AVAattribute(7).ToString
        html_file = html_file + "|8=" & AVAattribute(8).ToString
        html_file = html_file + "|9=" & AVAattribute(9).ToString
        html_file = html_file + "|17=" & AVAattribute(17).ToString
        html_file = html_file + "|18=" & AVAattribute(18).ToString
        html_file = html_file + "|19=" & AVAattribute(19).ToString
        html_file = html_file + "|20=" & AVAattribute(20).ToString
        html_file = html_file + "|21=" & AVAattribute(21).ToString
        html_file = html_file + "|27=" & AVAattribute(27).ToString
        html_file = html_file + "|28=" & AVAattribute(28).ToString
        html_file = html_file + "|29=" & AVAattribute(29).ToString
        html_file = html_file + "|30=" & AVAattribute(30).ToString
        html_file = html_file + "|31=" & AVAattribute(31).ToString
        html_file = html_file + "|32=" & AVAattribute(32).ToString
        html_file = html_file + "|33=" & AVAattribute(33).ToString
        html_file = html_file + "|34=" & AVAattribute(34).ToString
        html_file = html_file + "|35=" & AVAattribute(35).ToString
        html_file = html_file + "|36=" & AVAattribute(36).ToString
        html_file = html_file + "|37=" & AVAattribute(37).ToString
        html_file = html_file + "|38=" & AVAattribute(38).ToString
        html_file = html_file + "|39=" & AVAattribute(39).ToString
        ' Keys 90 to 96 do not match attribute numbers. They hold the import type, file name,
        ' directory, full path, last-write time, language ID and attribute 51.
        html_file = html_file + "|90=" & nType
        html_file = html_file + "|91=" & Path.GetFileNameWithoutExtension(nFile).ToString
        html_file = html_file + "|92=" & Path.GetDirectoryName(nFile).ToString
        html_file = html_file + "|93=" & nFile
        html_file = html_file + "|94=" & System.IO.File.GetLastWriteTime(nFile).ToString
        html_file = html_file + "|95=" & LanguageID
        html_file = html_file + "|96=" & AVAattribute(51).ToString
        ' Key 99 has an empty value and is the last entry before the comment end marker.
        html_file = html_file + "|99="
        html_file = html_file + "attributes-->"
        Return html_file
    End Function
    ''' <summary>
    ''' With the default True, the separator comes straight from the current culture's number
    ''' format. With False, it is read from how FormatNumber renders a sample number.
    ''' </summary>
    Private Function GetDecimalChar(Optional ByVal fromGlobalization As Boolean = True) As String
        On Error Resume Next
        ' Assigning to the function name sets the value returned when a later statement fails and
        ' is skipped, so the caller then gets a period.
        GetDecimalChar = "."
        If fromGlobalization Then
            Return System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString
        Else
            Dim testValue As String
            ' Val always reads a period as the decimal point, so the number is 1 in every culture.
            ' Formatted with two decimals it becomes 1.00 or 1,00, and grouping has no effect on a
            ' single-digit number.
            testValue = FormatNumber(Val("1.00"), 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
            ' The second character of the formatted text is the separator. For example, "1,00"
            ' yields a comma.
            testValue = Mid(testValue, 2, 1)
            Return testValue
        End If
    End Function
    ''' <summary>
    ''' Returns the input trimmed, with every space removed and each run of dots cut to one dot. For
    ''' example, " 01 .. 02 ...  3 " becomes "01.02.3".
    ''' </summary>
    Private Function ReplaceStructure(ByVal nString As String) As String
        '---remove unnecessary characters from structure
        On Error Resume Next
        nString = nString.Trim
        nString = Replace(nString, " ", "")
        ' Runs are replaced longest first, so a long run shrinks in large steps. For example, 25
        ' dots become 6 in the pass for 20 (one dot plus five left over), then a single dot in the
        ' pass for 6.
        For i = 20 To 2 Step -1
            nString = Replace(nString, New String("."c, i), ".")
        Next
        nString = nString.Trim
        Return nString
    End Function
End Class
