' Converts an ONORM XML file into the AVAdb DataTable and writes the result to Import.xml in the
' temp folder for the import form. ONORM2Datatable builds a cleaned copy of the file through the
' temp files ONORMread.xml and ONORMcopy.xml, passes it to ONORMeinlesen, and then rejects tables
' whose WBS or KEY values repeat. ONORMeinlesen rebuilds AVAdb's columns, adds a root row, and
' hands the node tree to KnotenZaehlenONORM and ONORMimp, which share the node counters held as
' form fields. Both functions report through integer codes, and ONORM2Datatable maps each code
' from ONORMeinlesen to its own negative value.
Imports System.Xml
Imports System.Xml.Linq
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports syrora.RalviRio.clsSPARTE
Imports syrora.RalviRio.clsGAEBelement

Partial Friend Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns 1 when Import.xml was written, 0 on any exception, -1 or -2 when a temp file is
    ''' missing, -3, -4 or -5 when ONORMeinlesen returns 0, -1 or -2, and -7 when a WBS or KEY value
    ''' is duplicated.
    ''' </summary>
    Private Function ONORM2Datatable(ByVal nFile As String) As Integer
        ONORM2Datatable = 0
        Try
            Me.Info.Tag = LanguageAttribute(90).ToString 'Daten werden eingelesen ...
            Me.Info.Text = Me.Info.Tag.ToString + " ..."
            Me.Info.Refresh()

            ' Removes leftovers from an earlier run so that the existence checks below reflect
            ' only this run.
            If IO.File.Exists(Folder_Temp & "\ONORMcopy.xml") = True Then IO.File.Delete(Folder_Temp & "\ONORMcopy.xml")
            If IO.File.Exists(Folder_Temp & "\ONORMread.xml") = True Then IO.File.Delete(Folder_Temp & "\ONORMread.xml")
            ' Works on a copy, so the user's file is not changed by the rewriting below.
            System.IO.File.Copy(nFile, Folder_Temp & "\ONORMread.xml", True)
            Dim NamespaceStripped As New System.Xml.XmlDocument
            NamespaceStripped.PreserveWhitespace = False
            NamespaceStripped.Load(Folder_Temp & "\ONORMread.xml")
            ' NamespaceStripper receives the namespace URI and the names joined by "|". The
            ' document it returns replaces the loaded one and is saved as ONORMcopy.xml.
            Dim stripper As New NamespaceStripper("http://www.w3.org/2000/xmlns/", "xmlns|xsi|schemaLocation")
            NamespaceStripped = stripper.StripNamespace(NamespaceStripped)
            NamespaceStripped.Save(Folder_Temp & "\ONORMcopy.xml")
            NamespaceStripped = Nothing
            If Not IO.File.Exists(Folder_Temp & "\ONORMcopy.xml") Then ONORM2Datatable = -1 : Exit Function
            If IO.File.Exists(Folder_Temp & "\ONORMread.xml") = True Then IO.File.Delete(Folder_Temp & "\ONORMread.xml")

            Dim xmlDoc As XDocument = XDocument.Load(Folder_Temp & "\ONORMcopy.xml")
            ' Loading and saving with SaveOptions.None writes the file indented, which places
            ' elements on separate lines for the line-based rewrite below.
            xmlDoc.Save(Folder_Temp & "\ONORMcopy.xml", SaveOptions.None)
            xmlDoc = Nothing
            Dim reg As New INIRegistry
            ' Stores the last import type, file and folder for the current user.
            reg.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastType", "ONORM")
            reg.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastFile", nFile)
            reg.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastDirectory", IO.Path.GetDirectoryName(nFile))

            ' ONORMnoNodes holds a comma-separated list of prefixes. When the value is empty,
            ' Split returns one empty item, and the prefix loop skips it.
            Dim wert As String = reg.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "ONORMnoNodes", "")
            Dim nTeil As Array = Split(wert, ",", -1, CompareMethod.Text)
            ' These are the element names whose empty form "<name />" is expanded into a start and
            ' end tag pair.
            Dim nSort As Array = Split("page,span,br,p,table,tr,td,u,bfestpreise,aufpreisanteile,keinepreisanteile,nichtangeboten,aufsummen,auflvsumme,aufhgsummen,aufogsummen,auflgsummen,aufulgsummen,preisanteile,normalposition,eventualposition,umsatzsteuersatz,hierarchiestufen,svb,grafiktabelle", ",", -1, CompareMethod.Text)
            Dim readXML As New StreamReader(Folder_Temp & "\ONORMcopy.xml")
            Dim readXMLtxt As New List(Of String)
            Do Until readXML.EndOfStream
                Dim nZeile As String = RTrim(readXML.ReadLine())
                ' The trimmed line must start with "<onlv xmlns=" (12 characters) and end with
                ' ">". The whole line is then replaced by a bare "<onlv>", which also drops any
                ' other attributes on that line.
                If Microsoft.VisualBasic.Left(nZeile.Trim, 12).ToLower = "<onlv xmlns=".ToLower AndAlso Microsoft.VisualBasic.Right(nZeile, 1).ToLower = ">".ToLower Then
                    readXMLtxt.Add("<onlv>")
                ElseIf Microsoft.VisualBasic.Left(nZeile.Trim, 5).ToLower = "<!-- ".ToLower AndAlso Microsoft.VisualBasic.Right(nZeile, 4).ToLower = " -->".ToLower Then
                    ' A comment that opens and closes on the same line is only printed to the
                    ' debug output and is not added, so it is dropped from the rewritten file.
                    Debug.Print("<!--")
                Else
                    For j = 0 To UBound(nSort, 1)
                        ' Matches only a line that is exactly the empty tag after trimming. For
                        ' "br", the line must start with "<br ", end with "/>" and be 2+4 = 6
                        ' characters long, so "<br />" becomes "<br></br>" while a tag with
                        ' attributes is kept as it is. CompareMethod.Text makes the match
                        ' case-insensitive.
                        If Microsoft.VisualBasic.Left(nZeile.Trim, nSort(j).ToString.Length + 2).ToLower = "<" & nSort(j).ToString & " ".ToLower AndAlso Microsoft.VisualBasic.Right(nZeile, 2).ToLower = "/>".ToLower AndAlso nZeile.Trim.Length = nSort(j).ToString.Length + 4 Then
                            nZeile = Replace(nZeile, "<" & nSort(j).ToString & " />", "<" & nSort(j).ToString & "></" & nSort(j).ToString & ">", 1, -1, CompareMethod.Text)
                        End If
                    Next j
                    ' Each configured prefix is merged into the element name. With the prefix
                    ' "abc", "<abc:item>" becomes "<abcxitem>" and "</abc:item>" becomes
                    ' "</abcxitem>".
                    For i = 0 To UBound(nTeil, 1)
                        If nTeil(i) <> "" Then
                            nZeile = Replace(nZeile, "<" & nTeil(i).ToString & ":", "<" & nTeil(i).ToString & "x", 1, -1, CompareMethod.Text)
                            nZeile = Replace(nZeile, "</" & nTeil(i).ToString & ":", "</" & nTeil(i).ToString & "x", 1, -1, CompareMethod.Text)
                        End If
                    Next
                    readXMLtxt.Add(nZeile)
                    ' Lines that still end in "/>" are written unchanged and are only printed to
                    ' the debug output.
                    If Microsoft.VisualBasic.Right(nZeile, 2).ToLower = "/>".ToLower Then Debug.Print(nZeile)
                End If
            Loop
            readXML.Close()

            Me.Info.Tag = LanguageAttribute(91).ToString 'Check-Einstellungen ...
            Me.Info.Text = Me.Info.Tag.ToString + " ..."
            Me.Info.Refresh()

            ' The rewritten lines recreate ONORMread.xml, which was deleted earlier and is now the
            ' input for ONORMeinlesen.
            Dim writeXML As New StreamWriter(Folder_Temp & "\ONORMread.xml")
            For Each nZeile As String In readXMLtxt
                writeXML.WriteLine(nZeile)
            Next
            writeXML.Flush()
            writeXML.Close()
            readXML = Nothing
            writeXML = Nothing
            If Not IO.File.Exists(Folder_Temp & "\ONORMread.xml") Then ONORM2Datatable = -2 : Exit Function

            Me.Info.Tag = LanguageAttribute(92).ToString 'ONORM Daten werden eingelesen...
            Me.Info.Text = Me.Info.Tag.ToString + " ..."
            Me.Info.Refresh()

            ' Only a result outside 0, -1 and -2 leads on to the duplicate checks and the export.
            ' ONORMeinlesen returns 1 for that case.
            Select Case ONORMeinlesen(Folder_Temp & "\ONORMread.xml", nFile)
                Case 0
                    ONORM2Datatable = -3
                Case -1
                    ONORM2Datatable = -4
                Case -2
                    ONORM2Datatable = -5
                Case Else

                    Info.Text = LanguageAttribute(62).ToString 'Datensatz wird erstellt...
                    ' If no row qualifies, no WBS is collected.
                    Dim nImport As DataRow() = AVAdb.Select("[Type] <> 'Root' and [WBS] <> ''")
                    ' Groups the non-root rows by WBS and keeps only groups with more than one
                    ' row, so each group stands for one repeated value.
                    Dim query0 = From t In nImport
                                 Group By WBS = t.Item("WBS").ToString Into g1 = Group
                                 Where WBS.ToString <> "" AndAlso g1.Count > 1
                                 Select g1
                    For Each nGroup As IEnumerable(Of DataRow) In query0
                        For Each nRow As DataRow In nGroup
                            ' Collects the values that occur more than once, separated by CrLf. A value already
                            ' found as a whole line of the list is not added again.
                            If InStr(vbCrLf + UniqueWBS + vbCrLf, vbCrLf + nRow.Item("WBS").ToString + vbCrLf, CompareMethod.Text) = 0 Then
                                If UniqueWBS = "" Then
                                    UniqueWBS = nRow.Item("WBS").ToString
                                Else
                                    UniqueWBS = UniqueWBS + vbCrLf + nRow.Item("WBS").ToString
                                End If
                            End If
                        Next
                    Next

                    ' Works like the WBS check, but without a Type filter. The root row is still
                    ' left out because its KEY is empty.
                    Dim nKeyImport As DataRow() = AVAdb.Select("[KEY] <> ''")
                    Dim query1 = From t In nKeyImport
                                 Group By KEY = t.Item("KEY").ToString Into g1 = Group
                                 Where KEY.ToString <> "" AndAlso g1.Count > 1
                                 Select g1
                    For Each nGroup As IEnumerable(Of DataRow) In query1
                        For Each nRow As DataRow In nGroup
                            ' InStr with CompareMethod.Text compares without regard to case, so a
                            ' value that differs from a listed one only in case is not added
                            ' again.
                            If InStr(vbCrLf + UniqueKEY + vbCrLf, vbCrLf + nRow.Item("KEY").ToString + vbCrLf, CompareMethod.Text) = 0 Then
                                If UniqueKEY = "" Then
                                    UniqueKEY = nRow.Item("KEY").ToString
                                Else
                                    UniqueKEY = UniqueKEY + vbCrLf + nRow.Item("KEY").ToString
                                End If
                            End If
                        Next
                    Next

                    ' Any WBS or KEY that occurs more than once stops the import before Import.xml is written.
                    If UniqueWBS <> "" OrElse UniqueKEY <> "" Then ONORM2Datatable = -7 : Exit Function

                    With AVAdb
                        .TableName = "Import"
                        .Columns.Item("ID").ColumnName = "ID"
                        ' Writing the schema keeps the column types, such as the Int32 ID and the
                        ' Decimal UnitPrice, when Import.xml is read back.
                        .WriteXml(Folder_Temp & "\Import.xml", XmlWriteMode.WriteSchema, True) 'wichtig für Nummerierung
                    End With

                    ' nResult is set only if the file exists, but 1 is returned either way.
                    If IO.File.Exists(Folder_Temp & "\Import.xml") Then nResult = Folder_Temp & "\Import.xml"
                    ONORM2Datatable = 1
            End Select

        Catch ex As Exception
            ONORM2Datatable = 0
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns 1 when ONORMimp succeeds, -1 when it fails and -2 on an exception. It returns 0 when
    ''' ONORM_Attribute returns a non-empty string or KnotenZaehlenONORM counts no nodes. prjFile is
    ''' the user's original path and is passed on to ONORM_Attribute.
    ''' </summary>
    Private Function ONORMeinlesen(ByVal nFile As String, ByVal prjFile As String) As Integer
        ONORMeinlesen = 0
        Try
            Dim ONORMdoc As New XmlDocument
            ONORMdoc.PreserveWhitespace = False
            ONORMdoc.Load(nFile)
            ' A non-empty result stops the read with 0 before AVAdb is touched.
            If ONORM_Attribute(ONORMdoc, nFile, prjFile) <> "" Then Exit Function

            ' AVAdb's rows and columns are cleared and recreated on every read, so the ten columns
            ' below make up the whole schema of the import table.
            AVAdb.BeginInit()
            AVAdb.Clear()
            AVAdb.Columns.Clear()
            AVAdb.Rows.Clear()

            AVAdb.Columns.Add("ID", GetType(System.Int32))
            AVAdb.Columns.Add("KEY", GetType(System.String))
            AVAdb.Columns.Add("Type", GetType(System.String))
            AVAdb.Columns.Add("Structure", GetType(System.String))
            AVAdb.Columns.Add("WBS", GetType(System.String))
            AVAdb.Columns.Add("UnitType", GetType(System.String))
            AVAdb.Columns.Add("UnitPrice", GetType(System.Decimal))
            AVAdb.Columns.Add("TextShort", GetType(System.String))
            AVAdb.Columns.Add("TextLongTXT", GetType(System.String))
            AVAdb.Columns.Add("TextLongXML", GetType(System.String))
            AVAdb.EndInit()

            ' The root row has ID 0, an empty KEY and the Type "Root". The WBS query in
            ' ONORM2Datatable leaves it out by that Type.
            Dim row As DataRow = AVAdb.NewRow()
            row.Item("ID") = 0
            row.Item("KEY") = ""
            row.Item("Type") = "Root"
            row.Item("Structure") = "MuM"
            row.Item("WBS") = AVAattribute(4)
            row.Item("TextShort") = AVAattribute(5)
            row.Item("TextLongTXT") = ""
            row.Item("TextLongXML") = AVAheader("ONORM", ONORM_File)
            AVAdb.Rows.Add(row)

            ' Zeroes the shared counters before counting, because KnotenAnz is tested right after
            ' KnotenZaehlenONORM runs.
            KnotenAnz = 0 : KnotenAnzText = 0 : KnotenAnzTitel = 0 : KnotenAnzPos = 0 : KnotenAnzMenge = 0
            KnotenAkt = 0 : KnotenAktText = 0 : KnotenAktTitel = 0 : KnotenAktPos = 0 : KnotenAktMenge = 0

            ' The node at the path AVAattribute(23)\AVAattribute(24) is counted with True passed.
            ' The existing comment says that this pass assigns IDs.
            KnotenZaehlenONORM(_XML.XML_getNode(ONORMdoc, AVAattribute(23) & "\" & AVAattribute(24)), True) 'ID vergeben

            'QTO-Nodes einlesen
            If KnotenAnz = 0 Then Exit Function
            ImportFehler = False : ImportFehlerNr = 0
            ' ONORMimp receives the parent node AVAattribute(23) together with the same child node
            ' that was counted. Its Boolean result decides between 1 and -1.
            If ONORMimp(_XML.XML_getNode(ONORMdoc, AVAattribute(23)), _XML.XML_getNode(ONORMdoc, AVAattribute(23) & "\" & AVAattribute(24))) Then
                ONORMeinlesen = 1
            Else
                ONORMeinlesen = -1
            End If

        Catch ex As Exception
            ' ONORM2Datatable turns this -2 into -5.
            ONORMeinlesen = -2
            Exit Function
        Finally

        End Try
    End Function

End Class
