' Imports a GAEB XML tender file into the AVAdb DataTable and saves that table as Import.xml in
' the temp folder. GAEB2Datatable copies the file and re-saves it through XmlDocument and
' XDocument so elements sit on their own lines. It then rewrites it line by line into GAEBread.xml
' and hands that file to GAEBeinlesen. GAEBeinlesen rebuilds AVAdb with a root row and runs
' GAEBvorlauf, GAEBdata and GAEBnachlauf in that order. Afterwards GAEB2Datatable rejects repeated
' WBS or KEY values and writes the table out. Progress is shown on the Info label, whose Tag holds
' the current base message.
Imports System.Data.Common
Imports System.IO
Imports ExtendFileDialog
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text

Partial Friend Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to False in GAEBeinlesen just before the three import passes run.
    ''' </summary>
    Private ImportFehler As Boolean

    ''' <summary>
    ''' Reset to zero in GAEBeinlesen together with the other node counters, before
    ''' KnotenZaehlenGAEB counts the document.
    ''' </summary>
    Private KnotenAnzMenge As Long

    Private KnotenAktMenge As Long

#Region "GAEB"

    ''' <summary>
    ''' Returns 1 on success. Returns -1 if the normalised copy was not saved and -2 if the
    ''' rewritten file is missing. Results 0, -1, -2, -3 and -4 from GAEBeinlesen become -3, -4, -5,
    ''' -6 and -7. Duplicate WBS or KEY values give -9, EmptyWBS after Import.xml exists gives -10,
    ''' and any exception gives 0.
    ''' </summary>
    Private Function GAEB2Datatable(ByVal nFile As String) As Integer
        GAEB2Datatable = 0
        Try
            ' The Tag keeps the plain message so the percentage can be appended to it without
            ' piling up.
            Info.Tag = LanguageAttribute(76).ToString : Info.Text = Info.Tag.ToString + " ..." : Info.Refresh()

            ' Leftovers from an earlier import are removed so the existence checks below only see
            ' files from this run.
            If File.Exists(Folder_Temp + "\GAEBcopy.xml") Then File.Delete(Folder_Temp + "\GAEBcopy.xml")
            If File.Exists(Folder_Temp + "\GAEBread.xml") Then File.Delete(Folder_Temp + "\GAEBread.xml")
            File.Copy(nFile, Folder_Temp + "\GAEBread.xml", True)
            Dim xmlread As New XmlDocument
            Dim xmltext As String = File.ReadAllText(Folder_Temp + "\GAEBread.xml", System.Text.Encoding.UTF8)
            ' Chr(1) is not a legal XML 1.0 character, so LoadXml would reject the text; it is
            ' turned into a space first.
            xmltext = Replace(xmltext, Chr(1), " ", , , vbTextCompare)
            xmlread.PreserveWhitespace = False
            xmlread.LoadXml(xmltext)
            ' With PreserveWhitespace False, Save writes indented output, so each element
            ' generally starts on a new line, which the line-based rewrite below depends on.
            xmlread.Save(Folder_Temp + "\GAEBcopy.xml")
            xmlread = Nothing
            If File.Exists(Folder_Temp + "\GAEBcopy.xml") = False Then
                GAEB2Datatable = -1
                Exit Function
            End If
            If File.Exists(Folder_Temp + "\GAEBread.xml") Then File.Delete(Folder_Temp + "\GAEBread.xml")

            Dim xdocument1 As XDocument = XDocument.Load(Folder_Temp + "\GAEBcopy.xml")
            ' A second load and save through XDocument formats the file again with indentation.
            xdocument1.Save(Folder_Temp + "\GAEBcopy.xml", SaveOptions.None)
            xdocument1 = Nothing

            Dim nRegistry As New INIRegistry
            nRegistry.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastType", "GAEB")
            nRegistry.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastFile", nFile)
            nRegistry.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastDirectory", Path.GetDirectoryName(nFile))
            ' Extra namespace prefixes come as a comma-separated registry value; GAEB2000 and MWM
            ' are always put first, e.g. "ABC" gives the array GAEB2000, MWM, ABC.
            Dim nList As String = nRegistry.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "GAEBnoNodes", "")
            If nList = "" Then
                nList = "GAEB2000,MWM"
            Else
                nList = "GAEB2000,MWM," + nList
            End If
            Dim nArray() As String = Split(nList, ",", , vbTextCompare)


            ' The whole rewritten file is collected in memory before GAEBread.xml is written,
            ' because that path is reused as the output.
            Dim objReader As New System.IO.StreamReader(Folder_Temp + "\GAEBcopy.xml")
            Dim lines As New List(Of String)
            Dim nStream As Stream = objReader.BaseStream
            Dim length As Long = nStream.Length
            Dim oldpercent As Integer = 0
            Dim percent As Integer
            Do While Not objReader.EndOfStream
                ' The percentage comes from the byte position of the underlying stream, which runs
                ' ahead of the lines read because StreamReader buffers; 512 of 2048 bytes shows
                ' 25.
                percent = nStream.Position / length * 100
                If oldpercent <> percent Then
                    oldpercent = percent
                    Info.Text = Info.Tag.ToString + " (" + CStr(oldpercent) + "%)" : Info.Refresh()
                End If
                ' Trailing blanks are cut so the end-of-line tests below see the closing
                ' characters.
                Dim nText As String = RTrim(objReader.ReadLine)
                ' The root start tag must fit on one line ending in ">"; its attributes, including
                ' every namespace declaration, are dropped by writing a bare <GAEB>.
                If Strings.Left(nText.Trim, 12).ToLower = "<GAEB xmlns=".ToLower AndAlso Strings.Right(nText, 1).ToLower = ">".ToLower Then
                    If InStr(nText, "xmlns:", vbTextCompare) > 0 Then
                        ' Only the first prefixed declaration on the line is taken: for
                        ' xmlns:tgx="..." the text between "xmlns:" and "=" gives TGX.
                        Dim xPfrom As Integer = InStr(nText, "xmlns:", vbTextCompare) + 6
                        Dim xPunti As Integer = InStr(xPfrom + 1, nText, "=", vbTextCompare)
                        nText = Mid(nText, xPfrom, xPunti - xPfrom).Trim.ToUpper
                        If Not nArray.Contains(nText) Then
                            ' The array grows by one so the new prefix is also rewritten in every
                            ' later line.
                            ReDim Preserve nArray(0 To UBound(nArray) + 1)
                            nArray(UBound(nArray)) = nText
                        End If
                    End If
                    lines.Add("<GAEB>")
                ElseIf Strings.Left(nText.Trim, 5).ToLower = "<!-- ".ToLower AndAlso Strings.Right(nText, 4).ToLower = " -->".ToLower Then

                ElseIf Strings.Left(nText.Trim, 6).ToLower = "<page ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    ' Single-line comments are dropped by the empty branch above. Self-closing
                    ' tags with attributes are expanded into a pair, e.g. <page a="1"/> becomes
                    ' <page a="1"></page>. The test needs a space after the name, so <page/> falls
                    ' through to the general branch.
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></page>")
                ElseIf Strings.Left(nText.Trim, 6).ToLower = "<span ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></span>")
                ElseIf Strings.Left(nText.Trim, 4).ToLower = "<br ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></br>")
                ElseIf Strings.Left(nText.Trim, 3).ToLower = "<p ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></p>")
                ElseIf Strings.Left(nText.Trim, 7).ToLower = "<table ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></table>")
                ElseIf Strings.Left(nText.Trim, 4).ToLower = "<tr ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></tr>")
                ElseIf Strings.Left(nText.Trim, 4).ToLower = "<td ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></td>")
                ElseIf Strings.Left(nText.Trim, 6).ToLower = "<DPNo ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    ' The same expansion is applied to these GAEB elements; the leading
                    ' indentation is kept because only the test uses the trimmed text.
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></DPNo>")
                ElseIf Strings.Left(nText.Trim, 9).ToLower = "<AwardNo ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></AwardNo>")
                ElseIf Strings.Left(nText.Trim, 10).ToLower = "<BidderNo ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></BidderNo>")
                ElseIf Strings.Left(nText.Trim, 11).ToLower = "<DetailTxt ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></DetailTxt>")
                ElseIf Strings.Left(nText.Trim, 6).ToLower = "<Item ".ToLower AndAlso Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                    lines.Add(Strings.Left(nText, nText.Length - 2) + "></Item>")
                Else
                    For I As Integer = 0 To UBound(nArray)
                        ' Prefix colons in element names become the letter x, e.g. <tgx:Foo>
                        ' becomes <TGXxFoo>. The search ignores case and the replacement uses the
                        ' array's spelling. Prefixed attributes are left as they are.
                        nText = Replace(nText, "<" + nArray(I).ToString + ":", "<" + nArray(I).ToString + "x", , , vbTextCompare)
                        nText = Replace(nText, "</" + nArray(I).ToString + ":", "</" + nArray(I).ToString + "x", , , vbTextCompare)
                    Next
                    lines.Add(nText)
                    ' Self-closing lines that were not expanded are only written to the debug
                    ' output.
                    If Strings.Right(nText, 2).ToLower = "/>".ToLower Then
                        Debug.Print("1 " + Strings.Left(nText.Trim, 2) + " " + Strings.Right(nText, 30))
                    End If
                End If
            Loop
            objReader.Close()
            Info.Tag = LanguageAttribute(77).ToString : Info.Text = Info.Tag.ToString + " ..." : Info.Refresh()

            ' GAEBread.xml was deleted after the first copy, so this recreates it from the
            ' rewritten lines.
            Dim xSW As New System.IO.StreamWriter(Folder_Temp + "\GAEBread.xml")
            For Each nText As String In lines
                xSW.WriteLine(nText)
            Next
            xSW.Flush()
            xSW.Close()
            objReader = Nothing
            xSW = Nothing
            If File.Exists(Folder_Temp + "\GAEBread.xml") = False Then
                GAEB2Datatable = -2
                Exit Function
            End If

            Info.Tag = LanguageAttribute(78).ToString : Info.Text = Info.Tag.ToString + " ..." : Info.Refresh()

            ' GAEBeinlesen returns only 1 besides the listed error codes, so Case Else is the
            ' success path.
            Select Case GAEBeinlesen(Folder_Temp + "\GAEBread.xml")
                Case -4 'Fehler'
                    GAEB2Datatable = -7
                    Exit Function
                Case -3 'Fehler'
                    GAEB2Datatable = -6
                    Exit Function
                Case -2 'Fehler'
                    GAEB2Datatable = -5
                    Exit Function
                Case -1 'Fehler'
                    GAEB2Datatable = -4
                    Exit Function
                Case 0 'Fehler'
                    GAEB2Datatable = -3
                    Exit Function
                Case Else

                    Info.Text = LanguageAttribute(62).ToString

                    ' The selected rows are grouped as they are, so a tender without any WBS or
                    ' without any KEY finds no duplicates. The root row is excluded here by its
                    ' Type and below by its empty KEY.
                    Dim AVAdbTitle As DataRow() = AVAdb.Select("[Type] <> 'Root' and [WBS] <> ''")
                    ' Group By compares the strings exactly, while the check below matches
                    ' case-insensitively, so a value listed once also covers spellings that differ
                    ' only in case.
                    Dim Group_AVAdbTitle = From row In AVAdbTitle
                                         Group By KEY = (row("WBS").ToString) Into Group
                                         Where Group.Count > 1
                                         Select Group
                    For Each nRowG In Group_AVAdbTitle
                        For Each nRow In nRowG
                            ' A value is appended only when a case-insensitive text search over
                            ' the CrLf-joined list does not find it as a whole line.
                            If InStr(vbCrLf + UniqueWBS + vbCrLf, vbCrLf + nRow("WBS").ToString + vbCrLf, vbTextCompare) = 0 Then
                                ' UniqueWBS is not cleared in this method, so values already
                                ' present are kept and not added again.
                                If UniqueWBS = "" Then
                                    UniqueWBS = nRow("WBS").ToString
                                Else
                                    UniqueWBS = UniqueWBS + vbCrLf + nRow("WBS").ToString
                                End If
                            End If
                        Next
                    Next
                    ' Rows from AddText and the root row have an empty KEY and are left out; two
                    ' rows with KEY 01.02 form a group and add 01.02 to UniqueKEY.
                    Dim AVAdbTitle1 As DataRow() = AVAdb.Select("[KEY] <> ''")
                    Dim Group_AVAdbTitle1 = From row In AVAdbTitle1
                                            Group By KEY = (row("KEY").ToString) Into Group
                                            Where Group.Count > 1
                                            Select Group
                    For Each nRowG In Group_AVAdbTitle1
                        For Each nRow In nRowG
                            If InStr(vbCrLf + UniqueKEY + vbCrLf, vbCrLf + nRow("KEY").ToString + vbCrLf, vbTextCompare) = 0 Then
                                If UniqueKEY = "" Then
                                    UniqueKEY = nRow("KEY").ToString
                                Else
                                    UniqueKEY = UniqueKEY + vbCrLf + nRow("KEY").ToString
                                End If
                            End If
                        Next
                    Next
                    ' Any WBS or KEY that occurs more than once ends the import with -9 before
                    ' Import.xml is written.
                    If UniqueWBS <> "" OrElse UniqueKEY <> "" Then
                        GAEB2Datatable = -9
                        Exit Function
                    End If

                    With AVAdb
                        ' The table name becomes the row element name in Import.xml, and
                        ' WriteSchema stores the column types with the data.
                        .TableName = "Import"
                        .Columns("ID").ColumnName = "ID"
                        .WriteXml(Folder_Temp + "\Import.xml", XmlWriteMode.WriteSchema, True)
                    End With
                    If File.Exists(Folder_Temp + "\Import.xml") Then
                        ' nResult is set before the EmptyWBS check, so a -10 result still points
                        ' to a written Import.xml.
                        nResult = Folder_Temp + "\Import.xml"
                        If EmptyWBS Then
                            GAEB2Datatable = -10
                            Exit Function
                        End If
                    End If
                    GAEB2Datatable = 1
            End Select


        Catch ex As Exception
            ' Any exception in reading, rewriting or writing the files ends here as 0.
            GAEB2Datatable = 0
        End Try

    End Function


    ''' <summary>
    ''' Returns 1 when all three passes succeed, -3, -2 or -1 for the first pass that fails, and -4
    ''' on an exception. It leaves 0 when GAEB_Attribute returns a message or no nodes are counted.
    ''' </summary>
    Private Function GAEBeinlesen(ByVal nfile As String) As Integer
        GAEBeinlesen = 0
        Dim xRow As DataRow

        Try
            Dim xmlread As New XmlDocument
            Dim xmltext As String = File.ReadAllText(nfile, System.Text.Encoding.UTF8)
            ' The rewritten text can still contain Chr(1), so the same replacement is done before
            ' parsing.
            xmltext = Replace(xmltext, Chr(1), " ", , , vbTextCompare)
            xmlread.PreserveWhitespace = False
            xmlread.LoadXml(xmltext)

            ' A non-empty result from GAEB_Attribute ends the import with 0 before AVAdb is
            ' touched.
            If GAEB_Attribute(xmlread, nfile) <> "" Then GoTo eFehler

            AVAdb.BeginInit()

            AVAdb.Clear()
            ' The columns are dropped and added again, so AVAdb gets the same schema on every
            ' import regardless of its earlier contents.
            AVAdb.Columns.Clear()
            AVAdb.Rows.Clear()
            AVAdb.Columns.Add("ID", GetType(Integer))
            AVAdb.Columns.Add("KEY", GetType(String))
            AVAdb.Columns.Add("Type", GetType(String))
            AVAdb.Columns.Add("Structure", GetType(String))
            AVAdb.Columns.Add("WBS", GetType(String))
            AVAdb.Columns.Add("UnitType", GetType(String))
            AVAdb.Columns.Add("UnitPrice", GetType(Decimal))
            AVAdb.Columns.Add("TextShort", GetType(String))
            AVAdb.Columns.Add("TextLongTXT", GetType(String))
            AVAdb.Columns.Add("TextLongXML", GetType(String))

            AVAdb.EndInit()

            xRow = AVAdb.NewRow
            ' The root row takes ID 0 and an empty KEY, which keeps it out of both duplicate
            ' checks; UnitType and UnitPrice stay DBNull.
            xRow("ID") = 0
            xRow("KEY") = ""
            xRow("Type") = "Root"
            xRow("Structure") = "MuM"
            xRow("WBS") = AVAattribute(4)
            xRow("TextShort") = AVAattribute(5)
            xRow("TextLongTXT") = ""
            xRow("TextLongXML") = AVAheader("GAEB", GAEB_File)
            AVAdb.Rows.Add(xRow)


            ' The counters are reset before counting because the passes number rows with KnotenAkt
            ' and compute progress from KnotenAnz.
            KnotenAnz = 0
            KnotenAnzText = 0
            KnotenAnzTitel = 0
            KnotenAnzPos = 0
            KnotenAnzMenge = 0
            KnotenAkt = 0
            KnotenAktText = 0
            KnotenAktTitel = 0
            KnotenAktPos = 0
            KnotenAktMenge = 0

            KnotenZaehlenGAEB(XML_getNode(xmlread, "GAEB"), True)
            ' A zero count would also make the progress division meaningless, so the import stops
            ' here with 0.
            If KnotenAnz = 0 Then GoTo eFehler

            ImportFehler = False
            ImportFehlerNr = 0

            ' Each pass runs only if the one before returned True: header texts first, then the
            ' BoQ body, then the final pass over the whole document.
            If GAEBvorlauf(XML_getNode(xmlread, "GAEB\Award")) Then
                If GAEBdata(XML_getNode(xmlread, "GAEB\Award\BoQ\BoQBody")) Then
                    If GAEBnachlauf(XML_getNode(xmlread, "GAEB")) Then
                        GAEBeinlesen = 1
                    Else
                        GAEBeinlesen = -1
                    End If
                Else
                    GAEBeinlesen = -2
                End If
            Else
                GAEBeinlesen = -3
            End If

            ' Leaves before the labels so that a set result is not passed through them.
            Exit Function

' Both jumps only reach the end of the Try block, so the result keeps its initial 0.
eFehler:
            GoTo eExit
eExit:

        Catch ex As Exception
            GAEBeinlesen = -4
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Walks the children of the Award node and adds one Text row for each AddText found. It stops
    ''' at the first BoQ child and returns True whether or not a BoQ appears. If nNode is Nothing,
    ''' ChildNodes throws and the result is False.
    ''' </summary>
    Private Function GAEBvorlauf(ByVal nNode As XmlNode) As Boolean
        GAEBvorlauf = False
        Dim xNode As XmlNode
        Dim xRow As DataRow

        Try
            For Each xNode In nNode.ChildNodes
                ' Names are compared in lower case, so the match ignores case; names rewritten
                ' from a prefix, such as TGXxAddText, do not match.
                Select Case xNode.Name.ToString.ToLower
                    Case "AddText".ToLower
                        KnotenAkt += 1
                        ' KnotenAnz is at least 1 after the check in GAEBeinlesen; the 3rd of 12
                        ' counted nodes shows 25%.
                        Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)" : Info.Refresh()
                        xRow = AVAdb.NewRow
                        ' The running counter gives each row an ID after the root's 0 and also
                        ' drives the progress display.
                        xRow("ID") = KnotenAkt
                        xRow("KEY") = ""
                        xRow("Type") = "Text"
                        xRow("Structure") = ReplaceStructure("MuM" + AVAtrennerNormal + "Text")
                        xRow("WBS") = ""
                        xRow("UnitType") = ""
                        xRow("TextShort") = XML_getValueString(xNode, "OutlineAddText", XML_Attribut.InnerText, "")
                        ' The detail text is stored twice: as plain inner text for display and as
                        ' inner XML to keep its markup.
                        xRow("TextLongTXT") = XML_getValueString(xNode, "DetailAddText", XML_Attribut.InnerText, "")
                        xRow("TextLongXML") = XML_getValueString(xNode, "DetailAddText", XML_Attribut.InnerXML, "")
                        AVAdb.Rows.Add(xRow)
                    Case "BoQ".ToLower
                        ' Elements after BoQ are left to the later passes.
                        GoTo eExit
                End Select
            Next
' Reached both after the last child and through the jump from BoQ, so both cases count as success.
eExit:
            GAEBvorlauf = True
        Catch ex As Exception
            GAEBvorlauf = False
        End Try
    End Function

#End Region

End Class
