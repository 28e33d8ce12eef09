' Writes the item rows of dt to a fixed-width text export, either in a plain layout whose records
' start with "11" or in an extended layout framed by an "S0" header and an "S9" trailer with "S4"
' records in between. Exp_DA11 takes its line start and step from the form, then walks the item
' rows in ID order. It writes either one quantity record per item or, for each child row, optional
' "*" info lines followed by a quantity record. Sheet numbers come from GAEB_BlattNr, which is
' passed a step whenever the position code changes; lastPosItem tracks that code across all
' records. The number of quantity records is returned, and a result of zero or less, or any error,
' leaves no file behind.
Imports System.IO
Imports syrora

Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

    'Export GAEB allgemein ---

    Private Function Exp_DA11(ByVal nFile As String, ByVal nExtend As Boolean) As Integer
        ' Only quantity records add to this count; the "*" info lines do not. The count is the
        ' function's result.
        Dim AnzPos As Integer = 0
        ' A statement that throws ends the export at eFehler below.
        On Error GoTo eFehler
        Dim drs As DataRow, drsa As DataRow(), MengeText As String, ZeilenText As String = "", AnzString As String, AVATitel As String
        Dim Kapiteltext As String, IDKurz As String
        Dim lastPosItem As String = ""
        Dim cb As CheckBox
        Dim tb As TextBox
        Dim Anzi As Integer, i As Integer, h As Integer
        Dim MyInfoTextAll As Array
        Dim sw As StreamWriter
        Dim drscheck As DataRow
        Dim drskchecks As DataRow()
        drscheck = Nothing
        drskchecks = Nothing
        Anzi = 0
        AnzString = ""
        MengeText = ""
        AVATitel = ""
        Kapiteltext = ""
        IDKurz = ""
        expIndex = -1 'kein GAEB-Feld im Grid markiert
        'GAEB-Parameter Initialisieren
        expZeile = 1
        ' expZeile starts at T100 when it is numeric, else 1, and expSprung starts at T101 when it
        ' is numeric, else 10.
        If IsNumeric(T100.Value) Then
            expZeile = Convert.ToInt32(T100.Value)
        End If
        expSprung = 10
        If IsNumeric(T101.Value) Then
            expSprung = Convert.ToInt32(T101.Value)
        End If
        ' expBuchstabe starts at 65, the character code of "A".
        expBuchstabe = Asc("A")
        FillEmptyTitle = ""
        ' FillEmptyTitle gets the first character of FillTitle only when L118 is both visible and
        ' checked; otherwise it stays empty and spaces in the header title are kept.
        If Not FillTitle = "" Then
            If L118.Visible AndAlso L118.Checked Then
                FillEmptyTitle = Strings.Left(FillTitle, 1)
            End If
        End If

        'Infotext auf Statusleiste
        Info.Tag = LanguageAttribute(79).ToString
        ' Info.Tag keeps the base text so that each row can rebuild the progress text from it.
        Info.Text = Info.Tag.ToString & " ..."
        Info.Refresh()

        'sw erstellen
        sw = New StreamWriter(nFile, False, System.Text.Encoding.Default)
        If nExtend Then
            '11S-Format
            '1. Infosatz-ea
            AVATitel = AVAattribute(29) 'GAEB Linientyp verwendet
            '.oder Leerzeichen
            AVATitel = Replace(AVATitel, ".", "", 1, -1, vbTextCompare)
            ' Dots and underscores are removed and spaces are replaced by FillEmptyTitle when it
            ' is set, e.g. "A.B_C D" with "-" becomes "ABC-D".
            AVATitel = Replace(AVATitel, "_", "", 1, -1, vbTextCompare)
            If Not FillEmptyTitle = "" Then
                AVATitel = Replace(AVATitel, " ", FillEmptyTitle, 1, -1, vbTextCompare)
            End If
            Kapiteltext = Strings.Left(ProjectCode, 60)
            IDKurz = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & " " & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
            ' Header fields are padded to fixed widths: "DA11S" to 8 after "S0", IDKurz to 30,
            ' AVATitel to 14 and Kapiteltext to 60. A value longer than its width gives New String
            ' a negative count, which raises and ends the export at eFehler. Kapiteltext is cut to
            ' 60 first, so it cannot overflow.
            sw.Write("S0DA11S" & New String(Chr(32), 8 - "DA11S".Length) & IDKurz & New String(Chr(32), 30 - IDKurz.Length) & AVATitel & New String(Chr(32), 14 - AVATitel.Length) & Kapiteltext & New String(Chr(32), 60 - Kapiteltext.Length) & vbNewLine)
        End If
        drs = Nothing
        drsa = Nothing
        drscheck = Nothing
        drskchecks = Nothing
        ' The ID order decides which consecutive records share a position code, and so where the
        ' sheet-number step is applied.
        drsa = dt.Select("[Type] = 'Item'", "[ID] ASC")
        For Each drs In drsa
            Anzi = Anzi + 1
            ' Progress is the share of item rows done so far, e.g. row 3 of 12 shows 25%.
            Info.Text = Info.Tag.ToString & " (" & CInt((Anzi / drsa.Count) * 100) & "%)"
            Info.Refresh()
            ' With L102 checked, each item writes its own quantity record. Otherwise the item's
            ' child rows supply the records.
            If L102.Checked Then 'Entityname mit item/summe
                '#######################################################################
                '11-Satz Kennung detail/summen-positionen
                If drs("Qnt") <> 0 OrElse (drs("Qnt") = 0 AndAlso L115.Checked) Then
                    If Not nExtend Then '11-Format
                        ' In the plain layout the position code follows "11" at the start. In the
                        ' extended layout nine spaces take that place and the code is appended at
                        ' the end of the record instead.
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 9)
                        AnzString = "11"
                        AnzString += ZeilenText
                    Else '11S-Format
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 14)
                        AnzString = "S4"
                        AnzString += New String(Chr(32), 9)
                    End If
                    AnzString += Chr(32) '22
                    'AVA
                    AnzString += Chr(32) '23
                    'Titel soll Variante sein !?
                    'Vorschlag Nummer:0..999 immer 3stellig fuellen
                    '(Variantennummer, wenn Varianten-Position vorhanden)

                    AVATitel = Strings.Left(T102.Text, 9)
                    ' T102 supplies the same title for every item, cut to 9 characters and padded
                    ' to 9.
                    AVATitel += New String(Chr(32), 9 - AVATitel.Length)
                    AnzString += AVATitel
                    AnzString += Chr(32) '33
                    AnzString += New String(Chr(32), 6)
                    AnzString += "91" '43
                    'N:Normaltext,L:Langtext,'ZS:ItemCode
                    'ZS:Zwischensummen Kennung 1 = wenn Position endsumme<>0 wird eine Bedingungsnummer mit der Endsumme übergeben (Untersumme)
                    '                          0 = wenn Endsumme = 0 dann wird 0 an Bedingungsnummer übergeben
                    If drs("Qnt") = 0 Then '45-47
                        MengeText = "0"
                    Else
                        'Neu 10.12.2008
                        ' 3 decimal in format, else round --> wrong endsumme
                        If L116.Checked Then
                            ' "###0.000" always gives three decimals and no group separator, e.g.
                            ' 1234.5678 becomes "1234.568". With L116 checked, the locale's
                            ' decimal separator is replaced by ".", so "12,500" becomes "12.500".
                            MengeText = Replace(Format(drs("Qnt"), "###0.000").ToString, NumbDecimalSep, ".", 1, -1, vbTextCompare) '45-50
                        Else
                            MengeText = Format(drs("Qnt"), "###0.000").ToString '45-50
                        End If
                    End If
                    ' The quantity field is MengeText, "=" and padding to 38 characters in all;
                    ' e.g. "12.500" gets 31 trailing spaces. A text longer than 37 characters
                    ' raises and ends at eFehler.
                    AnzString += MengeText & "=" & New String(Chr(32), 37 - MengeText.Length) '44-50
                    'Blattnummern 51-55
                    If lastPosItem = "" Or lastPosItem.Trim = ZeilenText.Trim Then
                        AnzString += GAEB_BlattNr(0)
                    Else
                        AnzString += GAEB_BlattNr(expSprung)
                    End If
                    ' The code is stored trimmed, and both sides are trimmed again when compared.
                    lastPosItem = ZeilenText.Trim
                    AnzString += New String(Chr(32), 5) '51-55
                    ' Only the extended layout appends the position code and 40 trailing spaces.
                    If nExtend Then
                        AnzString += ZeilenText
                        AnzString += New String(Chr(32), 40)
                    End If
                    sw.Write(AnzString & vbNewLine)
                    AnzPos = AnzPos + 1
                End If
            Else 'Stru=3/4 should be item
                '#######################################################################
                '11-Satz Kennung detail/summen-positionen
                If drs("Qnt") = 0 AndAlso L115.Checked Then
                    If Not nExtend Then '11-Format
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 9)
                        AnzString = "11"
                        AnzString += ZeilenText
                    Else '11S-Format
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 14)
                        AnzString = "S4"
                        AnzString += New String(Chr(32), 9)
                    End If
                    AnzString += Chr(32) '22
                    AnzString += Chr(32) '23
                    AnzString += New String(Chr(32), 9)
                    AnzString += Chr(32) '33
                    AnzString += New String(Chr(32), 6)
                    AnzString += "91" '43
                    'N:Normaltext,L:Langtext,7:Infotext,'ZS:ItemCode
                    'ZS:Zwischensummen Kennung 1 = wenn Position endsumme<>0 wird eine Bedingungsnummer mit der Endsumme übergeben (Untersumme)
                    '                          0 = wenn Endsumme = 0 dann wird 0 an Bedingungsnummer übergeben
                    AnzString += "0" & "=" & New String(Chr(32), 37 - "0".Length) '44-50
                    'Blattnummern 51-55
                    If lastPosItem = "" Or lastPosItem.Trim = ZeilenText.Trim Then
                        AnzString += GAEB_BlattNr(0)
                    Else
                        AnzString += GAEB_BlattNr(expSprung)
                    End If
                    lastPosItem = ZeilenText.Trim
                    AnzString += New String(Chr(32), 5) '51-55
                    If nExtend Then
                        AnzString += ZeilenText
                        AnzString += New String(Chr(32), 40)
                    End If
                    sw.Write(AnzString & vbNewLine)
                    AnzPos = AnzPos + 1
                ElseIf drs("Qnt") <> 0 Then
                    '#######################################################################
                    'get children for position infos
                    'Positionstexte holen
                    If L112.Checked Then
                        ' Child rows are those whose ItemGID equals the item's ObjGID, with
                        ' Structure 4 when L112 is checked and 3 otherwise. An item with no
                        ' matching children writes nothing, even though its quantity is nonzero.
                        drskchecks = dt.Select("[ItemGID] = '" & drs("ObjGID") & "' and Structure=4")
                    Else
                        drskchecks = dt.Select("[ItemGID] = '" & drs("ObjGID") & "' and Structure=3")
                    End If
                    'ZeilenText:Ordnungszahl/Code
                    If Not nExtend Then '11-Format
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 9)
                    Else '11S-Format
                        ZeilenText = GAEB_PosString(drs("Code").ToString.Trim, 14)
                    End If
                    For Each drscheck In drskchecks
                        'Feld103..113 Info für Pos-spezifischen Text (Einzelfelder)
                        For i = 103 To expFieldMax + 100
                            cb = TryCast(pan_GAEB.Controls("L" & i), CheckBox)
                            If cb.Checked AndAlso cb.Enabled AndAlso Not expFields(i - 100).Trim = "" Then
                                tb = TryCast(pan_GAEB.Controls("T" & i), TextBox)
                                ' Index 103 takes ProjectCode and 104 takes ProjectTitle; any
                                ' other index takes the child row's column value. When the textbox
                                ' holds text, that text is put in front of the value.
                                If tb.Text.Trim = "" Then
                                    If i = 103 Then
                                        MyInfoTextAll = GAEB_InfoZeile(ProjectCode, 56, i)
                                    ElseIf i = 104 Then
                                        MyInfoTextAll = GAEB_InfoZeile(ProjectTitle, 56, i)
                                    Else
                                        MyInfoTextAll = GAEB_InfoZeile(drscheck(expFields(i - 100)).ToString, 56, i)
                                    End If
                                Else
                                    If i = 103 Then
                                        MyInfoTextAll = GAEB_InfoZeile(tb.Text & ProjectCode, 56, i)
                                    ElseIf i = 104 Then
                                        MyInfoTextAll = GAEB_InfoZeile(tb.Text & ProjectTitle, 56, i)
                                    Else
                                        MyInfoTextAll = GAEB_InfoZeile(tb.Text & drscheck(expFields(i - 100)).ToString, 56, i)
                                    End If
                                End If
                                ' Only the elements from index 1 upward are written. An array
                                ' whose upper bound is 0 produces no info lines.
                                If UBound(MyInfoTextAll) > 0 Then
                                    For h = 1 To UBound(MyInfoTextAll)
                                        'Info: Drucktext(N), Lagertext(L), Preisanfragentext(8), Notiz (S)
                                        If Not nExtend Then '11-Format
                                            AnzString = "11"
                                            AnzString += ZeilenText
                                        Else '11S-Format
                                            AnzString = "S4"
                                            AnzString += New String(Chr(32), 9)
                                        End If
                                        AnzString += Chr(32) '22
                                        ' An info line carries "*" and then the element padded to
                                        ' 56 characters. A longer element raises and ends at
                                        ' eFehler.
                                        AnzString += "*"
                                        'GAEB: Maximal 56 Textzeichen
                                        AnzString += MyInfoTextAll(h).ToString & New String(Chr(32), 56 - MyInfoTextAll(h).ToString.Length)
                                        ' Info lines also update lastPosItem. So the first info
                                        ' line of a new position takes the expSprung step, and the
                                        ' quantity record after it passes 0.
                                        If lastPosItem = "" Or lastPosItem.Trim = ZeilenText.Trim Then
                                            AnzString += GAEB_BlattNr(0)
                                        Else
                                            AnzString += GAEB_BlattNr(expSprung)
                                        End If
                                        lastPosItem = Trim(ZeilenText)
                                        AnzString += New String(Chr(32), 5) '51-55
                                        If nExtend Then
                                            AnzString += ZeilenText
                                            AnzString += New String(Chr(32), 40)
                                        End If
                                        sw.Write(AnzString & vbNewLine)
                                    Next
                                End If

                            End If
                        Next

                        '2-Satz
                        If Not nExtend Then '11-Format
                            AnzString = "11"
                            AnzString += ZeilenText
                        Else '11S-Format
                            AnzString = "S4"
                            AnzString += New String(Chr(32), 9)
                        End If
                        AnzString += Chr(32) '22
                        AnzString += Chr(32) '23
                        '9stellige Titelbez. (z. B. Variantennummer)
                        If L111.Checked Then
                            AVATitel = Strings.Left(drscheck(expFields(0)).ToString, 9)
                        ElseIf L114.Checked Then
                            AVATitel = Strings.Left(drscheck(expFields(0)).ToString, 9)
                        Else
                            AVATitel = ""
                        End If
                        AVATitel += New String(Chr(32), 9 - AVATitel.Length) '23-31
                        AnzString += AVATitel
                        AnzString += Chr(32) '33
                        AnzString += New String(Chr(32), 6)
                        AnzString += "91" '43
                        'N:Normaltext,L:Langtext,7:Infotext,
                        'ZS:Zwischensummen Kennung 1 = wenn Position endsumme<>0 wird eine Bedingungsnummer mit der Endsumme übergeben (Untersumme)
                        '                          0 = wenn Endsumme = 0 dann wird 0 an Bedingungsnummer übergeben
                        If drscheck("Qnt") = 0 Then '45-47
                            MengeText = "0"
                        Else
                            'Neu 10.12.2008
                            ' 3 decimal in format, else round --> wrong endsumme
                            If L116.Checked Then
                                MengeText = Replace(Format(drscheck("Qnt"), "###0.000").ToString, NumbDecimalSep, ".", 1, -1, vbTextCompare) '45-50
                            Else
                                MengeText = Format(drscheck("Qnt"), "###0.000").ToString '45-50
                            End If
                        End If
                        AnzString += MengeText & "=" & New String(Chr(32), 37 - MengeText.Length) '44-50
                        'Blattnummern 51-55
                        If lastPosItem = "" Or lastPosItem.Trim = ZeilenText.Trim Then
                            AnzString += GAEB_BlattNr(0)
                        Else
                            AnzString += GAEB_BlattNr(expSprung)
                        End If
                        lastPosItem = ZeilenText.Trim
                        AnzString += New String(Chr(32), 5) '51-55
                        If nExtend Then
                            AnzString += ZeilenText
                            AnzString += New String(Chr(32), 40)
                        End If
                        sw.Write(AnzString & vbNewLine)
                        AnzPos = AnzPos + 1
                    Next
                End If
            End If
        Next
        If nExtend Then
            ' The extended layout ends with an "S9" trailer of 30 spaces.
            sw.Write("S9" & New String(Chr(32), 30) & vbNewLine)
        End If
        sw.Close()
        sw.Dispose()
        ' When expZeile ends above 9999 the result becomes -1. Since -1 is not positive, the next
        ' line then deletes the file.
        If expZeile > 9999 Then
            AnzPos = -1
        End If
        ' An export that wrote no quantity record leaves no file, even if a header or info lines
        ' were written.
        If AnzPos <= 0 AndAlso IO.File.Exists(nFile) Then IO.File.Delete(nFile)
        Return AnzPos
eFehler:
        ' The writer is closed and the unfinished file removed. 0 reports that nothing was
        ' exported.
        If sw IsNot Nothing Then sw.Close()
        If IO.File.Exists(nFile) Then IO.File.Delete(nFile)
        Return 0
    End Function

End Class
