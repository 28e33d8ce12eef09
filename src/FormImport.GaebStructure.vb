' Imports a GAEB XML bill of quantities into the form. GAEB_Attribute loads the document, reading
' it from a path when none is passed. It fills the AVAattribute slots with project, currency and
' label values, derives the numbering structure into AVAstruktur, and counts text, title and
' position nodes through KnotenZaehlenGAEB. GAEBnachlauf divides by those totals when it reports
' progress while adding AddText rows to AVAdb. GAEB_ParentNode builds a node's hierarchical number
' from its BoQCtgy ancestors, formatting each part with GAEB_TrimLeft or GAEB_FillLeft. Both
' padding paths read AVAstruktur and AVAattribute(27), so GAEB_Attribute must run before them.
Imports System.IO
Imports System.Xml
Imports System.Text

Partial Friend Class FormImport
    Inherits System.Windows.Forms.Form

#Region "Variablen-Deklarationen"
    ''' <summary>
    ''' Totals filled by KnotenZaehlenGAEB: KnotenAnz counts every counted node, and the three below
    ''' split it into texts, titles (BoQCtgy) and positions (Item, MarkupItem). GAEB_Attribute
    ''' zeroes all of them before counting, because the count only ever adds.
    ''' </summary>
    Private KnotenAnz As Long
    Private KnotenAnzText As Long
    Private KnotenAnzTitel As Long
    Private KnotenAnzPos As Long
    ''' <summary>
    ''' Running counters for the import; KnotenAkt is the numerator of the progress percentage and
    ''' also becomes the row ID in GAEBnachlauf.
    ''' </summary>
    Private KnotenAkt As Long
    Private KnotenAktText As Long
    Private KnotenAktTitel As Long
    Private KnotenAktPos As Long
    ''' <summary>
    ''' Per-level numbering patterns split from AVAattribute(30), outermost level first, with the
    ''' position pattern last; for example {"11", "22", "PPPP"}. The length of each element is the
    ''' digit count of its level.
    ''' </summary>
    Private AVAstruktur As Array
#End Region

    ''' <summary>
    ''' Progress label; its Tag holds the base text, to which the percentage is appended.
    ''' </summary>
    Friend WithEvents Info As System.Windows.Forms.Label


    ''' <summary>
    ''' Adds one AVAdb row for each direct AddText child of nNode; deeper AddText nodes are not
    ''' visited here. Returns True when the loop completes and False if any step throws, leaving any
    ''' rows added before the failure in place.
    ''' </summary>
    Private Function GAEBnachlauf(ByVal nNode As XmlNode) As Boolean
        Try
            For Each xChild As System.Xml.XmlNode In nNode.ChildNodes
                ' Names are compared in lower case, so the match ignores the case of the element
                ' name.
                Select Case xChild.Name.ToString.ToLower
                    Case "AddText".ToLower

                        ' Progress relies on KnotenAnz from the earlier count: with KnotenAkt 3 of
                        ' KnotenAnz 40, 3/40*100 = 7.5, and CInt rounds this to even, giving
                        ' "(8%)".
                        KnotenAkt = KnotenAkt + 1
                        Info.Text = Info.Tag.ToString & " (" & CInt(KnotenAkt / KnotenAnz * 100) & "%)"
                        ' Refresh repaints the label at once, so progress shows while the loop is
                        ' still running.
                        Info.Refresh()

                        Dim nDataRow As DataRow = AVAdb.NewRow
                        ' The ID continues the shared KnotenAkt counter, so text rows are numbered
                        ' in the same sequence as any other nodes that advance it.
                        nDataRow("ID") = KnotenAkt
                        nDataRow("Type") = "Text"
                        nDataRow("Structure") = Me.ReplaceStructure("ValvoZa" & AVAtrennerNormal & "Text")
                        nDataRow("WBS") = ""
                        nDataRow("UnitType") = ""

                        nDataRow("TextShort") = _XML.XML_getValueString(xChild, "OutlineAddText", _XML.XML_Attribut.InnerText, "")
                        ' The long text is stored twice from DetailAddText: as plain inner text
                        ' and as inner XML, which keeps its markup. A missing child yields the ""
                        ' default.
                        nDataRow("TextLongTXT") = _XML.XML_getValueString(xChild, "DetailAddText", _XML.XML_Attribut.InnerText, "")
                        nDataRow("TextLongXML") = _XML.XML_getValueString(xChild, "DetailAddText", _XML.XML_Attribut.InnerXML, "")

                        AVAdb.Rows.Add(nDataRow)
                End Select


            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Recursive walk over every descendant of nNode. The For Each enumerates the node's children,
    ''' and each child with children of its own is walked again.
    ''' </summary>
    Private Sub KnotenZaehlenGAEB(ByVal nNode As XmlNode,
                                  ByVal nImportTexte As Boolean)

        '------------------------------------------------------------------------
        'Subroutine: Zählt die Knoten, die importiert bzw. exportiert werden sollen.
        '
        '           wird beim Import der Leistungsverzeichnisses und beim Export der Aufmassblätter benötigt.
        '
        '
        'Parameter:
        'in:        nNode                       xmlnode     = xml-Knoten, dessen Unterknoten gezählt werden
        '           nImportTexte                boolean     = Texte mitzählen
        'out:
        '------------------------------------------------------------------------

        On Error Resume Next

        For Each xKnotenChild As XmlNode In nNode
            ' With nImportTexte set, AddText, Remark and PerfDescr count as texts. For a
            ' PerfDescr, each direct Description child adds one more text; when recursion later
            ' reaches those Description nodes they match no name, so they are not counted twice.
            If nImportTexte = True Then
                If xKnotenChild.Name.ToString.ToLower = "AddText".ToLower Then
                    KnotenAnz = KnotenAnz + 1
                    KnotenAnzText = KnotenAnzText + 1
                Else

                    If xKnotenChild.Name.ToString.ToLower = "Remark".ToLower Then
                        KnotenAnz = KnotenAnz + 1
                        KnotenAnzText = KnotenAnzText + 1
                    Else
                        If xKnotenChild.Name.ToString.ToLower = "PerfDescr".ToLower Then
                            KnotenAnz = KnotenAnz + 1
                            KnotenAnzText = KnotenAnzText + 1
                            For Each xKnotenChild_sub As XmlNode In xKnotenChild.ChildNodes
                                If xKnotenChild_sub.Name.ToString.ToLower = "Description".ToLower Then
                                    KnotenAnz = KnotenAnz + 1
                                    KnotenAnzText = KnotenAnzText + 1
                                End If
                            Next
                        End If
                    End If
                End If
            End If


            ' The title and position checks run whatever nImportTexte is. No name can match both
            ' this chain and the text chain, so a node is counted at most once per visit.
            If xKnotenChild.Name.ToString.ToLower = "BoQCtgy".ToLower Then
                KnotenAnz = KnotenAnz + 1
                KnotenAnzTitel = KnotenAnzTitel + 1
            Else

                If xKnotenChild.Name.ToString.ToLower = "Item".ToLower Then
                    KnotenAnz = KnotenAnz + 1
                    KnotenAnzPos = KnotenAnzPos + 1
                Else
                    If xKnotenChild.Name.ToString.ToLower = "MarkupItem".ToLower Then
                        KnotenAnz = KnotenAnz + 1
                        KnotenAnzPos = KnotenAnzPos + 1
                    End If
                End If
            End If


            ' The recursion adds into the same fields, so the totals cover the whole subtree.
            If xKnotenChild.HasChildNodes = True Then KnotenZaehlenGAEB(xKnotenChild, nImportTexte)
        Next

    End Sub

    ''' <summary>
    ''' Returns the path of numbers from the outermost BoQCtgy down to nItemNode, joined by
    ''' AVAtrennerNormal, with nItem appended last when it is given. nType selects how each category
    ''' number is shaped: TrimLeft strips leading fill characters, FillLeft pads to the level width,
    ''' and any other value keeps RNoPart as written. Any exception yields "".
    ''' </summary>
    Private Function GAEB_ParentNode(ByVal nItemNode As XmlNode,
                                     ByVal nType As NodeAnz,
                                     ByVal nItem As String) As String

        '-------------------------------------------------------------------------------------
        'Function: Übergeordneten Pfad anhand einer Positionsnummer liefern
        '
        'Parameter: 
        'In:        nItemNode           xmlnode      = XML-Node Element
        '           nItem               string      = Positionsnummer
        'Out:       GAEB_ParentNode     string      = Positionshierachie als String
        '-------------------------------------------------------------------------------------
        Try

            GAEB_ParentNode = ""
            Dim xItemNode As XmlNode = nItemNode


            ' The walk stops at the child of the BoQ element. Each step moves up first and then
            ' tests, and each category found is prepended, so the outermost category ends up
            ' first.
            Do Until xItemNode.ParentNode.Name.ToLower = "BoQ".ToLower
                xItemNode = xItemNode.ParentNode


                If xItemNode.Name.ToString.ToLower = "BoQCtgy".ToLower Then

                    If nType = NodeAnz.TrimLeft Then
                        If GAEB_ParentNode = "" Then
                            GAEB_ParentNode = GAEB_TrimLeft(xItemNode.Attributes("RNoPart").InnerText)
                        Else
                            GAEB_ParentNode = GAEB_TrimLeft(xItemNode.Attributes("RNoPart").InnerText) & AVAtrennerNormal & GAEB_ParentNode
                        End If
                    Else
                        If nType = NodeAnz.FillLeft Then
                            If GAEB_ParentNode = "" Then
                                GAEB_ParentNode = GAEB_FillLeft(xItemNode)
                            Else
                                GAEB_ParentNode = GAEB_FillLeft(xItemNode) & AVAtrennerNormal & GAEB_ParentNode
                            End If
                        Else
                            If GAEB_ParentNode = "" Then
                                GAEB_ParentNode = xItemNode.Attributes("RNoPart").InnerText
                            Else
                                GAEB_ParentNode = xItemNode.Attributes("RNoPart").InnerText & AVAtrennerNormal & GAEB_ParentNode
                            End If
                        End If
                    End If


                End If

            Loop

            ' Positions that sit in fewer categories than the structure has levels get empty
            ' levels filled in and set EmptyWBS. AVAstruktur.Length - 1 excludes the position
            ' pattern itself.
            If nItem <> "" Then

                If nItemNode.Name.ToString.ToLower = "Item".ToLower OrElse nItemNode.Name.ToString.ToLower = "MarkupItem".ToLower Then
                    If Split(GAEB_ParentNode, AVAtrennerNormal, -1, CompareMethod.Text).Length < AVAstruktur.Length - 1 Then
                        If nType = NodeAnz.TrimLeft Then
                            ' TrimLeft appends a single AVAfillLeer per missing level. For
                            ' example, with AVAstruktur {"11","22","PPPP"} and one category, i
                            ' runs from 2 to 2, which adds one empty level.
                            For i = Split(GAEB_ParentNode, AVAtrennerNormal, -1, CompareMethod.Text).Length + 1 To AVAstruktur.Length - 1
                                GAEB_ParentNode = GAEB_ParentNode & AVAtrennerNormal & AVAfillLeer
                                EmptyWBS = True
                            Next
                        Else
                            If nType = NodeAnz.FillLeft Then
                                ' FillLeft pads each missing level to its width. In the same
                                ' example, i runs from 1 to 1, so "01" becomes "01", the
                                ' separator, and two AVAfillLeer characters, matching the width of
                                ' "22".
                                For i = Split(GAEB_ParentNode, AVAtrennerNormal, -1, CompareMethod.Text).Length To AVAstruktur.Length - 2

                                    GAEB_ParentNode = GAEB_ParentNode & AVAtrennerNormal & GAEB_FillCharacter("", Len(AVAstruktur(i)), AVAfillLeer)
                                    EmptyWBS = True
                                Next
                            End If
                        End If
                    End If

                End If
                ' Without any category the result is just the item number.
                If GAEB_ParentNode = "" Then
                    GAEB_ParentNode = nItem
                Else
                    GAEB_ParentNode = GAEB_ParentNode & AVAtrennerNormal & nItem
                End If


            End If

        Catch ex As Exception
            GAEB_ParentNode = ""
        End Try
    End Function

    ''' <summary>
    ''' Strips leading AVAfillNull or AVAfillLeer characters, but always keeps the last character. A
    ''' number made only of fill characters therefore keeps one character and never becomes empty.
    ''' </summary>
    Private Function GAEB_TrimLeft(nString As String) As String
        Dim returnValue As String
        returnValue = nString

        Try
            Do While (Strings.Left(returnValue, 1) = AVAfillNull And returnValue.Length > 1) OrElse (Strings.Left(returnValue, 1) = AVAfillLeer And returnValue.Length > 1)
                returnValue = Strings.Right(returnValue, Len(returnValue) - 1)
            Loop
        Catch ex As Exception
            returnValue = nString
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Pads the RNoPart of nItemNode with AVAfillNull to the width of its level. The attribute is
    ''' read outside the Try, so a missing RNoPart raises in the caller, which in GAEB_ParentNode
    ''' turns into an empty result.
    ''' </summary>
    Private Function GAEB_FillLeft(ByVal nItemNode As XmlNode) As String

        '-------------------------------------------------------------------------------------
        'Function: füllt eine Positionsnummer mit Null's bis sie die Länge des Wertes aus dem Attribut BoQInfo "Structure" erreicht
        '
        'Parameter: 
        '           in  nItemNode            xmlnode     = Knoten mit der Positionsnummer
        '
        'Return:                       string      = Codierte String
        '-------------------------------------------------------------------------------------

        Dim insert_String As String
        insert_String = nItemNode.Attributes("RNoPart").InnerText
        Try
            ' Positions use the width of the position pattern stored in AVAattribute(27), for
            ' example 4 for "PPPP".
            If nItemNode.Name.ToString.ToLower = "Item".ToLower OrElse nItemNode.Name.ToString.ToLower = "MarkupItem".ToLower Then
                insert_String = GAEB_FillCharacter(insert_String, AVAattribute(27).ToString.Length, AVAfillNull)
            Else
                ' For a category, endNum counts its BoQCtgy ancestors only, not itself. A
                ' top-level category therefore uses AVAstruktur(0), and one nested once uses
                ' AVAstruktur(1).
                Dim endNum As Integer = 0
                Dim xItemNode As XmlNode = nItemNode
                Do Until xItemNode.ParentNode.Name.ToLower = "BoQ".ToLower


                    xItemNode = xItemNode.ParentNode
                    If xItemNode.Name.ToString.ToLower = "BoQCtgy".ToLower Then endNum = endNum + 1

                Loop

                insert_String = GAEB_FillCharacter(insert_String, AVAstruktur(endNum).ToString.Length, AVAfillNull)

            End If
        Catch ex As Exception

        End Try


        Return insert_String
    End Function

    ''' <summary>
    ''' Left-pads nString with nFiller up to nCount characters; for example ("7", 3, "0") gives
    ''' "007". Strings already at or above nCount are returned unchanged.
    ''' </summary>
    Private Function GAEB_FillCharacter(ByVal nString As String, ByVal nCount As Integer, ByVal nFiller As String) As String
        'überprüft, ob der String die Anzahl der Zeichen enthält, falls nicht, wird er mit den Füllzeichen aufgefüllt
        Dim insert_String As String
        insert_String = nString
        Try
            If insert_String.Length < nCount Then
                'füllt den String auf die im Schema definierte Stringlänge mit Nullen auf
                insert_String = StrDup(nCount - insert_String.Length, nFiller) & insert_String
            Else
                If insert_String.Length < nCount Then insert_String = Strings.Right(insert_String, nCount)
            End If
        Catch ex As Exception

        End Try


        Return insert_String
    End Function

    ''' <summary>
    ''' Returns "" on success, and also when no document is passed and the file does not exist.
    ''' Otherwise it returns the exception message. It leaves AVAattribute, AVAstruktur and the node
    ''' totals filled for the later import steps.
    ''' </summary>
    Private Function GAEB_Attribute(ByVal nDoc As XmlDocument,
                                    ByVal nPfad As String) As String

        '-------------------------------------------------------------------------------------
        'Function: Liest die Attribute einer Projektdatei in das Attribut-Array ein
        '
        'Parameter:
        '           In  nDoc                    xmldocument     = evtl GAEB-Datei als XMLDocument
        '           In  nPfad                   String          = Pfad zur GAEB-Datei
        '
        'Return              string          = nichts und keine Fehler
        '                                       Fehlermeldung                 
        '-------------------------------------------------------------------------------------
        Dim c As String = ""

        Try


            ' A document passed in is used as it is; only a missing one is read from nPfad.
            If nDoc Is Nothing AndAlso File.Exists(nPfad) Then
                Dim xDoc As New XmlDocument

                Dim data As String = System.IO.File.ReadAllText(nPfad, System.Text.Encoding.UTF8)

                ' Chr(1) is not a legal character in XML 1.0, so LoadXml would reject the file. It
                ' is replaced by a space first.
                data = Replace(data, Chr(1), " ", 1, -1, CompareMethod.Text)

                xDoc.LoadXml(data)

                nDoc = xDoc
                xDoc = Nothing
            End If

            ' All slots are cleared first, so values from an earlier file cannot survive into this
            ' one.
            If nDoc IsNot Nothing Then

                'Leeren des aktuellen Arrays für Attribute
                For iZaehleAttribute = 0 To UBound(AVAattribute)
                    AVAattribute(iZaehleAttribute) = ""
                Next

                '----------------------Projekt-Attribute----------------------

                'GAEB -> GAEBInfo -> Version
                AVAattribute(0) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Version", _XML.XML_Attribut.InnerText, "")
                'GAEB -> Award -> DP
                AVAattribute(1) = _XML.XML_getValueString(nDoc, "GAEB\Award\DP", _XML.XML_Attribut.InnerText, "")
                'GAEB -> PrjInfo -> NamePrj
                AVAattribute(2) = _XML.XML_getValueString(nDoc, "GAEB\PrjInfo\NamePrj", _XML.XML_Attribut.InnerText, "")
                'GAEB -> PrjInfo -> LblPrj
                AVAattribute(3) = _XML.XML_getValueString(nDoc, "GAEB\PrjInfo\LblPrj", _XML.XML_Attribut.InnerText, "")
                'GAEB -> Award -> BoQ -> BOQInfo -> Name
                AVAattribute(4) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\Name", _XML.XML_Attribut.InnerText, "")
                'GAEB -> Award -> BoQ -> BOQInfo -> LblBoQ
                AVAattribute(5) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblBoQ", _XML.XML_Attribut.InnerText, "")

                '----------------------Auftraggeber-Attribute----------------------
                'GAEB --> GAEBInfo --> ProgName
                AVAattribute(6) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\ProgName", _XML.XML_Attribut.InnerText, "")
                'GAEB --> GAEBInfo --> ProgSystem
                AVAattribute(7) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\ProgSystem", _XML.XML_Attribut.InnerText, "")

                '----------------------Währungs-Attribute----------------------
                'GAEB --> Award --> AwardInfo --> Cur
                AVAattribute(8) = _XML.XML_getValueString(nDoc, "GAEB\Award\AwardInfo\Cur", _XML.XML_Attribut.InnerText, "EUR")
                'GAEB --> Award --> AwardInfo --> CurLbl
                AVAattribute(9) = _XML.XML_getValueString(nDoc, "GAEB\Award\AwardInfo\CurLbl", _XML.XML_Attribut.InnerText, "Euro")

                '----------------------Zusatz-Attribute----------------------
                'GAEB --> Award --> BoQ --> BoQInfo --> LblTime
                AVAattribute(10) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblTime", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp1
                AVAattribute(11) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp1", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp2
                AVAattribute(12) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp2", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp3
                AVAattribute(13) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp3", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp4
                AVAattribute(14) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp4", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp5
                AVAattribute(15) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp5", _XML.XML_Attribut.InnerText, "")
                'GAEB --> Award --> BoQ --> BoQInfo --> LblUPComp6
                AVAattribute(16) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp6", _XML.XML_Attribut.InnerText, "")

                'GAEB --> GAEBInfo --> Date + Time
                AVAattribute(17) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Date", _XML.XML_Attribut.InnerText, "")
                ' Date and time are joined with three spaces only when both are present; otherwise
                ' slot 17 keeps the date alone, which may be "".
                Dim xTime As String = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Time", _XML.XML_Attribut.InnerText, "")
                If AVAattribute(17) <> "" AndAlso xTime <> "" Then
                    AVAattribute(17) = AVAattribute(17) & "   " & xTime
                End If


                '----------------------Leistungs-Gliederung---------------
                AVAattribute(18) = "0"          'Anzahl aller Elemente
                AVAattribute(19) = "0"          'Anzahl Texte
                AVAattribute(20) = "0"          'Anzahl Titel
                AVAattribute(21) = "0"          'Anzahl Positionen

                ' Slot 27 holds the position pattern, slot 28 the number of BoQBkdn entries, slot
                ' 29 the full structure including the index, and slot 30 the structure without it.
                ' Each level's pattern also goes to slot 30 + its ordinal.
                AVAattribute(27) = "0"          'Länge aller Nummernkreise
                AVAattribute(28) = "0"          'Anzahl der Nummernkreise

                AVAattribute(29) = ""       'Array für Benennung der Nummernkreise; als "0"
                AVAattribute(30) = ""       'tempStruktur aller Nummernkreise "00.00.0.0"

                'GAEB --> Award --> BoQ --> BOQInfo ...
                For Each xNode As XmlNode In _XML.XML_getNode(nDoc, "GAEB\Award\BoQ\BOQInfo").ChildNodes
                    ' Every BoQBkdn entry raises the count in slot 28, whatever its type. The
                    ' ordinal used below is therefore the entry's position in the list.
                    If xNode.Name.ToString.ToLower = "BoQBkdn".ToLower Then
                        AVAattribute(28) = (CLng(AVAattribute(28)) + 1).ToString

                        Dim xTyp As String
                        Dim xBkdnType As String
                        Dim xLength As String


                        xBkdnType = ""

                        xTyp = _XML.XML_getValueString(xNode, "Type", _XML.XML_Attribut.InnerText, "")
                        xLength = _XML.XML_getValueString(xNode, "Length", _XML.XML_Attribut.InnerText, "0")

                        '----------Kodierungs-Struktur-------------
                        '"A" Numerisch
                        '"N" Nur Zahlen (strenggenommen unbegrenzt in puncto führender Nullen)
                        '"W" Bruch
                        '"C" Alphanumerisch
                        '"U" Nur Großbuchstaben
                        '"E" Nur Kleinbuchstaben
                        '"+" Nur positiver Dezimalwert (0...9999999999,9999999999)
                        '"P" An der Teilleistungsposition übernommen (Nur füher Feld 84 unter "ZPS" bzw. "Preislücken" bekannt)

                        ''----------INFO / WARNUNGEN-------------
                        '"Auswirkung: Warnung. 
                        '"Änderung: Einige Sonderzeichen sind nur für den Preisspiegel bzw. Angebotsformblätter mit Werten zulässig, aber problematisch für Übergaben an Bearbeitungs- und Kalkulationssysteme.
                        '"Verweis: GAEB Richtlinien 2000 (Rev. 2000-10) Teil 2 - Leistungsverzeichnis Kapitel Preisspiegel und Übersichten

                        '"Auswirkung: Info
                        '"Änderung: Ab GAEB 2000 Revision werden als Typ="Lot" in der Datei genannt.
                        '"Verweis: Migrations- und Mapping-Info Anhang.07

                        If xTyp.ToLower = "Lot".ToLower Then
                            'Code (numerisch, Zahlenlänge von 1 bis 10) ohne Kodierungsstruktur (analog BoqLevel)
                            xBkdnType = AVAattribute(28)                    '"0"
                        Else
                            '"Code (numerisch oder alphanumerisch, max. 10 Zeichen) 
                            If xTyp.ToLower = "BoQLevel".ToLower Then
                                ' Lot and BoQLevel entries are written with their ordinal as the
                                ' pattern character. For example, a second entry of length 2
                                ' becomes "22", so each level's width is readable from its
                                ' pattern.
                                xBkdnType = AVAattribute(28)
                            '"Position 
                            ElseIf xTyp.ToLower = "Item".ToLower Then
                                xBkdnType = "P"
                            '"Index: Kurztext 40 
                            ElseIf xTyp.ToLower = "Index".ToLower Then
                                xBkdnType = "I"
                            End If
                        End If

                        ' Entries of any other type leave xBkdnType empty and are skipped, but
                        ' they still use up an ordinal.
                        If xBkdnType <> "" Then

                            '"Kodierungs-Struktur
                            If xBkdnType = "P" Then
                                ' Only the position entry sets slot 27, whose length later drives
                                ' GAEB_FillLeft for items.
                                AVAattribute(27) = StrDup(CInt(xLength), xBkdnType)
                            End If
                            ' Example: two levels of length 2, an Item of length 4 and an Index of
                            ' length 1 fill slots 31 to 34 with "11", "22", "PPPP" and "I". Slot
                            ' 30 becomes those four joined by AVAtrennerNormal.
                            AVAattribute(30 + CInt(AVAattribute(28))) = StrDup(CInt(xLength), xBkdnType)
                            If AVAattribute(30) = "" Then
                                AVAattribute(30) = StrDup(CInt(xLength), xBkdnType)
                            Else
                                AVAattribute(30) = AVAattribute(30) & AVAtrennerNormal & StrDup(CInt(xLength), xBkdnType)
                            End If

                        End If

                    End If

                Next

                ' Slot 29 keeps the full structure. Slot 30 then loses the index part, first
                ' together with its separator and then any remaining "I", leaving "11", "22" and
                ' "PPPP" joined in the example.
                AVAattribute(29) = AVAattribute(30)
                AVAattribute(30) = Replace(AVAattribute(30), AVAtrennerNormal & "I", "", 1, -1, CompareMethod.Text)
                AVAattribute(30) = Replace(AVAattribute(30), "I", "", 1, -1, CompareMethod.Text)

                '----------------------------------------
                'Struktur
                AVAstruktur = Split(AVAattribute(30), AVAtrennerNormal, -1, CompareMethod.Text)

                'nach der beschreibenden Zeichnen "P" (Position), "C" beliebiges Zeichen (Text), "W" Wert und "N" Zahlen, Ziffern dürfen nicht angefasst werden.

                'Knotenzählung initialisieren 
                KnotenAnz = 0
                KnotenAnzText = 0
                KnotenAnzTitel = 0
                KnotenAnzPos = 0

                KnotenAkt = 0
                KnotenAktText = 0
                KnotenAktTitel = 0
                KnotenAktPos = 0

                ' The counters were zeroed above because KnotenZaehlenGAEB only adds. Counting
                ' starts at the GAEB root with texts included.
                KnotenZaehlenGAEB(_XML.XML_getNode(nDoc, "GAEB"), True)

                AVAattribute(18) = KnotenAnz.ToString
                AVAattribute(19) = KnotenAnzText.ToString
                AVAattribute(20) = KnotenAnzTitel.ToString
                AVAattribute(21) = KnotenAnzPos.ToString

                ' Normalises every slot: Nothing becomes "", and line breaks become ", ". CRLF and
                ' LFCR are handled before single CR and LF, so a two-character break yields one ",
                ' " instead of two.
                For iZaehleAttribute = 0 To UBound(AVAattribute)
                    If IsNothing(AVAattribute(iZaehleAttribute)) Then
                        AVAattribute(iZaehleAttribute) = ""
                    End If
                    If InStr(" " & AVAattribute(iZaehleAttribute).ToString, vbCr & vbLf, CompareMethod.Text) > 0 Then
                        AVAattribute(iZaehleAttribute) = Replace(AVAattribute(iZaehleAttribute), vbCr & vbLf, ", ", 1, -1, CompareMethod.Text)
                    End If
                    If InStr(" " & AVAattribute(iZaehleAttribute).ToString, vbLf & vbCr, CompareMethod.Text) > 0 Then
                        AVAattribute(iZaehleAttribute) = Replace(AVAattribute(iZaehleAttribute), vbLf & vbCr, ", ", 1, -1, CompareMethod.Text)
                    End If
                    If InStr(" " & AVAattribute(iZaehleAttribute).ToString, vbCr, CompareMethod.Text) > 0 Then
                        AVAattribute(iZaehleAttribute) = Replace(AVAattribute(iZaehleAttribute), vbCr, ", ", 1, -1, CompareMethod.Text)
                    End If
                    If InStr(" " & AVAattribute(iZaehleAttribute).ToString, vbLf, CompareMethod.Text) > 0 Then
                        AVAattribute(iZaehleAttribute) = Replace(AVAattribute(iZaehleAttribute), vbLf, ", ", 1, -1, CompareMethod.Text)
                    End If
                Next

                ' The BoQ ID is stored after the normalising loop, so it keeps its raw text.
                AVAattribute(51) = _XML.XML_getNode(nDoc, "GAEB\Award\BoQ").Attributes("ID").InnerText

            End If
        Catch ex As Exception
            ' Any failure, including a parse error or a missing BoQ node, ends the method early
            ' with its message. The slots filled up to that point stay as they are.
            c = ex.Message
        End Try

        Return c


    End Function

End Class
