' Writes a fixed-width quantity file in the 12-digit DA layout: a "00" header, a "1201" title
' record, zero or more "1220" records per item row of dt, and a closing "99" record. Items are
' read from dt in ID order. Depending on L102, each item yields either one record with its own
' quantity or one record per matching detail row. Each detail record can be preceded by "*" text
' lines built from the checked boxes from L103 onward. Every record advances the form-level
' counter expIndex, so the index field depends on the order in which records are written, and the
' file is deleted when the returned count is zero or less.
Imports System.Math
Imports System.IO
Imports System.IO.StreamWriter
Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

#Region "EXPORT FUNKTIONEN"

    ''' <summary>
    ''' nFile is opened for overwrite (append False) with Encoding.Default. The result is the number
    ''' of quantity records written, -1 when expZeile ends above 9999, and 0 after a runtime error.
    ''' </summary>
    Private Function Exp_DA12(ByVal nFile As String) As Integer
        'Generierung Datei DA Standard 12-stellig (nach ÖNORM) 
        Dim index As Integer
        ' Assigning to the function name sets the return value, and the later "Exp_DA12 += 1"
        ' steps count up from here.
        Exp_DA12 = 0
        ' From here a runtime error ends the export at eFehler below.
        On Error GoTo eFehler

        ' index counts processed item rows and feeds only the progress display.
        index = 0
        Dim strg As String = ""
        Dim s As String = ""
        Dim s4 As String = ""
        Dim s1 As String = ""

        Dim txtZeile1 As String = ""
        Dim txtZeile2 As String = ""
        Dim s3 As Array

        ' expIndex restarts at 0 for each export, so the first record written gets index 000001.
        expIndex = 0
        expZeile = 0
        ' expZeile starts at the T100 value minus one, so 1 gives 0; it is compared with 9999
        ' after all records are written.
        If IsNumeric(T100.Value) Then expZeile = (CInt(T100.Value) - 1)

        ' expSprung is the index jump used when the Ordnungszahl changes; it stays 10 when T101 is
        ' not numeric.
        expSprung = 10
        If IsNumeric(T101.Value) Then expSprung = CInt(T101.Value)
        expBuchstabe = Asc("A")
        FillEmptyTitle = ""
        ' Only the first character of FillTitle is used, and only when L118 is both visible and
        ' checked; otherwise FillEmptyTitle stays empty and the space replacement below is
        ' skipped.
        If Not FillTitle = "" AndAlso L118.Visible AndAlso L118.Checked Then FillEmptyTitle = Strings.Left(FillTitle, 1)

        ' Info.Tag keeps the base caption so the progress text can be rebuilt from it for every
        ' item.
        Info.Tag = LanguageAttribute(79).ToString
        Info.Text = Info.Tag.ToString & " ..."
        Info.Refresh()

        'Initialisierung
        Dim writer As New StreamWriter(nFile, False, System.Text.Encoding.Default)
        '   Artikel Bezeichnungszeile(n)
        s4 = AVAattribute(29) : s4 = Replace(s4, ".", "", 1, -1, CompareMethod.Text) : s4 = Replace(s4, "_", "", 1, -1, CompareMethod.Text)
        ' Every space in the cleaned title becomes the fill character, so "Los 1" with fill "-"
        ' gives "Los-1"; dots and underscores were already removed.
        If Not FillEmptyTitle = "" Then s4 = Replace(s4, " ", FillEmptyTitle, 1, -1, CompareMethod.Text)

        '*	Kopfteil   -------------------------------------------------------------------------------------------------------------------------------------------------
        s1 = Strings.Left(ProjectCode, 63)
        ' The header is 86 characters: "00", 9 spaces, "23.004", 6 spaces and the project code cut
        ' or padded to exactly 63 characters.
        writer.Write("00" & New String(" ", 9) & "23.004" & New String(" ", 6) & s1 & New String(" ", 63 - s1.Length) & vbCrLf)
        ' The title is not cut to 14 characters. A longer one makes the padding count negative,
        ' which ends the export at eFehler.
        writer.Write("1201" & New String(" ", 14) & New String(" ", 14) & "  N" & s4 & New String(" ", 14 - s4.Length) & vbCrLf)

        Dim r As DataRow = Nothing
        Dim rows() As DataRow = Nothing
        Dim rDetail As DataRow = Nothing
        Dim rows0() As DataRow = Nothing

        ' Only rows whose Type is 'Item' are exported, in ascending ID order, so the index numbers
        ' follow that order.
        rows = dt.Select("[Type] = 'Item'", "[ID] ASC")
        For Each r In rows
            index += 1
            ' CInt rounds the percentage to even, so item 3 of 8 gives 37.5 and is shown as 38.
            Info.Text = Info.Tag.ToString & " (" & CInt(index / rows.Count * 100) & "%)"
            Info.Refresh()
            ' With L102 checked, each item writes at most one record, holding its own quantity and
            ' the T102 text as name; without it, zero quantities and detail rows are handled in
            ' the Else branch.
            If L102.Checked Then
                ' Zero-quantity items are written only when L115 is checked.
                If r.Item("Qnt") <> 0 OrElse (r.Item("Qnt") = 0 AndAlso L115.Checked) Then
                    ' The GAEB_PosString result is the Ordnungszahl for all records of this item
                    ' and is also compared, trimmed, with the previous record's value to choose
                    ' the index step.
                    txtZeile1 = GAEB_PosString(r.Item("Code").ToString.Trim, 14)
                    strg = "12"
                    strg &= "20"                                                'digit1,2, Satzart
                    strg &= txtZeile1                                           'digit 3-14 Ordnungszahl
                    strg &= " "                                                 'digit 15 Satzkennzeichen
                    s4 = Strings.Left(T102.Text, 12)                            'digit 16-27 Name Varianten-Menge
                    s4 &= New String(" ", 12 - s4.Length)
                    strg &= s4
                    strg &= " "                                                 'digit 28 Satzkennzeichen
                    strg &= New String(" ", 12)                                 'digit 29-40 Bemerkung Preisstelle
                    strg &= "091"                                               'digit 41-43 Leistungsnachweistexte
                    ' A zero item quantity is written as the bare "0" without decimals.
                    If r.Item("Qnt") = 0 Then
                        s = "0"
                    Else
                        If L116.Checked Then
                            ' With L116 checked, the local decimal separator is swapped for a
                            ' point, so "12,500" becomes "12.500"; the "###0.000" pattern gives
                            ' three decimals and no thousands separator.
                            s = Replace(Format(r.Item("Qnt"), "###0.000").ToString, NumbDecimalSep, ".", 1, -1, CompareMethod.Text)
                        Else
                            s = Format(r.Item("Qnt"), "###0.000").ToString
                        End If
                    End If
                    ' The quantity is followed by "=" and then 12 minus its length in spaces, so
                    ' "12.500" takes 6+1+6 = 13 characters.
                    strg &= s & "=" & New String(" ", 12 - s.Length)            'digit 44-55 Vorkommastellen
                    strg &= New String(" ", 13)                                 'digit 56-68 Nachkommastellen 
                    strg &= New String(" ", 13)                                 'digit 69-81 Rechenwert1 (Zwischenergebnis1)
                    strg &= New String(" ", 13)                                 'digit 82-94 Rechenwert2 (Zwischenergebnis2)
                    strg &= New String(" ", 13)                                 'digit 95-107 Rechenwert3 (Zwischenergebnis3)
                    ' The result field right-aligns the same text in 16 characters, as 10 spaces
                    ' followed by "12.500".
                    strg &= New String(" ", 16 - s.Length) & s                  'digit 108-123 Ergebnis
                    strg &= New String(" ", 36)                                 'digit 124-159 ÖNORM-Kennzeichnung
                    strg &= New String(" ", 3)                                  'digit 160-162 indexzeichen
                    ' The first record, and each further record with the same Ordnungszahl, adds
                    ' 1, while a new Ordnungszahl adds expSprung; with expSprung 10, the codes A,
                    ' A, B give 000001, 000002, 000012.
                    If txtZeile2 = "" Or txtZeile2.Trim = txtZeile1.Trim Then
                        expIndex += 1
                    Else
                        expIndex += expSprung
                    End If
                    ' The trimmed Ordnungszahl is kept for the next comparison, and it carries
                    ' across items and across text, detail and quantity records.
                    txtZeile2 = txtZeile1.Trim
                    ' "000000" pads to at least six digits, and a value above 999999 makes the
                    ' field wider.
                    strg &= Format(expIndex, "000000")                          'digit 163-168 indexzahl
                    ' Each item and detail record ends in "0" after the index.
                    strg &= "0"
                    writer.Write(strg & vbCrLf)
                    Exp_DA12 += 1

                End If
            Else
                ' Without L102, a zero-quantity item writes one record with a blank name and "0"
                ' when L115 is checked; items with a quantity are expanded into their detail rows
                ' instead.
                If r.Item("Qnt") = 0 AndAlso L115.Checked Then
                    txtZeile1 = GAEB_PosString(r.Item("Code").ToString.Trim, 14)
                    strg = "12"
                    strg &= "20"                                                'digit1,2, Satzart
                    strg &= txtZeile1                                           'digit 3-14 Ordnungszahl
                    strg &= " "                                                 'digit 15 Satzkennzeichen
                    strg &= New String(" ", 12)                                 'digit 16-27 Name Varianten-Menge
                    strg &= " "                                                 'digit 28 Satzkennzeichen
                    strg &= New String(" ", 12)                                 'digit 29-40 Bemerkung Preisstelle
                    strg &= "091"                                               'digit 41-43 Leistungsnachweistexte
                    s = "0"
                    strg &= s & "=" & New String(" ", 12 - s.Length)            'digit 44-55 Vorkommastellen
                    strg &= New String(" ", 13)                                 'digit 56-68 Nachkommastellen 
                    strg &= New String(" ", 13)                                 'digit 69-81 Rechenwert1 (Zwischenergebnis1)
                    strg &= New String(" ", 13)                                 'digit 82-94 Rechenwert2 (Zwischenergebnis2)
                    strg &= New String(" ", 13)                                 'digit 95-107 Rechenwert3 (Zwischenergebnis3)
                    strg &= New String(" ", 16 - s.Length) & s                  'digit 108-123 Ergebnis
                    strg &= New String(" ", 36)                                 'digit 124-159 ÖNORM-Kennzeichnung
                    strg &= New String(" ", 3)                                  'digit 160-162 indexzeichen
                    If txtZeile2 = "" Or txtZeile2.Trim = txtZeile1.Trim Then
                        expIndex += 1
                    Else
                        expIndex += expSprung
                    End If
                    txtZeile2 = txtZeile1.Trim
                    strg &= Format(expIndex, "000000")                          'digit 163-168 indexzahl
                    strg &= "0"
                    writer.Write(strg & vbCrLf)
                    Exp_DA12 += 1
                ElseIf r.Item("Qnt") <> 0 Then

                    'RECHENEINHEIT
                    '-------------------
                    If L112.Checked Then
                        ' Detail rows are those whose ItemGID equals this item's ObjGID; L112
                        ' selects Structure 4 rows, otherwise Structure 3 rows are used.
                        rows0 = dt.Select("[ItemGID] = '" & r.Item("ObjGID") & "' and Structure=4")
                    Else
                        rows0 = dt.Select("[ItemGID] = '" & r.Item("ObjGID") & "' and Structure=3")
                    End If
                    ' All detail and text records of this item share the item's Ordnungszahl, so
                    ' within the item the index rises by 1 per record.
                    txtZeile1 = GAEB_PosString(r.Item("Code").ToString.Trim, 14)
                    For Each rDetail In rows0
                        'RECHENEINHEITSuche
                        For f = 103 To expFieldMax + 100
                            Dim myCB As CheckBox = TryCast(pan_GAEB.Controls("L" & f), CheckBox)
                            If myCB.Checked AndAlso myCB.Enabled AndAlso Not expFields(f - 100).Trim = "" Then
                                'T01 Feld
                                Dim myTB As TextBox = TryCast(pan_GAEB.Controls("T" & f), TextBox)
                                ' f = 103 always takes the project code and f = 104 the project
                                ' title, while every other f takes the named column of the detail
                                ' row; a non-blank text box is put in front as a prefix.
                                If myTB.Text.Trim = "" Then
                                    If f = 103 Then
                                        s3 = GAEB_InfoZeile(ProjectCode, 70, f)
                                    ElseIf f = 104 Then
                                        s3 = GAEB_InfoZeile(ProjectTitle, 70, f)
                                    Else
                                        s3 = GAEB_InfoZeile(rDetail.Item(expFields(f - 100)).ToString, 70, f)
                                    End If
                                Else
                                    If f = 103 Then
                                        s3 = GAEB_InfoZeile(myTB.Text & ProjectCode, 70, f)
                                    ElseIf f = 104 Then
                                        s3 = GAEB_InfoZeile(myTB.Text & ProjectTitle, 70, f)
                                    Else
                                        s3 = GAEB_InfoZeile(myTB.Text & rDetail.Item(expFields(f - 100)).ToString, 70, f)
                                    End If
                                End If

                                ' Only elements 1 to UBound of the returned array are written and
                                ' element 0 never is, so an array with UBound 0 produces no text
                                ' line.
                                If UBound(s3) > 0 Then
                                    ' *HP2	32	1	Folgezeile - Informationsbaustein Position
                                    For fz = 1 To UBound(s3)
                                        strg = "12"
                                        strg &= "20"                                                                'digit1,2, Satzart
                                        strg &= txtZeile1                                                           'digit 3-14 Ordnungszahl
                                        ' "*" marks a text continuation record whose 70-character
                                        ' text slot takes the place of the name and quantity
                                        ' fields; these records advance expIndex but not the
                                        ' returned count.
                                        strg &= "*"                                                                 'digit 15 Satzkennzeichen
                                        strg &= s3(fz).ToString & New String(" ", 70 - s3(fz).ToString.Length)     'Langtext bzw. Kurztext
                                        strg &= New String(" ", 39)                                                 'Reserve
                                        strg &= New String(" ", 36)                                                 'ÖNORM-Kennzeichnung
                                        strg &= New String(" ", 3)                                                  'indexzeichen
                                        If txtZeile2 = "" Or txtZeile2.Trim = txtZeile1.Trim Then
                                            expIndex += 1
                                        Else
                                            expIndex += expSprung
                                        End If
                                        txtZeile2 = txtZeile1.Trim
                                        strg &= Format(expIndex, "000000")                                          'indexzahl
                                        strg &= "0"
                                        writer.Write(strg & vbCrLf)
                                    Next
                                End If

                            End If
                        Next

                        'HP11
                        strg = "12"
                        strg &= "20"                                            'digit1,2, Satzart
                        strg &= txtZeile1                                       'digit 3-14 Ordnungszahl
                        strg &= " "                                             'digit 15 Satzkennzeichen
                        ' L111 and L114 both take the first 12 characters of the detail row's
                        ' expFields(0) column as name, and with neither checked the name is blank.
                        If L111.Checked Then
                            s4 = Strings.Left(rDetail.Item(expFields(0)).ToString, 12)   'digit 16-27 Name Varianten-Menge
                            s4 &= New String(" ", 12 - s4.Length)
                            strg &= s4
                        ElseIf L114.Checked Then
                            s4 = Strings.Left(rDetail.Item(expFields(0)).ToString, 12)   'digit 16-27 Name Varianten-Menge
                            s4 &= New String(" ", 12 - s4.Length)
                            strg &= s4
                        Else
                            strg &= New String(" ", 12)                         'digit 16-27 Name Varianten-Menge
                        End If
                        strg &= " "                                             'digit 28 Satzkennzeichen
                        strg &= New String(" ", 12)                             'digit 29-40 Bemerkung Preisstelle
                        strg &= "091"                                           'digit 41-43 Leistungsnachweistexte
                        ' Unlike items, a detail row with zero quantity is still written, and as
                        ' "0.000" (or its local form) rather than the bare "0".
                        If L116.Checked Then
                            s = Replace(Format(rDetail.Item("Qnt"), "###0.000").ToString, NumbDecimalSep, ".", 1, -1, CompareMethod.Text)
                        Else
                            s = Format(rDetail.Item("Qnt"), "###0.000").ToString
                        End If
                        strg &= s & "=" & New String(" ", 12 - s.Length)        'digit 44-55 Vorkommastellen
                        strg &= New String(" ", 13)                             'digit 56-68 Nachkommastellen 
                        strg &= New String(" ", 13)                             'digit 69-81 Rechenwert1 (Zwischenergebnis1)
                        strg &= New String(" ", 13)                             'digit 82-94 Rechenwert2 (Zwischenergebnis2)
                        strg &= New String(" ", 13)                             'digit 95-107 Rechenwert3 (Zwischenergebnis3)
                        strg &= New String(" ", 16 - s.Length) & s              'digit 108-123 Ergebnis
                        strg &= New String(" ", 36)                             'digit 124-159 ÖNORM-Kennzeichnung
                        strg &= New String(" ", 3)                              'digit 160-162 indexzeichen
                        If txtZeile2 = "" Or txtZeile2.Trim = txtZeile1.Trim Then
                            expIndex += 1
                        Else
                            expIndex += expSprung
                        End If
                        txtZeile2 = txtZeile1.Trim
                        strg &= Format(expIndex, "000000")                      'digit 163-168 indexzahl
                        strg &= "0"
                        writer.Write(strg & vbCrLf)
                        Exp_DA12 += 1
                    Next
                End If
            End If
        Next

        '*	Endsatz  
        writer.Write("99" & vbCrLf)
        ' The writer is closed before the result check so that the file can be deleted afterwards.
        writer.Close()
        writer.Dispose()

        'max seiten erreicht ('10000) -1=fehler
        If expZeile > 9999 Then Exp_DA12 = -1
        ' A result of -1 or 0 removes the file, so only an export with at least one quantity
        ' record and no overflow leaves a file behind.
        If Exp_DA12 <= 0 AndAlso System.IO.File.Exists(nFile) Then System.IO.File.Delete(nFile)
        ' Exit Function keeps the normal path from running into the error handler below.
        Exit Function
eFehler:
        ' The writer is closed and the unfinished file removed. 0 reports that nothing was
        ' exported.
        If writer IsNot Nothing Then writer.Close()
        If System.IO.File.Exists(nFile) Then System.IO.File.Delete(nFile)
        Exp_DA12 = 0
    End Function

#End Region

End Class
