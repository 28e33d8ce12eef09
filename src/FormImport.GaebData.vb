' Turns a GAEB XML bill of quantities into flat rows of the form's AVAdb table. Remarks and
' performance descriptions become Text rows, categories become Title rows, and items and markup
' items become Item rows. GAEBdata reads one level of child nodes and builds rows for the nodes it
' recognises, adding one extra row per Description of a PerfDescr. It then recurses into every
' child that has children of its own, so a row is always added before the rows of nodes nested
' inside it. Form state is shared across the whole recursion: KnotenAkt numbers rows and drives
' the progress text in Info against KnotenAnz, and ImportFehlerNr counts visited nodes.
Imports System.Xml
Imports System.Xml.XPath
Imports syrora.ExtendFileDialog

Partial Friend Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks nNode's children depth first and adds one row per Remark, PerfDescr, PerfDescr
    ''' Description, BoQCtgy, Item or MarkupItem. Returns False if an exception ends this level's
    ''' loop or a nested level. Rows added before the failure stay in AVAdb.
    ''' </summary>
    Private Function GAEBdata(ByVal nNode As Xml.XmlNode) As Boolean
        ' Starts False so that leaving through the Catch reports failure to the caller.
        Dim Result As Boolean = False

        Try
            ' These locals exist per call, so a nested level never sees labels its parent built.
            ' Each branch also resets GAEB_TypeL itself before composing a label, so one sibling's
            ' label cannot carry over into the next.
            Dim GAEB_TypeL As String = ""
            Dim GAEB_RNoIndex As String = ""
            Dim GAEB_ALNGroupNo As String = ""        'Nummer Bestimmungsgruppe
            Dim GAEB_ALNSerNo As String = ""          'Ordnungszahl Bestimmungsgruppe
            Dim GAEB_Provis As String = ""

            ' Children are visited in document order. After a child is handled, or skipped because
            ' its name matches no branch, it is descended into when it has children. A False from
            ' that nested call returns at once and leaves the remaining siblings unread.
            For Each Node_XML As XmlNode In nNode.ChildNodes

                ' Counts every child visited at every depth, including nodes that produce no row,
                ' so the number printed after a failure tells how far the walk got.
                ImportFehlerNr += 1

                ' TEXTE Einlesen!
                '--------------------------------------------------------------------------------------------------------
                If Node_XML.Name.ToString.ToLower = "Remark".ToLower Then

                    ' KnotenAkt is advanced before the row is built and doubles as its ID, so IDs
                    ' rise by one per row in insertion order across all recursion levels.
                    KnotenAkt += 1
                    ' Progress is KnotenAkt as a share of KnotenAnz, rounded by CInt: 37 of 150
                    ' gives 24.67, shown as 25%. A KnotenAnz of zero makes the division or the
                    ' conversion throw, which ends the walk with False. Refresh repaints the label
                    ' while this loop keeps the UI thread busy.
                    Info.Text = Info.Tag.ToString & " (" & CInt((KnotenAkt / KnotenAnz * 100)) & "%)"
                    Info.Refresh()

                    Dim db_NewRow As Data.DataRow
                    db_NewRow = AVAdb.NewRow
                    db_NewRow("ID") = KnotenAkt
                    ' A node without an ID attribute makes Attributes("ID") return Nothing, so
                    ' reading InnerText throws. KnotenAkt has then already advanced, but no row is
                    ' added.
                    db_NewRow("KEY") = Node_XML.Attributes("ID").InnerText
                    db_NewRow("Type") = "Text"
                    db_NewRow("WBS") = ""

                    'WBS besimmen
                    '-------------------------------------------------------------------
                    GAEB_TypeL = GAEB_ParentNode(Node_XML, NodeAnz.Original, "")
                    ' With an empty parent path, the Structure joins only ValvoZa and Text with
                    ' AVAtrennerNormal instead of leaving an empty segment between two
                    ' AVAtrennerNormal.
                    If GAEB_TypeL = "" Then
                        db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & "Text")
                    Else
                        db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & GAEB_TypeL & AVAtrennerNormal & "Text")
                    End If
                    db_NewRow("UnitType") = ""

                    'TextShort = CompleteText\OutlTxt, wenn nicht, dann OutlineText\OutlTxt
                    db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML, "Description\CompleteText\OutlineText\OutlTxt\TextOutlTxt", _XML.XML_Attribut.InnerText, "")

                    'TextLong
                    Dim Node_XML_TextLong = _XML.XML_getNode(Node_XML, "Description\CompleteText")
                    ' The long text comes from CompleteText after its OutlineText child is taken
                    ' out, so the outline text is not part of TextLongTXT or TextLongXML.
                    If Not IsNothing(Node_XML_TextLong) Then
                        Dim Node_XML_TextLong_Remove = _XML.XML_getNode(Node_XML_TextLong, "OutlineText")
                        ' RemoveChild edits the loaded document itself, so any later read of this
                        ' CompleteText no longer finds its OutlineText. The short text was read
                        ' before this point, which is why that order must stay.
                        If Not IsNothing(Node_XML_TextLong_Remove) Then Node_XML_TextLong.RemoveChild(Node_XML_TextLong_Remove)
                        db_NewRow("TextLongTXT") = Node_XML_TextLong.InnerText
                        db_NewRow("TextLongXML") = Node_XML_TextLong.InnerXml
                    Else
                        db_NewRow("TextLongTXT") = ""
                        db_NewRow("TextLongXML") = ""
                    End If

                    ' Fallbacks: the short text comes from Description\OutlineText when
                    ' CompleteText gave none. The long text and its XML come from
                    ' Description\DetailTxt\Text when CompleteText was missing or empty.
                    If IsNothing(db_NewRow("TextShort")) OrElse db_NewRow("TextShort") = "" Then db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML, "Description\OutlineText\OutlTxt\TextOutlTxt", _XML.XML_Attribut.InnerText, "")
                    If IsNothing(db_NewRow("TextLongTXT")) OrElse db_NewRow("TextLongTXT") = "" Then db_NewRow("TextLongTXT") = _XML.XML_getValueString(Node_XML, "Description\DetailTxt\Text", _XML.XML_Attribut.InnerText, "")
                    If IsNothing(db_NewRow("TextLongXML")) OrElse db_NewRow("TextLongXML") = "" Then db_NewRow("TextLongXML") = _XML.XML_getValueString(Node_XML, "Description\DetailTxt\Text", _XML.XML_Attribut.InnerXML, "")

                    ' A Nothing returned by the lookups becomes an empty string in these three
                    ' columns before the row is stored.
                    If IsNothing(db_NewRow("TextShort")) Then db_NewRow("TextShort") = ""
                    If IsNothing(db_NewRow("TextLongTXT")) Then db_NewRow("TextLongTXT") = ""
                    If IsNothing(db_NewRow("TextLongXML")) Then db_NewRow("TextLongXML") = ""

                    ' The row joins AVAdb only after all its columns are filled, so an exception
                    ' earlier in this branch leaves no partial row.
                    AVAdb.Rows.Add(db_NewRow)

                    'TEXTE Einlesen!
                    '--------------------------------------------------------------------------------------------------------
                ElseIf Node_XML.Name.ToString.ToLower = "PerfDescr".ToLower Then

                    KnotenAkt += 1
                    Info.Text = Info.Tag.ToString & " (" & CInt((KnotenAkt / KnotenAnz * 100)) & "%)"
                    Info.Refresh()

                    Dim db_NewRow As Data.DataRow
                    db_NewRow = AVAdb.NewRow
                    db_NewRow("ID") = KnotenAkt
                    db_NewRow("KEY") = Node_XML.Attributes("ID").InnerText
                    db_NewRow("Type") = "Text"
                    ' Unlike the Remark branch, the parent path is placed between AVAtrennerNormal
                    ' without checking it for empty.
                    db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & GAEB_ParentNode(Node_XML, NodeAnz.Original, "") & AVAtrennerNormal & "Text")
                    db_NewRow("WBS") = ""
                    db_NewRow("UnitType") = ""
                    '-------------------------------------------------------------------
                    Dim Node_XML_PerfNo As String = _XML.XML_getValueString(Node_XML, "PerfNo", _XML.XML_Attribut.InnerText, "").Trim
                    ' An empty or blank PerfNo is shown as 0, so the numbering of the description
                    ' rows below still has a number to extend.
                    If Node_XML_PerfNo = "" Then Node_XML_PerfNo = "0"
                    ' Split(...)(0) keeps the text before the first pipe of language entry 40, or
                    ' the whole entry when it has no pipe. With PerfNo 3 and PerfLbl "Walls", the
                    ' short text reads <entry> (3) || Walls.
                    db_NewRow("TextShort") = Split(LanguageAttribute(40), "|", -1, CompareMethod.Text)(0).Trim & " (" & Node_XML_PerfNo & ") || " & _XML.XML_getValueString(Node_XML, "PerfLbl", _XML.XML_Attribut.InnerText, "")

                    ' The PerfDescr row is added before its descriptions, so it precedes them in
                    ' AVAdb and gets the lower ID.
                    AVAdb.Rows.Add(db_NewRow)

                    ' iText counts only Description children; other children neither advance it
                    ' nor add rows here.
                    Dim iText As Integer = 0
                    For Each Node_XML_text As Xml.XmlNode In Node_XML.ChildNodes
                        If Node_XML_text.Name.ToString.ToLower = "Description".ToLower Then
                            ' Each Description row takes its own ID and progress step from
                            ' KnotenAkt but gets an empty KEY.
                            KnotenAkt += 1
                            Info.Text = Info.Tag.ToString & " (" & CInt((KnotenAkt / KnotenAnz * 100)) & "%)"
                            Info.Refresh()

                            iText += 1
                            db_NewRow = AVAdb.NewRow
                            db_NewRow("ID") = KnotenAkt
                            db_NewRow("KEY") = ""
                            db_NewRow("Type") = "Text"
                            db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & GAEB_ParentNode(Node_XML, NodeAnz.Original, "") & AVAtrennerNormal & "Text")
                            db_NewRow("WBS") = ""
                            ' The second Description of PerfDescr 3 gets the short text <entry>
                            ' (3.2) || ..., that is, the parent's number followed by the running
                            ' iText.
                            db_NewRow("TextShort") = Split(LanguageAttribute(40), "|", -1, CompareMethod.Text)(0).Trim & " (" & Node_XML_PerfNo & "." & iText & ") || ..."

                            'TextLong
                            Dim Node_XML_TextLong = _XML.XML_getNode(Node_XML_text, "CompleteText")
                            ' CompleteText is looked up directly under the Description, and the
                            ' same OutlineText removal applies. No DetailTxt fallback is tried for
                            ' the long text here.
                            If Not IsNothing(Node_XML_TextLong) Then
                                Dim Node_XML_TextLong_Remove = _XML.XML_getNode(Node_XML_TextLong, "OutlineText")
                                If Not IsNothing(Node_XML_TextLong_Remove) Then Node_XML_TextLong.RemoveChild(Node_XML_TextLong_Remove)
                                db_NewRow("TextLongTXT") = Node_XML_TextLong.InnerText
                                db_NewRow("TextLongXML") = Node_XML_TextLong.InnerXml
                            Else
                                db_NewRow("TextLongTXT") = ""
                                db_NewRow("TextLongXML") = ""
                            End If

                            If IsNothing(db_NewRow("TextShort")) OrElse db_NewRow("TextShort") = "" Then db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML_text, "OutlineText\OutlTxt\TextOutlTxt", _XML.XML_Attribut.InnerText, "")

                            If IsNothing(db_NewRow("TextShort")) Then db_NewRow("TextShort") = ""
                            If IsNothing(db_NewRow("TextLongTXT")) Then db_NewRow("TextLongTXT") = ""
                            If IsNothing(db_NewRow("TextLongXML")) Then db_NewRow("TextLongXML") = ""

                            ' db_NewRow is reassigned to a fresh row before each Add, so the rows
                            ' already stored are not overwritten.
                            AVAdb.Rows.Add(db_NewRow)

                        End If
                    Next

                    'TITLE Einlesen!
                    '--------------------------------------------------------------------------------------------------------
                ElseIf Node_XML.Name.ToString.ToLower = "BoQCtgy".ToLower Then

                    KnotenAkt += 1
                    Info.Text = Info.Tag.ToString & " (" & CInt((KnotenAkt / KnotenAnz * 100)) & "%)"
                    Info.Refresh()

                    Dim db_NewRow As Data.DataRow
                    db_NewRow = AVAdb.NewRow
                    db_NewRow("ID") = KnotenAkt
                    db_NewRow("KEY") = Node_XML.Attributes("ID").InnerText
                    db_NewRow("Type") = "Title"
                    ' A Title's WBS comes from GAEB_ParentNode in FillLeft mode, seeded with
                    ' GAEB_FillLeft for this node. The Structure on the next line is built from
                    ' this value, so WBS must be set first.
                    db_NewRow("WBS") = GAEB_ParentNode(Node_XML, NodeAnz.FillLeft, GAEB_FillLeft(Node_XML))
                    db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & db_NewRow("WBS"))
                    db_NewRow("UnitType") = ""

                    ' For titles only LblTx feeds TextShort, and both long text columns stay
                    ' empty.
                    db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML, "LblTx", _XML.XML_Attribut.InnerText, "")
                    db_NewRow("TextLongTXT") = ""
                    db_NewRow("TextLongXML") = ""

                    '--------------------------------------------------------------
                    GAEB_TypeL = ""
                    ' Titles read ALNBGroupNo and ALNBSerNo, while the Item branch reads
                    ' ALNGroupNo and ALNSerNo.
                    GAEB_ALNGroupNo = _XML.XML_getValueString(Node_XML, "ALNBGroupNo", _XML.XML_Attribut.InnerText, "").Trim
                    GAEB_ALNSerNo = _XML.XML_getValueString(Node_XML, "ALNBSerNo", _XML.XML_Attribut.InnerText, "").Trim

                    ' A label is built only when both numbers are present and numeric. SerNo
                    ' exactly "0" picks entry 33 and any other numeric value picks entry 34, so
                    ' "00" is numeric but not "0" and picks 34. With group 2 and SerNo 0 the short
                    ' text becomes <entry 33> (2.0) || <LblTx>.
                    If GAEB_ALNGroupNo <> "" AndAlso IsNumeric(GAEB_ALNGroupNo) AndAlso GAEB_ALNSerNo <> "" AndAlso IsNumeric(GAEB_ALNSerNo) Then
                        If GAEB_ALNSerNo = "0" Then
                            GAEB_TypeL = Split(LanguageAttribute(33), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                        Else
                            GAEB_TypeL = Split(LanguageAttribute(34), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                        End If
                    End If

                    If GAEB_TypeL <> "" Then db_NewRow("TextShort") = GAEB_TypeL & " || " & db_NewRow("TextShort")
                    AVAdb.Rows.Add(db_NewRow)

                    'Items Einlesen!
                    '--------------------------------------------------------------------------------------------------------
                ElseIf Node_XML.Name.ToString.ToLower = "Item".ToLower OrElse _
                    Node_XML.Name.ToString.ToLower = "MarkupItem".ToLower Then

                    KnotenAkt += 1
                    Info.Text = Info.Tag.ToString & " (" & CInt((KnotenAkt / KnotenAnz * 100)) & "%)"
                    Info.Refresh()

                    Dim db_NewRow As Data.DataRow
                    db_NewRow = AVAdb.NewRow
                    db_NewRow("ID") = KnotenAkt
                    db_NewRow("KEY") = Node_XML.Attributes("ID").InnerText
                    db_NewRow("Type") = "Item"

                    ' A non-empty RNoIndex attribute is joined to the fill-left value with
                    ' AVAtrennerIndex before the parent path is built, so an indexed item's WBS
                    ' carries its index.
                    GAEB_RNoIndex = _XML.XML_getAttributString(Node_XML, "RNoIndex", "")
                    If GAEB_RNoIndex = "" Then
                        db_NewRow("WBS") = GAEB_ParentNode(Node_XML, NodeAnz.FillLeft, GAEB_FillLeft(Node_XML))
                    Else
                        db_NewRow("WBS") = GAEB_ParentNode(Node_XML, NodeAnz.FillLeft, GAEB_FillLeft(Node_XML) & AVAtrennerIndex & GAEB_RNoIndex)
                    End If
                    db_NewRow("Structure") = ReplaceStructure("ValvoZa" & AVAtrennerNormal & db_NewRow("WBS"))

                    'TextShort = CompleteText\OutlTxt, wenn nicht, dann OutlineText\OutlTxt
                    db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML, "Description\CompleteText\OutlineText\OutlTxt\TextOutlTxt", _XML.XML_Attribut.InnerText, "")

                    'TextLong
                    Dim Node_XML_TextLong = _XML.XML_getNode(Node_XML, "Description\CompleteText")
                    ' Same extraction and fallbacks as the Remark branch, including removing
                    ' OutlineText from the loaded document.
                    If Not IsNothing(Node_XML_TextLong) Then
                        Dim Node_XML_TextLong_Remove = _XML.XML_getNode(Node_XML_TextLong, "OutlineText")
                        If Not IsNothing(Node_XML_TextLong_Remove) Then Node_XML_TextLong.RemoveChild(Node_XML_TextLong_Remove)
                        db_NewRow("TextLongTXT") = Node_XML_TextLong.InnerText
                        db_NewRow("TextLongXML") = Node_XML_TextLong.InnerXml
                    Else
                        db_NewRow("TextLongTXT") = ""
                        db_NewRow("TextLongXML") = ""
                    End If

                    If IsNothing(db_NewRow("TextShort")) OrElse db_NewRow("TextShort") = "" Then db_NewRow("TextShort") = _XML.XML_getValueString(Node_XML, "Description\OutlineText\OutlTxt\TextOutlTxt", _XML.XML_Attribut.InnerText, "")
                    If IsNothing(db_NewRow("TextLongTXT")) OrElse db_NewRow("TextLongTXT") = "" Then db_NewRow("TextLongTXT") = _XML.XML_getValueString(Node_XML, "Description\DetailTxt\Text", _XML.XML_Attribut.InnerText, "")
                    If IsNothing(db_NewRow("TextLongXML")) OrElse db_NewRow("TextLongXML") = "" Then db_NewRow("TextLongXML") = _XML.XML_getValueString(Node_XML, "Description\DetailTxt\Text", _XML.XML_Attribut.InnerXML, "")

                    If IsNothing(db_NewRow("TextShort")) Then db_NewRow("TextShort") = ""
                    If IsNothing(db_NewRow("TextLongTXT")) Then db_NewRow("TextLongTXT") = ""
                    If IsNothing(db_NewRow("TextLongXML")) Then db_NewRow("TextLongXML") = ""

                    '--------------------------------------------------------------
                    GAEB_TypeL = ""
                    ' Provis is compared without regard to case: WithoutTotal picks entry 35,
                    ' WithTotal picks entry 36, and any other value adds no label.
                    GAEB_Provis = _XML.XML_getValueString(Node_XML, "Provis", _XML.XML_Attribut.InnerText, "").Trim
                    If GAEB_Provis.ToLower = "WithoutTotal".ToLower Then
                        GAEB_TypeL = Split(LanguageAttribute(35), "|", -1, CompareMethod.Text)(0).Trim
                    ElseIf GAEB_Provis.ToLower = "WithTotal".ToLower Then
                        GAEB_TypeL = Split(LanguageAttribute(36), "|", -1, CompareMethod.Text)(0).Trim
                    End If

                    GAEB_ALNGroupNo = _XML.XML_getValueString(Node_XML, "ALNGroupNo", _XML.XML_Attribut.InnerText, "").Trim
                    GAEB_ALNSerNo = _XML.XML_getValueString(Node_XML, "ALNSerNo", _XML.XML_Attribut.InnerText, "").Trim

                    ' Numeric ALN numbers append entry 38 (SerNo "0") or entry 39 (any other
                    ' value) after any Provis label, joined by a comma.
                    If GAEB_ALNGroupNo <> "" AndAlso IsNumeric(GAEB_ALNGroupNo) AndAlso GAEB_ALNSerNo <> "" AndAlso IsNumeric(GAEB_ALNSerNo) Then
                        If GAEB_ALNSerNo = "0" Then
                            If GAEB_TypeL = "" Then
                                GAEB_TypeL = Split(LanguageAttribute(38), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                            Else
                                GAEB_TypeL = GAEB_TypeL & ", " & Split(LanguageAttribute(38), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                            End If

                        Else
                            If GAEB_TypeL = "" Then
                                GAEB_TypeL = Split(LanguageAttribute(39), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                            Else
                                GAEB_TypeL = GAEB_TypeL & ", " & Split(LanguageAttribute(39), "|", -1, CompareMethod.Text)(0).Trim & " (" & GAEB_ALNGroupNo & "." & GAEB_ALNSerNo & ")"
                            End If
                        End If
                    End If

                    ' A MarkupItem puts entry 37 in front. A MarkupItem with Provis WithTotal,
                    ' group 4 and SerNo 1 ends as <37>, <36>, <39> (4.1) || <short text>.
                    If Node_XML.Name.ToString.ToLower = "MarkupItem".ToLower Then
                        If GAEB_TypeL = "" Then
                            GAEB_TypeL = Split(LanguageAttribute(37), "|", -1, CompareMethod.Text)(0).Trim
                        Else
                            GAEB_TypeL = Split(LanguageAttribute(37), "|", -1, CompareMethod.Text)(0).Trim & ", " & GAEB_TypeL
                        End If
                    End If

                    If GAEB_TypeL <> "" Then db_NewRow("TextShort") = GAEB_TypeL & " || " & db_NewRow("TextShort")

                    ' Only an Item reads its unit from QU; a MarkupItem always gets %.
                    If Node_XML.Name.ToString.ToLower = "Item".ToLower Then
                        db_NewRow("UnitType") = _XML.XML_getValueString(Node_XML, "QU", _XML.XML_Attribut.InnerText, "")
                    Else
                        db_NewRow("UnitType") = "%"
                    End If

                    ' UP is read as a Double using NumbDecimalSep. Only this branch fills
                    ' UnitPrice, so Text and Title rows leave it unset.
                    db_NewRow("UnitPrice") = _XML.XML_getValueDouble(NumbDecimalSep, Node_XML, "UP", 0)

                    AVAdb.Rows.Add(db_NewRow)

                End If

                'Z.B Text, BoQInfo, ProjectInfo,... überspringen 
                If Node_XML.HasChildNodes AndAlso Not GAEBdata(Node_XML) Then Return False
            Next

            ' Reflects this level's loop and every recursive call below it.
            Result = True
        Catch ex As Exception
            ' Only the node counter is printed and the exception is not rethrown; each enclosing
            ' level returns False as soon as its nested call reports it.
            Debug.Print("ImportFehlerNr: " & ImportFehlerNr.ToString)
            Result = False
        End Try
        ' The caller gets True only after every node under nNode was read without an exception.
        Return Result
    End Function

End Class
