' Lays out the export dialog entirely in code when it loads. It sets captions from
' LanguageAttribute and asks CheckExportType which format buttons to show. It then chains the
' visible buttons left to right, stacks the labels and text boxes in pan_GAEB, and sizes pan_ONORM
' and pan_EXCEL to the same bounds. It counts rows of dt for the info panel, sizes and centres the
' form, and reopens the last used tab through tabClick. ReadInfos stays True until after tabClick,
' and closing is refused while Blender is visible.
Option Explicit On
Imports syrora.AVA
Imports syrora.ValvoZaCompare.Tblform


Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Almost every position below is derived from a control placed earlier, so moving a block
    ''' changes the layout of everything after it.
    ''' </summary>
    Private Sub GAEB_export_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '//========================================================================================================+
        '// ValvoZa I/O: Anzeige der Form und erstellen von xml d83 - Startposition ermitteln                          +
        '//========================================================================================================+

        ReadInfos = True                                                    ' Startwerte nicht in DataGrid eintragen


        '//----( Init-Statements, werden bei jedem Form-Aufruf ausgelöst )----------------------------------------------------------+
        Dim myTab$
        Dim xV As Integer, yV As Integer                                     ' x und y-Werte für Positionierung der Frame innerhalb des UserForms
        Dim LR As Integer
        Dim arr() As DataRow

        ' yV serves as the uniform 10-pixel margin throughout; xV is the running left edge for the
        ' row of format buttons.
        xV = 0
        yV = 10

        ' The separator is needed before the captions, because L117 substitutes it into its text.
        NumbDecimalSep = GetDecimalChar(True)                               ' Deklarieren ob , oder . als decimalsep

        ' Headline des Datagrids
        expFields(0) = "Comments"
        expFields(1) = ""
        expFields(2) = ""
        expFields(3) = ""
        expFields(4) = ""
        expFields(5) = "Drawing"
        expFields(6) = "Sheet"
        expFields(7) = "Description"
        expFields(8) = "Category"
        expFields(9) = "Expression"
        expFields(10) = "Comments"
        expFields(11) = ""
        expFields(12) = ""
        expFields(13) = "Label"

        ' Beschriftungen der Anzeigeelemente
        Me.Text = LanguageAttribute(43).ToString & " " & AVAattribute(90).ToString.Replace("ONORM", "ÖNORM")
        B_Save.Text = LanguageAttribute(62).ToString
        B_Cancel.Text = LanguageAttribute(63).ToString
        B_ErrorList.Text = LanguageAttribute(122).ToString

        L100.Text = LanguageAttribute(49).ToString
        L101.Text = LanguageAttribute(108).ToString
        L102.Text = LanguageAttribute(50).ToString
        L103.Text = LanguageAttribute(51).ToString
        L104.Text = LanguageAttribute(52).ToString
        L105.Text = LanguageAttribute(53).ToString
        L106.Text = LanguageAttribute(54).ToString
        L107.Text = LanguageAttribute(55).ToString
        L108.Text = LanguageAttribute(107).ToString
        L109.Text = LanguageAttribute(56).ToString
        L110.Text = LanguageAttribute(57).ToString
        L111.Text = LanguageAttribute(58).ToString
        L112.Text = LanguageAttribute(108).ToString
        ' The X labels copy the L captions so that the error case at the end can swap one set for
        ' the other without any visible change of text.
        X112.Text = L112.Text
        L113.Text = LanguageAttribute(109).ToString
        X113.Text = L113.Text
        L114.Text = LanguageAttribute(110).ToString
        X114.Text = L114.Text
        L115.Text = LanguageAttribute(59).ToString
        ' The same language text is filled once with "." and once with the local separator; when
        ' the two results match, L117 would only repeat L116 and is hidden.
        L116.Text = LanguageAttribute(60).ToString.Replace("%1%", ".")
        L117.Text = LanguageAttribute(60).ToString.Replace("%1%", NumbDecimalSep)
        L118.Text = LanguageAttribute(61).ToString
        If L116.Text = L117.Text Then L117.Visible = False                  ' zb AUT ist nur eine sprache - deutsch

        L200.Text = LanguageAttribute(103).ToString
        tab_ONLV.Text = LanguageAttribute(104).ToString

        L300.Text = LanguageAttribute(48).ToString
        ' "####" in the language texts marks a line break; it is replaced case-insensitively from
        ' position 1 with no limit on the count, and the two texts are joined by blank lines.
        L301.Text = Replace(LanguageAttribute(112).ToString, "####", vbCrLf, 1, -1, CompareMethod.Text) & vbCrLf & vbCrLf & vbCrLf & Replace(LanguageAttribute(114).ToString, "####", vbCrLf, 1, -1, CompareMethod.Text)

        '//----( Einblendung der Systemkomponenten entfernen )------------------------------------------------------------------------+
        CheckExportType()                                                               ' Welche Buttons müssen angezeigt werden - wo steht AVA-Datei
        ' The dialog aborts only when RootTextLongXML is non-empty and none of the five format
        ' flags set by CheckExportType is True. An empty RootTextLongXML passes even with every
        ' flag False. Exit Sub keeps the remaining layout code from running on a closing form.
        If Not (RootTextLongXML = "" OrElse
            tabDA11 OrElse
            tabDA11s OrElse
            tabDA12 OrElse
            tabX31 OrElse
            tabONLV) Then
            MsgBox(LanguageAttribute(64).ToString.Replace("%1%", AVAattribute(29).ToString), MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: " & LanguageAttribute(65))
            Me.Close()
            Exit Sub
        End If

        '//----( Positionierung der Buttons )-----------------------------------------------------------------------+
        xV = yV + tab_00.Height - 1

        ' xV is not advanced past tab_00, so the first visible format button takes the same left
        ' edge and lies over it.
        tab_00.SendToBack()

        ' Buttons anordnen
        tab_00.Visible = True
        ' With a tab_00 height of 30, both tab_00.Left and the first button's Left become 10 + 30
        ' - 1 = 39.
        tab_00.Top = yV
        tab_00.Left = xV

        ' Each format button is placed at the running xV, but only a visible one advances it, by
        ' its width minus 1. Neighbouring borders therefore overlap by one pixel, and hidden
        ' buttons leave no gap. Example: a left edge of 39 and a width of 80 put the next button
        ' at 118.
        tab_DA11.Visible = tabDA11
        tab_DA11.Top = yV
        tab_DA11.Left = xV
        If tab_DA11.Visible Then
            xV = tab_DA11.Left + tab_DA11.Width - 1
        End If

        tab_DA11s.Visible = tabDA11s
        tab_DA11s.Top = yV
        tab_DA11s.Left = xV
        If tab_DA11s.Visible Then
            xV = tab_DA11s.Left + tab_DA11s.Width - 1
        End If

        tab_DA12.Visible = tabDA12
        tab_DA12.Top = yV
        tab_DA12.Left = xV
        If tab_DA12.Visible Then
            xV = tab_DA12.Left + tab_DA12.Width - 1
        End If

        tab_X31.Visible = tabX31
        tab_X31.Top = yV
        tab_X31.Left = xV
        If tab_X31.Visible Then
            xV = tab_X31.Left + tab_X31.Width - 1
        End If

        tab_ONLV.Visible = tabONLV
        tab_ONLV.Top = yV
        tab_ONLV.Left = xV
        If tab_ONLV.Visible Then
            xV = tab_ONLV.Left + tab_ONLV.Width - 1
        End If

        ' tab_Excel is always made visible, so this button always advances xV.
        tab_Excel.Visible = True
        tab_Excel.Top = yV
        tab_Excel.Left = xV
        If tab_Excel.Visible Then
            xV = tab_Excel.Left + tab_Excel.Width - 1
        End If


        '//----( Panel pan_GAEB neu positionieren )------------------------------------------------------------------------+
        pan_GAEB.Left = yV
        pan_GAEB.Top = tab_00.Top + tab_00.Height - 1                        ' Set Top position relative to ämter
        ' pan_GAEB hangs one pixel into the bottom edge of tab_00 so the borders merge.
        pan_GAEB.BringToFront()


        '//----( Panelobjekte positionieren )------------------------------------------------------------------------+
        L100.Top = yV
        L100.Left = yV + L102.Height - 1

        ' Each label's top is the previous label's top plus the height of the text box in that row
        ' minus 1, so labels follow the same row pitch as the T boxes placed below.
        L101.Top = L100.Top + T100.Height - 1
        L101.Left = L100.Left

        L102.Top = L101.Top + T101.Height - 1
        L102.Left = yV

        L103.Top = L102.Top + T102.Height - 1
        L103.Left = yV

        L104.Top = L103.Top + T103.Height - 1
        L104.Left = yV

        L105.Top = L104.Top + T104.Height - 1
        L105.Left = yV

        L106.Top = L105.Top + T105.Height - 1
        L106.Left = yV

        L107.Top = L106.Top + T106.Height - 1
        L107.Left = yV

        L108.Top = L107.Top + T107.Height - 1
        L108.Left = yV

        L109.Top = L108.Top + T108.Height - 1
        L109.Left = yV

        L110.Top = L109.Top + T109.Height - 1
        L110.Left = yV

        L111.Top = L110.Top + T110.Height - 1
        L111.Left = yV

        ' From this row on, every step uses T110.Height as the pitch.
        L112.Top = L111.Top + T110.Height - 1
        L112.Left = yV
        ' Each X label sits exactly on its L label; only visibility decides which one is seen.
        X112.Top = L112.Top
        X112.Left = L112.Left

        L113.Top = L112.Top + T110.Height - 1
        L113.Left = yV
        X113.Top = L113.Top
        X113.Left = L113.Left

        L114.Top = L113.Top + T110.Height - 1
        L114.Left = yV
        X114.Top = L114.Top
        X114.Left = L114.Left

        L115.Top = L114.Top + T110.Height - 1
        L115.Left = yV

        L116.Top = L115.Top + T110.Height - 1
        L116.Left = yV

        L117.Top = L116.Top + T110.Height - 1
        L117.Left = yV

        L118.Top = L117.Top + T110.Height - 1
        L118.Left = yV

        L118.Visible = True

        ' Text boxes are right-aligned in a 100-pixel column: Left = panel width - 100 - margin,
        ' and Width = panel width - Left - margin, which also gives 100. Example: a panel width of
        ' 400 gives Left 290 and Width 100.
        T100.Left = pan_GAEB.Width - 100 - yV
        T100.Width = pan_GAEB.Width - T100.Left - yV
        ' T100 is centred vertically on L100. A box 20 high beside a label 14 high moves up by 3.
        T100.Top = L100.Top - CInt((T100.Height - L100.Height) / 2)
        T100.Visible = True

        T101.Left = pan_GAEB.Width - 100 - yV
        T101.Width = pan_GAEB.Width - T101.Left - yV
        ' The following boxes chain off the box above, not off their label, so each row overlaps
        ' the previous one by one pixel.
        T101.Top = T100.Top + T100.Height - 1
        T101.Visible = True

        T102.Left = pan_GAEB.Width - 100 - yV
        T102.Width = pan_GAEB.Width - T102.Left - yV
        T102.Top = T101.Top + T101.Height - 1
        T102.Visible = True

        T103.Left = pan_GAEB.Width - 100 - yV
        T103.Width = pan_GAEB.Width - T103.Left - yV
        T103.Top = T102.Top + T102.Height - 1
        T103.Visible = True

        T104.Left = pan_GAEB.Width - 100 - yV
        T104.Width = pan_GAEB.Width - T104.Left - yV
        T104.Top = T103.Top + T103.Height - 1
        T104.Visible = True

        T105.Left = pan_GAEB.Width - 100 - yV
        T105.Width = pan_GAEB.Width - T105.Left - yV
        T105.Top = T104.Top + T104.Height - 1
        T105.Visible = True

        T106.Left = pan_GAEB.Width - 100 - yV
        T106.Width = pan_GAEB.Width - T106.Left - yV
        T106.Top = T105.Top + T105.Height - 1
        T106.Visible = True

        T107.Left = pan_GAEB.Width - 100 - yV
        T107.Width = pan_GAEB.Width - T107.Left - yV
        T107.Top = T106.Top + T106.Height - 1
        T107.Visible = True

        T108.Left = pan_GAEB.Width - 100 - yV
        T108.Width = pan_GAEB.Width - T108.Left - yV
        T108.Top = T107.Top + T107.Height - 1
        T108.Visible = True

        T109.Left = pan_GAEB.Width - 100 - yV
        T109.Width = pan_GAEB.Width - T109.Left - yV
        T109.Top = T108.Top + T108.Height - 1
        T109.Visible = True

        T110.Left = pan_GAEB.Width - 100 - yV
        T110.Width = pan_GAEB.Width - T110.Left - yV
        T110.Top = T109.Top + T109.Height - 1
        T110.Visible = True

        T113.Left = pan_GAEB.Width - 100 - yV
        T113.Width = pan_GAEB.Width - T113.Left - yV
        ' T113 reuses the vertical offset between T102 and L102, so it lines up beside L113 the
        ' same way.
        T113.Top = L113.Top + T102.Top - L102.Top
        T113.Visible = True

        ' The panel ends one margin below the last label row.
        pan_GAEB.Height = L118.Top + L118.Height + yV                       ' TabPage setzen

        '//----( Positionierung der Tabs - Defaultvalues nach (GAEB))----------------------------------------------------------------------+
        pan_ONORM.Left = pan_GAEB.Left
        ' pan_ONORM and pan_EXCEL take pan_GAEB's exact bounds so every page occupies the same
        ' area. After these calls pan_EXCEL is the topmost of the three because its BringToFront
        ' runs last.
        pan_ONORM.Top = pan_GAEB.Top
        pan_ONORM.Height = pan_GAEB.Height
        pan_ONORM.Width = pan_GAEB.Width
        pan_ONORM.BringToFront()

        L200.Top = yV
        L200.Left = yV
        ' L200 fills pan_ONORM minus one margin on every side.
        L200.Width = pan_ONORM.Width - yV - yV
        L200.Height = pan_ONORM.Height - yV - yV

        '//----( Positionierung der Tabs - Defaultvalues nach (GAEB))----------------------------------------------------------------------
        pan_EXCEL.Left = pan_GAEB.Left                              ' Set Left position relative to ämter
        pan_EXCEL.Top = pan_GAEB.Top                                ' Set Top position relative to ämter
        pan_EXCEL.Height = pan_GAEB.Height
        pan_EXCEL.Width = pan_GAEB.Width
        pan_EXCEL.BringToFront()

        VorlagenPfad.Left = yV
        ' The template path field is anchored to the bottom of pan_EXCEL, and the controls above
        ' are sized upward from it.
        VorlagenPfad.Top = pan_EXCEL.Height - yV - VorlagenPfad.Height
        ' The template path is LG_Data with a fixed subfolder name appended.
        VorlagenPfad.Text = LG_Data & "\PelneLio"

        L300.Top = yV                                                ' erst als absoluter top
        L300.Left = yV                                               ' erst als absoluter Left

        ' L302 sits one margin above the path field, and L301 stretches to fill the space between
        ' L300 and L302.
        L302.Top = VorlagenPfad.Top - yV - L302.Height
        L302.Left = yV

        L301.Top = L300.Top + L300.Height + yV
        L301.Left = yV
        L301.Width = pan_EXCEL.Width - yV - yV
        L301.Height = L302.Top - yV - L301.Top

        ' VorlagenHG starts at L301's top and reaches down to the path field; Vorlagen is inset by
        ' one pixel on every side, which leaves a one-pixel frame.
        VorlagenHG.Top = L301.Top
        VorlagenHG.Left = yV
        VorlagenHG.Width = pan_EXCEL.Width - yV - yV
        VorlagenHG.Height = VorlagenPfad.Top - yV - VorlagenHG.Top

        Vorlagen.Left = 1
        Vorlagen.Top = 1
        Vorlagen.Height = VorlagenHG.Height - 2
        Vorlagen.Width = VorlagenHG.Width - 2

        '//----( Positionierung der panel-information )------------------------------------------------------------------------+
        ' Info-Panel positionieren
        PanelInfo.Top = pan_GAEB.Top + pan_GAEB.Height - 1         ' -1 checken mit Rahmen
        PanelInfo.Left = pan_GAEB.Left
        PanelInfo.Width = pan_GAEB.Width
        ' The base height holds two margins plus one row per count label.
        PanelInfo.Height = yV + yV + Label1.Height + Label2.Height + Label3.Height

        If ErrorLabelQuantityList.Count > 0 Then
            ' When there are quantity errors, two more Label3 heights are reserved; Label4 is
            ' given exactly that height further down.
            PanelInfo.Height = PanelInfo.Height + Label3.Height + Label3.Height
        End If


        ' Info-Tab - Anzahl OZs ermitteln
        Erase arr
        ' dt.Select returns the matching rows. Structure 3 rows are counted once, and Structure 4
        ' rows are split by whether Label is non-empty or empty.
        arr = dt.Select("[Structure] = 3 ")
        ' "#,##0" adds digit grouping, so 1234 becomes "1,234" with a comma group separator. Tag
        ' keeps the raw count for choosing the wording below.
        Label1.Text = Format(arr.Count, "#,##0")
        Label1.Tag = arr.Count

        ' Info-Tab - Anzahl TS mit LV ermitteln
        arr = dt.Select("[Structure] = 4 and Label <> ''")
        Label2.Text = Format(arr.Count, "#,##0")
        Label2.Tag = arr.Count

        ' Info-Tab - Anzahl AP ermitteln
        arr = dt.Select("[Structure] = 4 and Label = ''")
        Label3.Text = Format(arr.Count, "#,##0")
        Label3.Tag = arr.Count


        ' The Info boxes take the widest of the three labels, measured while the labels still hold
        ' the number text, so the numbers form one column.
        LR = Label1.Width                                                                               ' Breite fuer  Panel ermitteln
        If Label2.Width > LR Then LR = Label2.Width
        If Label3.Width > LR Then LR = Label3.Width
        Info1.Width = LR                                                                                ' Breite des Info-Panel 1-3
        Info1.Height = Label1.Height
        Info1.Left = yV                                                                                 ' in Gaeb - Dialog
        Info1.Top = yV
        Info2.Width = LR
        Info2.Height = Label2.Height
        Info2.Left = yV
        Info2.Top = Info1.Top + Info1.Height
        Info3.Width = LR
        Info3.Height = Label2.Height
        Info3.Left = yV
        Info3.Top = Info2.Top + Info2.Height
        Label1.Top = Info1.Top                                                                          ' Positionieren der (aktuell unsichtberen Label 1-3)
        Label1.Left = Info1.Left + Info1.Width + 2                                                      ' damit beim einblenden nur der Text eingetragen wird
        Label2.Top = Info2.Top
        Label2.Left = Info2.Left + Info2.Width + 2
        Label3.Top = Info3.Top
        Label3.Left = Info3.Left + Info3.Width + 2
        ' The numbers move into the Info boxes. Each label's text is then replaced with wording
        ' chosen by its count: exactly 1 selects one language entry, and any other count,
        ' including 0, selects the next one.
        Info1.Text = Label1.Text
        Info2.Text = Label2.Text
        Info3.Text = Label3.Text

        If CInt(Label1.Tag) = 1 Then Label1.Text = LanguageAttribute(115).ToString Else Label1.Text = LanguageAttribute(116).ToString
        If CInt(Label2.Tag) = 1 Then Label2.Text = LanguageAttribute(117).ToString Else Label2.Text = LanguageAttribute(118).ToString
        If CInt(Label3.Tag) = 1 Then Label3.Text = LanguageAttribute(119).ToString Else Label3.Text = LanguageAttribute(120).ToString

        '//----( Positionierung der Buttons )-----------------------------------------------------------------------+
        B_Cancel.Top = PanelInfo.Top + PanelInfo.Height + yV
        B_Cancel.Left = yV + pan_GAEB.Width - B_Cancel.Width
        D_Save.Height = B_Save.Height
        D_Save.Width = 15
        D_Save.Top = B_Cancel.Top
        ' D_Save is a 15-pixel strip left of Cancel; B_Save is placed so its right edge overlaps
        ' D_Save by one pixel, and BringToFront keeps B_Save on top.
        D_Save.Left = B_Cancel.Left - yV - D_Save.Width

        ' Flag zeichnen - aktiv
        Dim g As Graphics = Graphics.FromImage(flagAct)
        g.FillRectangle(Brushes.Black, 0, 0, 7, 1)
        g.FillRectangle(Brushes.Black, 1, 1, 5, 1)
        g.FillRectangle(Brushes.Black, 2, 2, 3, 1)
        g.FillRectangle(Brushes.Black, 3, 3, 1, 1)
        g.Dispose()
        D_Save.BackgroundImage = flagAct

        ' Flag zeichnen - passiv
        Dim g1 As Graphics = Graphics.FromImage(flagPas)
        ' flagPas gets the same shape in silver but is not assigned to any control here.
        g1.FillRectangle(Brushes.Silver, 0, 0, 7, 1)
        g1.FillRectangle(Brushes.Silver, 1, 1, 5, 1)
        g1.FillRectangle(Brushes.Silver, 2, 2, 3, 1)
        g1.FillRectangle(Brushes.Silver, 3, 3, 1, 1)
        g1.Dispose()

        B_Save.Top = B_Cancel.Top
        B_Save.Left = D_Save.Left + 1 - B_Save.Width
        B_Save.BringToFront()

        B_ErrorList.Top = B_Cancel.Top
        B_ErrorList.Left = B_Save.Left - yV - B_ErrorList.Width
        B_ErrorList.BringToFront()

        '//----( Positionierung und Groeße des User-Forms )--------------------------------------------------------------------+
        Me.Width = Me.Width - Me.ClientRectangle.Width + yV + pan_GAEB.Width + yV
        Me.Height = Me.Height - Me.ClientRectangle.Height + B_Cancel.Top + B_Cancel.Height + yV

        ' Fenster zentrieren
        If nLeft = -1 OrElse nTop = -1 OrElse nRight = -1 OrElse nBottom = -1 Then
        Else
            ' Any -1 in nLeft, nTop, nRight or nBottom leaves the default position. Otherwise the
            ' form is centred in that rectangle: with nLeft 100, nRight 900 and a width of 400,
            ' Left = 100 + 400 - 200 = 300. Only negative values are clamped; the right and bottom
            ' edges are not checked.
            Me.Left = nLeft + CInt((nRight - nLeft) / 2) - CInt(Me.Width / 2)       ' Formulare im Zentrum eines anderen Aufrufes zentrieren
            If Me.Left < 0 Then Me.Left = 0                                 ' aber nur, wenn linke obere Ecke sichtbar ist
            Me.Top = nTop + CInt((nBottom - nTop) / 2) - CInt(Me.Height / 2)
            If Me.Top < 0 Then Me.Top = 0
        End If

        ' Version einfügen
        I_AssemblyVersion.Top = B_Cancel.Top + CInt((B_Cancel.Height - I_AssemblyVersion.Height) / 2)
        I_AssemblyVersion.Left = pan_GAEB.Left
        Dim asmName As System.Reflection.AssemblyName = System.Reflection.Assembly.GetExecutingAssembly().GetName()
        I_AssemblyVersion.Text = asmName.Version.ToString()


        '//----( Initialisierung des Blenders )---------------------------------------------------------------------+
        Blender.BackColor = Color.White
        Blender.Top = 0
        Blender.Left = 0
        Blender.Width = Me.ClientRectangle.Width
        Blender.Height = Me.ClientRectangle.Height
        Blender.Visible = False

        ' Blender auf buttons
        BlenderButton.BackColor = Color.White
        ' BlenderButton covers only the strip from the button row down to the bottom of the client
        ' area.
        BlenderButton.Top = B_Save.Top
        BlenderButton.Left = 0
        BlenderButton.Width = Me.ClientRectangle.Width
        BlenderButton.Height = Me.ClientRectangle.Height - B_Save.Top
        BlenderButton.Visible = False

        ' Info occupies the button row across the full client width minus the margins and starts
        ' out empty.
        Info.Left = yV
        Info.Top = B_Cancel.Top
        Info.Height = B_Cancel.Height
        Info.Width = Me.ClientRectangle.Width - yV - yV
        Info.Text = ""

        ' Aktiv is a one-pixel-high bar at the top edge of the panels.
        Aktiv.Height = 1
        Aktiv.Top = pan_GAEB.Top
        Aktiv.BringToFront()

        ' Letzen aktiven Programmpunkt noch einmal aufrufen
        myTab = "tab_" & SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastTab", "")

        ' The stored LastTab value is prefixed with "tab_" to look up a button by name among the
        ' form's direct controls. A missing name, a non-Button control or a hidden button all
        ' result in Nothing being passed to tabClick.
        Dim mybutton As Button = TryCast(Me.Controls(myTab), Button)
        If IsNothing(mybutton) OrElse mybutton.Visible = False Then mybutton = Nothing

        ' tabClick runs while ReadInfos is still True, so the values it loads are not written to
        ' the grid.
        tabClick(mybutton)

        ' Nur die wichtigsten Werte einlesen, rest passiert beim drucken
        ReadInfos = False                                                   ' Startwerte in DataGrid eintragen

        '//----( Panel ErrorFrame ausrichten )---------------------------------------------------------------------+
        Dim t As Integer = (L112.Top - (L111.Top + L111.Height)) / 2
        ErrorFrame.Top = L112.Top - t
        ErrorFrame.Left = yV / 2
        ' ErrorFrame spans the rows L112 to L114, ending t pixels above L115.
        ErrorFrame.Height = L115.Top - t - ErrorFrame.Top                               ' = Abstand zwischen Thematik und Leistungssumme
        ' The frame starts half a margin from the left and ends one full margin before the panel's
        ' right edge.
        ErrorFrame.Width = pan_GAEB.Width - yV - (yV / 2)

        ' In the error case, the two Structure 4 counts turn red. The X labels replace L112 to
        ' L114, T113 is hidden, and Label4 fills the two rows reserved below Label3.
        If ErrorLabelQuantityList.Count > 0 Then
            Info2.ForeColor = Color.Red : Info3.ForeColor = Color.Red
            Label2.ForeColor = Color.Red : Label3.ForeColor = Color.Red

            ErrorFrame.Visible = True

            L112.Visible = False                                                ' Vorlage L112 etc ausblenden
            L113.Visible = False                                                ' und doppelte Labels L112-115 ausblenden
            T113.Visible = False
            L114.Visible = False
            X112.Visible = True                                                 ' doppelte Labels einblenden
            X113.Visible = True
            X114.Visible = True

            Label4.Left = yV
            Label4.Width = PanelInfo.Width - yV - yV
            Label4.Top = Label3.Top + Label3.Height
            Label4.Height = Label3.Height + Label3.Height
            Label4.Text = LanguageAttribute(121).ToString
            Label4.Visible = True

            B_ErrorList.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' On Error Resume Next keeps a failure in DeleteTempFiles from interrupting the close.
    ''' </summary>
    Private Sub Formexport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '//----( globaler Fehlerfangbefehl )------------------------------------------------+
        On Error Resume Next

        ' Closing is cancelled while Blender is visible; DeleteTempFiles still runs in that case.
        e.Cancel = Blender.Visible

        ' temporäre Dateien löschen
        DeleteTempFiles()

    End Sub


End Class
