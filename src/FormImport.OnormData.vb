' Turns the children of an XML node tree into rows of the AVAdb table, in document order: hg, og,
' lg and ulg elements become Title rows, vorbemerkung elements become Text rows, and the positions
' under grundtextnr become Item rows. ONORMimp builds each row's ID, KEY, WBS, texts, Type and
' Structure from helper calls for one level of children. It then recurses into every child that
' has children, passing the root node along for image lookup. The form fields KnotenAkt and
' ImportFehlerNr are shared by all recursion levels and are only increased here, so each row takes
' the next KnotenAkt value. Any exception ends the walk with False, and rows already added stay in
' the table.
Partial Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True once every child of nNode and all their descendants are processed, and False on
    ''' the first exception anywhere in the subtree. rNode is never changed; it is only handed to
    ''' ONORM_GetImage and to the recursive call.
    ''' </summary>
    Function ONORMimp(rNode As System.Xml.XmlNode, nNode As System.Xml.XmlNode) As Boolean

        Try
            Dim GroupName As String = ""
            Dim Eventual As String = ""
            ' Eventual starts with the ONORM_LVheader result, recomputed on each call, and feeds
            ' ONORM_LVAttrib for lg groups. The position branches below overwrite it with their
            ' own marker or an empty string, so an lg sibling that follows a position in the same
            ' loop receives that value instead of the header.
            Eventual = ONORM_LVheader()

            For Each aNodeKid3 As System.Xml.XmlNode In nNode.ChildNodes

                ' Counts every child visited, across all recursion levels, including text or
                ' comment nodes that match no branch. The Catch prints it, so the debug output
                ' shows how far the walk got.
                ImportFehlerNr = ImportFehlerNr + 1
                Dim myRow As DataRow
                GroupName = ""
                ' Names are compared in lower case, so HG and hg both match. Any other name leaves
                ' GroupName empty and falls through to the later branches.
                If aNodeKid3.Name.ToString.ToLower = "hg".ToLower Then
                    GroupName = "hg"
                ElseIf aNodeKid3.Name.ToString.ToLower = "og".ToLower Then
                    GroupName = "og"
                ElseIf aNodeKid3.Name.ToString.ToLower = "lg".ToLower Then
                    GroupName = "lg"
                ElseIf aNodeKid3.Name.ToString.ToLower = "ulg".ToLower Then
                    GroupName = "ulg"
                End If

                If GroupName <> "" Then
                    KnotenAkt = KnotenAkt + 1
                    ' KnotenAnz serves as the denominator. Example: KnotenAkt 3 with KnotenAnz 8
                    ' gives 37.5, which CInt rounds to even, 38, so Info shows its Tag text plus "
                    ' (38%)". A KnotenAnz of 0 makes the Double division infinite, CInt throws,
                    ' and the method returns False.
                    Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)"
                    myRow = AVAdb.NewRow
                    myRow("ID") = KnotenAkt
                    ' A group element without an nr attribute makes Attributes("nr") Nothing, so
                    ' InnerText throws and the call returns False.
                    myRow("WBS") = ONORM_ParentNode(aNodeKid3, aNodeKid3.Attributes("nr").InnerText)
                    myRow("TextShort") = XML_getValueString(aNodeKid3, GroupName + "-eigenschaften\ueberschrift", XML_Attribut.InnerText, "")
                    myRow("TextLongTXT") = ""
                    If GroupName = "lg" Then
                        myRow("TextLongXML") = ONORM_LVAttrib(aNodeKid3, Eventual)
                    Else
                        myRow("TextLongXML") = ""
                    End If
                    ' KEY is O followed by the row counter padded to nine digits, so KnotenAkt 42
                    ' gives O000000042.
                    myRow("KEY") = "O" & Format(KnotenAkt, "000000000")
                    myRow("Type") = "Title"
                    ' Structure is the WBS prefixed with MuM and the AVAtrennerNormal separator,
                    ' then passed through ReplaceStructure.
                    myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & myRow("WBS").ToString)
                    AVAdb.Rows.Add(myRow)

                ElseIf aNodeKid3.Name.ToString.ToLower = "vorbemerkung".ToLower Then
                    KnotenAkt = KnotenAkt + 1
                    Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)"
                    myRow = AVAdb.NewRow
                    myRow("ID") = KnotenAkt
                    myRow("WBS") = ""
                    ' The empty path makes the helpers read the vorbemerkung node itself. The
                    ' short text is derived through the InnerXML2Text mode and
                    ' ONORM_LongText2ShortText.
                    myRow("TextShort") = ONORM_LongText2ShortText(XML_getValueString(aNodeKid3, "", XML_Attribut.InnerXML2Text, ""))
                    myRow("TextLongTXT") = XML_getValueString(aNodeKid3, "", XML_Attribut.InnerText, "")
                    myRow("TextLongXML") = XML_getValueString(aNodeKid3, "", XML_Attribut.InnerXML, "") & ONORM_GetImage(rNode, aNodeKid3)
                    myRow("KEY") = "O" & Format(KnotenAkt, "000000000")
                    ' Under an svb parent, a remark whose ONORM_ParentNode result is empty is
                    ' placed directly below MuM. Elsewhere the parent path is always inserted
                    ' between MuM and Text, even when it is empty.
                    If aNodeKid3.ParentNode.Name.ToLower = "svb".ToLower Then
                        myRow("Type") = "Text"
                        Dim iParentNode As String = ONORM_ParentNode(aNodeKid3, "")
                        If iParentNode = "" Then
                            myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & "Text")
                        Else
                            myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & iParentNode & AVAtrennerNormal & "Text")
                        End If
                    Else
                        myRow("Type") = "Text"
                        myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & ONORM_ParentNode(aNodeKid3, "") & AVAtrennerNormal & "Text")
                    End If
                    AVAdb.Rows.Add(myRow)

                ElseIf aNodeKid3.Name.ToString.ToLower = "grundtextnr".ToLower Then

                    ' LVnr is the base number for every position row below this node. A
                    ' grundtextnr without an nr attribute makes the method fail.
                    Dim LVnr As String = aNodeKid3.Attributes("nr").InnerText

                    ' Only direct children become rows here. The recursion at the end walks these
                    ' same children again, but their names match none of the outer branches, so
                    ' they add no second row there.
                    For Each aNodeKid4 As System.Xml.XmlNode In aNodeKid3.ChildNodes
                        If aNodeKid4.Name.ToString.ToLower = "grundtext".ToLower Then

                            KnotenAkt = KnotenAkt + 1
                            Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)"
                            myRow = AVAdb.NewRow
                            myRow("ID") = KnotenAkt
                            myRow("WBS") = ONORM_ParentNode(aNodeKid4, LVnr)
                            myRow("TextShort") = ONORM_LongText2ShortText(XML_getValueString(aNodeKid4, "langtext", XML_Attribut.InnerXML2Text, ""))
                            ' The text before the first | of LanguageAttribute(100), trimmed, is
                            ' prefixed to the short text with " || " as the separator.
                            myRow("TextShort") = Split(LanguageAttribute(100), "|", -1, CompareMethod.Text)(0).Trim + " || " & myRow("TextShort")
                            myRow("TextLongTXT") = XML_getValueString(aNodeKid4, "langtext", XML_Attribut.InnerText, "")
                            myRow("TextLongXML") = XML_getValueString(aNodeKid4, "langtext", XML_Attribut.InnerXML, "") & ONORM_GetImage(rNode, aNodeKid4)
                            myRow("KEY") = "O" & Format(KnotenAkt, "000000000")
                            myRow("Type") = "Item"
                            myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & myRow("WBS").ToString)
                            AVAdb.Rows.Add(myRow)

                        ElseIf aNodeKid4.Name.ToString.ToLower = "folgeposition".ToLower Then
                            KnotenAkt = KnotenAkt + 1
                            Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)"
                            myRow = AVAdb.NewRow
                            myRow("ID") = KnotenAkt
                            ' The WBS seed is LVnr followed by the ftnr attribute, with an empty
                            ' string passed as the fallback for a missing ftnr.
                            myRow("WBS") = ONORM_ParentNode(aNodeKid4, LVnr & XML_getAttributString(aNodeKid4, "ftnr", ""))
                            myRow("TextShort") = XML_getValueString(aNodeKid4, "pos-eigenschaften\stichwort", XML_Attribut.InnerText, "")
                            myRow("TextLongTXT") = XML_getValueString(aNodeKid4, "pos-eigenschaften\langtext", XML_Attribut.InnerText, "")
                            ' The image lookup receives the langtext node itself, found with
                            ' XML_getNode on the same path.
                            myRow("TextLongXML") = XML_getValueString(aNodeKid4, "pos-eigenschaften\langtext", XML_Attribut.InnerXML, "") & ONORM_GetImage(rNode, XML_getNode(aNodeKid4, "pos-eigenschaften\langtext"))
                            myRow("KEY") = "O" & Format(KnotenAkt, "000000000")
                            myRow("Type") = "Item"
                            myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & myRow("WBS").ToString)
                            Eventual = ""
                            ' Only the first child of pzzv decides the marker. An eventualposition
                            ' child gives the LanguageAttribute(101) label. Otherwise a numeric zz
                            ' gives the LanguageAttribute(102) label with zz in brackets, extended
                            ' by a numeric variantennummer: zz 2 with variantennummer 1 gives
                            ' "label (2.1)". A non-numeric zz leaves Eventual empty, so the short
                            ' text stays unprefixed.
                            Dim Pos As System.Xml.XmlNode = XML_getNode(aNodeKid4, "pos-eigenschaften\pzzv")
                            If Not IsNothing(Pos) Then
                                ' XmlNodeList returns Nothing for an index past its end, so an
                                ' empty pzzv element is handled by the next check.
                                Pos = Pos.ChildNodes(0)
                                If Not IsNothing(Pos) Then
                                    If Pos.Name.ToLower = "eventualposition".ToLower Then
                                        Eventual = Split(LanguageAttribute(101), "|", -1, CompareMethod.Text)(0).Trim
                                    ElseIf Not IsNothing(XML_getNode(Pos, "zz")) Then
                                        Dim iZZ As String = XML_getValueString(Pos, "zz", XML_Attribut.InnerText, "")
                                        If IsNumeric(iZZ) Then
                                            Eventual = Split(LanguageAttribute(102), "|", -1, CompareMethod.Text)(0).Trim & " (" & iZZ & ")"
                                            If Not IsNothing(XML_getNode(Pos, "variantennummer")) Then
                                                Dim iVar As String = XML_getValueString(Pos, "variantennummer", XML_Attribut.InnerText, "")
                                                If IsNumeric(iVar) Then Eventual = Split(LanguageAttribute(102), "|", -1, CompareMethod.Text)(0).Trim & " (" & iZZ & "." & iVar & ")"
                                            End If
                                        End If
                                    End If
                                End If
                                ' The marker is prefixed with the same " || " separator used for
                                ' grundtext rows.
                                If Eventual <> "" Then myRow("TextShort") = Eventual + " || " & myRow("TextShort")
                            Else
                                myRow("Type") = "Item"
                            End If
                            ' Price and unit are read whether or not "pzzv" exists.
                            myRow("UnitPrice") = XML_getValueDouble(GetDecimalChar(True), aNodeKid4, "pos-eigenschaften\preis\gesamt", 0)
                            myRow("UnitType") = XML_getValueString(aNodeKid4, "pos-eigenschaften\einheit", XML_Attribut.InnerText, "")
                            AVAdb.Rows.Add(myRow)

                        ElseIf aNodeKid4.Name.ToString.ToLower = "ungeteilteposition".ToLower Then

                            KnotenAkt = KnotenAkt + 1
                            Info.Text = Info.Tag.ToString + " (" + CStr(CInt(KnotenAkt / KnotenAnz * 100)) + "%)"
                            myRow = AVAdb.NewRow
                            myRow("ID") = KnotenAkt
                            If XML_getAttributString(aNodeKid4, "ftnr", "") = "" Then
                                ' Without an ftnr attribute the seed is LVnr followed by
                                ' AVAfillNull. With one, it follows the folgeposition rule.
                                myRow("WBS") = ONORM_ParentNode(aNodeKid4, LVnr & AVAfillNull)
                            Else
                                myRow("WBS") = ONORM_ParentNode(aNodeKid4, LVnr & XML_getAttributString(aNodeKid4, "ftnr", ""))
                            End If
                            myRow("TextShort") = XML_getValueString(aNodeKid4, "pos-eigenschaften\stichwort", XML_Attribut.InnerText, "")
                            myRow("TextLongTXT") = XML_getValueString(aNodeKid4, "pos-eigenschaften\langtext", XML_Attribut.InnerText, "")
                            myRow("TextLongXML") = XML_getValueString(aNodeKid4, "pos-eigenschaften\langtext", XML_Attribut.InnerXML, "") & ONORM_GetImage(rNode, XML_getNode(aNodeKid4, "pos-eigenschaften\langtext"))
                            myRow("KEY") = "O" & Format(KnotenAkt, "000000000")
                            myRow("Type") = "Item"
                            myRow("Structure") = ReplaceStructure("MuM" & AVAtrennerNormal & myRow("WBS").ToString)
                            Eventual = ""
                            ' The pzzv marker rules here match the folgeposition branch above. A
                            ' change to one branch must be repeated in the other to keep both
                            ' position kinds labelled alike.
                            Dim iEventual As System.Xml.XmlNode = XML_getNode(aNodeKid4, "pos-eigenschaften\pzzv")
                            If Not IsNothing(iEventual) Then
                                iEventual = iEventual.ChildNodes(0)
                                If Not IsNothing(iEventual) Then
                                    If iEventual.Name.ToLower = "eventualposition".ToLower Then
                                        Eventual = Split(LanguageAttribute(101), "|", -1, CompareMethod.Text)(0).Trim
                                    ElseIf Not IsNothing(XML_getNode(iEventual, "zz")) Then
                                        Dim iZZ As String = XML_getValueString(iEventual, "zz", XML_Attribut.InnerText, "")
                                        If IsNumeric(iZZ) Then
                                            Eventual = Split(LanguageAttribute(102), "|", -1, CompareMethod.Text)(0).Trim & " (" & iZZ & ")"
                                            If Not IsNothing(XML_getNode(iEventual, "variantennummer")) Then
                                                Dim iVar As String = XML_getValueString(iEventual, "variantennummer", XML_Attribut.InnerText, "")
                                                If IsNumeric(iVar) Then Eventual = Split(LanguageAttribute(102), "|", -1, CompareMethod.Text)(0).Trim & " (" & iZZ & "." & iVar & ")"
                                            End If
                                        End If
                                    End If
                                End If
                                If Eventual <> "" Then myRow("TextShort") = Eventual + " || " & myRow("TextShort")
                            Else
                                myRow("Type") = "Item"
                            End If
                            ' As for folgeposition, price and unit are read whatever pzzv holds,
                            ' with 0 passed as the fallback for a missing price.
                            myRow("UnitPrice") = XML_getValueDouble(GetDecimalChar(True), aNodeKid4, "pos-eigenschaften\preis\gesamt", 0)
                            myRow("UnitType") = XML_getValueString(aNodeKid4, "pos-eigenschaften\einheit", XML_Attribut.InnerText, "")
                            AVAdb.Rows.Add(myRow)
                        End If
                    Next
                End If

                ' Each child that has children is walked again with the same root. Its rows follow
                ' the parent's row, so the table keeps document order. A failure inside a
                ' subtree makes this level fail too.
                If aNodeKid3.HasChildNodes AndAlso Not Me.ONORMimp(rNode, aNodeKid3) Then Return False

            Next
            ' Reached only when no exception occurred for this node's children or in any deeper
            ' call.
            Return True

        Catch ex As Exception
            ' The exception is swallowed and only the counter reaches the debug output. Rows added
            ' before the failure remain in AVAdb.
            Debug.Print(ImportFehlerNr.ToString)
            Return False
        End Try

    End Function

End Class
