' Partial form code that decides which export formats the current data allows, saves setting
' changes to the registry, and runs the export and error-list actions. CheckExportType checks the
' structure strings in AVAattribute and sets the tab flags, then, when CheckLG returns True, shows
' the template controls and writes missing template files. The change handlers write each
' control's value under a registry key built from RegType, using the control's Tag as the value
' name; the shared ReadInfos flag stops writes while values are being loaded or set by code.
' bSaveToDo picks a target file, disables the form, hands off to one exporter chosen by Aktiv.Tag,
' and reports by the sign of its result. Because every routine except XMLSonderZeichen uses On
' Error Resume Next, a failing statement is skipped and the next one runs.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

#Region "Dateneigenschaften Übernehmen/Lesen/Einlesen"

    Private Sub CheckExportType()
        On Error Resume Next
        Dim strTemp As String
        Dim strParam As String
        Dim numZ As Integer
        Dim OK As Boolean
        Dim tempStruktur As String

        ' strTemp holds the structure string that is checked, and strParam only supplies the count
        ' of "I" characters added to its length.
        strTemp = AVAattribute(30).ToString
        strParam = AVAattribute(29).ToString

        numZ = 0
        OK = True
        tempStruktur = ""

        If AVAattribute(90) = "GAEB" Then
            ' numZ counts each "I" or "i" in strParam, since both sides are lowercased; for
            ' example, "aII" gives 2.
            For v = 1 To strParam.Length
                If Mid(strParam, v, 1).ToLower = "I".ToLower Then numZ += 1
            Next
            OK = True
            tempStruktur = strTemp
            ' Dots and spaces are removed so that only structure characters count toward the
            ' limits; for example, "1.2. P" becomes "12P", with length 3.
            tempStruktur = Replace(tempStruktur, ".", "", , , CompareMethod.Text)
            tempStruktur = Replace(tempStruktur, " ", "", , , CompareMethod.Text)
            If tempStruktur = "" Then OK = False
            ' The DA11 limit is 9 structure characters plus "I" count; "12P" with numZ 2 gives 5
            ' and passes, while an empty structure always fails.
            If tempStruktur.Length + numZ > 9 Then OK = False
            ' DA11 accepts only 1, 2, 3 and P (either case); one other character, such as "4",
            ' makes OK False but does not stop the loop.
            For v = 1 To tempStruktur.Length
                If Mid(tempStruktur, v, 1).ToLower = "1".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "2".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "3".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "P".ToLower Then
                Else
                    OK = False
                End If
            Next
            tabDA11 = OK

            OK = True
            tempStruktur = strTemp
            tempStruktur = Replace(tempStruktur, ".", "", , , CompareMethod.Text)
            tempStruktur = Replace(tempStruktur, " ", "", , , CompareMethod.Text)
            If tempStruktur = "" Then OK = False
            ' DA11s uses the same test with a limit of 14 and also accepts "4"; for example,
            ' "1234P" with numZ 0 passes here but fails DA11.
            If tempStruktur.Length + numZ > 14 Then OK = False
            For v = 1 To tempStruktur.Length
                If Mid(tempStruktur, v, 1).ToLower = "1".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "2".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "3".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "4".ToLower Then
                ElseIf Mid(tempStruktur, v, 1).ToLower = "P".ToLower Then
                Else
                    OK = False
                End If
            Next
            tabDA11s = OK

            ' DA12 and X31 check only that the structure is non-empty and within 14 with the "I"
            ' count; any characters are allowed.
            OK = True
            tempStruktur = strTemp
            tempStruktur = Replace(tempStruktur, ".", "", , , CompareMethod.Text)
            tempStruktur = Replace(tempStruktur, " ", "", , , CompareMethod.Text)
            If tempStruktur = "" Then OK = False
            If tempStruktur.Length + numZ > 14 Then OK = False
            tabDA12 = OK

            OK = True
            tempStruktur = strTemp
            tempStruktur = Replace(tempStruktur, ".", "", , , CompareMethod.Text)
            tempStruktur = Replace(tempStruktur, " ", "", , , CompareMethod.Text)
            If tempStruktur = "" Then OK = False
            If tempStruktur.Length + numZ > 14 Then OK = False
            tabX31 = OK


        ElseIf AVAattribute(90) = "ONORM" Then
            tabONLV = True
        End If
        ' Whatever the format, CheckLG decides between showing the template controls and the
        ' lg.exe text.
        Dim SystemIsWin32 = CheckLG(LG_Prg, LG_Data)
        If SystemIsWin32 = True Then
            VorlagenHG.Visible = True
            VorlagenPfad.Visible = True

            ' The two .xltx templates are written from embedded resources only when absent, so
            ' files already in the data folder are kept as they are.
            If Not Directory.Exists(LG_Data + "\PelneLio") Then Directory.CreateDirectory(LG_Data + "\PelneLio")
            If Not File.Exists(LG_Data + "\PelneLio\Norvex-Messungen.xltx") Then
                File.WriteAllBytes(LG_Data + "\PelneLio\Norvex-Messungen.xltx", My.Resources.MuM_Messungen)
            End If
            If Not File.Exists(LG_Data + "\PelneLio\Norvex-Positionsnummern.xltx") Then
                File.WriteAllBytes(LG_Data + "\PelneLio\Norvex-Positionsnummern.xltx", My.Resources.MuM_Positionsnummern)
            End If
        Else
            ' When the AddOn lg.exe exists, L301 gets language text 113 with each "####" turned
            ' into a line break, and L302 is hidden.
            If File.Exists(LG_Prg + "\AddOn\lg.exe") Then
                L301.Text = Replace(LanguageAttribute(113).ToString, "####", vbCrLf, , , CompareMethod.Text)
                L302.Visible = False
            End If
        End If
    End Sub
#End Region
#Region "Change Settings"

    Private Sub T100_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles T100.ValueChanged
        On Error Resume Next
        ' Skipped while ReadInfos is set, so loading stored values into the controls does not
        ' write them straight back. An empty RegType would point at the bare Software\MuM\QTO
        ' key.
        If ReadInfos = True OrElse RegType = "" Then Exit Sub
        SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, T100.Tag.ToString, T100.Value)
    End Sub
    ''' <summary>
    ''' Same rule as T100: nothing is written while loading or when RegType is empty.
    ''' </summary>
    Private Sub T101_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles T101.ValueChanged
        On Error Resume Next
        If ReadInfos = True OrElse RegType = "" Then Exit Sub
        SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, T101.Tag.ToString, T101.Value)
    End Sub

    ''' <summary>
    ''' One handler serves the text boxes T102 to T110, storing their text under the value named by
    ''' each box's Tag; unlike the numeric handlers, it does not check for an empty RegType.
    ''' </summary>
    Private Sub T102_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles T110.TextChanged, T109.TextChanged, T108.TextChanged, T106.TextChanged, T105.TextChanged, T104.TextChanged, T103.TextChanged, T102.TextChanged, T107.TextChanged
        On Error Resume Next
        If ReadInfos Then Exit Sub
        Dim tb As TextBox = TryCast(sender, TextBox)
        SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, tb.Tag.ToString, tb.Text)
    End Sub

    ''' <summary>
    ''' Each check box is stored as "1" or "0" under the value named by its Tag.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles L113.CheckedChanged, L112.CheckedChanged, L111.CheckedChanged, L110.CheckedChanged, L109.CheckedChanged, L108.CheckedChanged, L107.CheckedChanged, L106.CheckedChanged, L105.CheckedChanged, L104.CheckedChanged, L103.CheckedChanged, L102.CheckedChanged, L115.CheckedChanged, L114.CheckedChanged, L116.CheckedChanged, L117.CheckedChanged, L118.CheckedChanged
        On Error Resume Next
        If ReadInfos Then Exit Sub
        Dim cb As CheckBox = TryCast(sender, CheckBox)
        ' L116 and L117 are kept opposite. A change to L116 writes its value and flips L117, whose
        ' handler then sets L116 to the value it already has, so no further event fires; L117's
        ' own value is never written, only L116's.
        If cb.Name = L116.Name Then
            SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, cb.Tag.ToString, IIf(cb.Checked, "1", "0"))
            L117.Checked = Not L116.Checked
        ElseIf cb.Name = L117.Name Then
            L116.Checked = Not L117.Checked
        ElseIf cb.Name = L111.Name Then
            ' L111 and L114 exclude each other. ReadInfos is raised so that unchecking the partner
            ' returns early in this handler, which is why the partner's "0" is written here
            ' directly; GAEBCheckValues runs before ReadInfos is cleared.
            ReadInfos = True
            SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, cb.Tag.ToString, IIf(cb.Checked, "1", "0"))
            If L111.Checked Then
                L114.Checked = False
                SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, L114.Tag.ToString, "0")
            End If
            GAEBCheckValues()
            ReadInfos = False
        ElseIf cb.Name = L114.Name Then
            ReadInfos = True
            SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, cb.Tag.ToString, IIf(cb.Checked, "1", "0"))
            If L114.Checked Then
                L111.Checked = False
                SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, L111.Tag.ToString, "0")
            End If
            GAEBCheckValues()
            ReadInfos = False
        Else
            ' Any other box just stores its state and refreshes through GAEBCheckValues.
            SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & RegType, cb.Tag.ToString, IIf(cb.Checked, "1", "0"))
            GAEBCheckValues()
        End If

    End Sub

#End Region

#Region "Buttons"
    Private Sub B_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles B_Cancel.Click
        On Error Resume Next
        tab_00.Focus()

        Close()
    End Sub

    Private Sub B_ErrorList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles B_ErrorList.Click
        On Error Resume Next
        tab_00.Focus()
        Dim tempSaveFile As String = ""
        If Not Directory.Exists(Folder_TempOS) Then Directory.CreateDirectory(Folder_TempOS)

        ' Looks for a free name among "<button text>.xml" and then "<button text>1.xml" up to
        ' "…99.xml". An existing file is deleted, and only a file that can't be deleted moves the
        ' search to the next name; if all 100 remain, the last name is used.
        For A = 0 To 99
            If A = 0 Then
                tempSaveFile = Folder_TempOS & "\" & B_ErrorList.Text & ".xml"
            Else
                tempSaveFile = Folder_TempOS & "\" & B_ErrorList.Text & A & ".xml"
            End If
            If File.Exists(tempSaveFile) Then File.Delete(tempSaveFile)
            If Not File.Exists(tempSaveFile) Then Exit For
        Next

        ' The ".xml" ending is cut off, four characters, before the path is passed to
        ' ExcelxmlSTART; a False result skips the whole report.
        If _ExcelXML.ExcelxmlSTART(PRGPath, Strings.Left(tempSaveFile, tempSaveFile.Length - 4), 0, NumbDecimalSep, _
            "syrora GmbH", "Report") Then
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelXNEW)
            ' The header row has five text cells taken from language entries 123 to 127.
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, LanguageAttribute(123).ToString, 1, "")
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, LanguageAttribute(124).ToString, 1, "")
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, LanguageAttribute(125).ToString, 1, "")
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, LanguageAttribute(126).ToString, 1, "")
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, LanguageAttribute(127).ToString, 1, "")
            _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.ExcelXEND)

            Dim fields As String()
            ' Each list value is split on tabs into one row with one text cell per field; for
            ' example, "A<tab>B<tab>3" gives three cells.
            For Each entry As KeyValuePair(Of String, String) In ErrorLabelQuantityList
                fields = Split(entry.Value.ToString, vbTab, , CompareMethod.Text)
                _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelXNEW)
                For C = 0 To UBound(fields)
                    _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, fields(C).ToString)
                Next
                _ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.ExcelXEND)
            Next

            ' An empty path from ExcelxmlENDE means no file to open, so Excel is started only for
            ' a returned path.
            Dim SaveFile As String = _ExcelXML.ExcelxmlENDE(PRGPath, True, False)
            If SaveFile <> "" Then
                Dim myStartInfo As New System.Diagnostics.ProcessStartInfo()
                myStartInfo.FileName = "excel.exe"
                myStartInfo.Arguments = Chr(34) & SaveFile & Chr(34)
                myStartInfo.UseShellExecute = True
                myStartInfo.WindowStyle = ProcessWindowStyle.Normal
                System.Diagnostics.Process.Start(myStartInfo)
            End If
        End If
    End Sub

    Private Sub B_Save_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles B_Save.MouseDown
        On Error Resume Next
        tab_00.Focus()
        ' The handler is bound to MouseDown, so the save starts when any mouse button is pressed
        ' on B_Save.
        bSaveToDo()
    End Sub

    Sub bSaveToDo()
        On Error Resume Next

        ' L112 selects the wider layout, with expFieldMax 13 and the first field named by L114;
        ' otherwise expFieldMax is 10 and the first field is always "Comments".
        If L112.Checked Then
            ' mehrere Kopfdaten erweiterungsExport
            expFieldMax = 13
            If L114.Checked Then
                expFields(0) = "Label"
            Else
                expFields(0) = "Comments"
            End If
        Else
            ' ein Kopfdaten erweiterungsExport
            expFieldMax = 10
            expFields(0) = "Comments"
        End If

        Dim SaveFile As String = ""
        ' Excel exports always go to a fixed Report.xml in Folder_Temp; if the old file can't be
        ' deleted, the user is told and the export stops.
        If Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower OrElse Aktiv.Tag.ToString.ToLower = "Excel".ToLower Then
            If File.Exists(Folder_Temp + "\" & "Report.xml") Then File.Delete(Folder_Temp + "\" & "Report.xml")
            If File.Exists(Folder_Temp + "\" & "Report.xml") Then
                MsgBox(LanguageAttribute(22).ToString & vbCrLf & Folder_Temp + "\" & "Report.xml", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Norvex Interface: " & LanguageAttribute(65))
                Exit Sub
            Else
                SaveFile = Folder_Temp + "\" & "Report.xml"
            End If
        Else
            ' The file type comes from the lowercased tag with "da" replaced by "d"; for example,
            ' "DA11" gives "d11", "DA11s" gives "d11s" and "X31" stays "x31".
            Dim Type = Aktiv.Tag.ToString.ToLower.Replace("da", "d")
            Dim saveDialog As SaveFileDialog
            saveDialog = New SaveFileDialog
            saveDialog.OverwritePrompt = True
            saveDialog.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            ' The dialog opens in My Documents unless the folder in AVAattribute(92) exists.
            If Directory.Exists(AVAattribute(92)) Then saveDialog.InitialDirectory = AVAattribute(92)


            If Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower Then
                saveDialog.DefaultExt = "xml"
                saveDialog.Title = "MS Excel"
                saveDialog.Filter = saveDialog.Title & " (*.xml)|*.xml"
            Else
                saveDialog.DefaultExt = Aktiv.Tag.ToString.ToLower
                saveDialog.Title = "REB-VB 23.003"
                saveDialog.Filter = saveDialog.Title & " (*." & Type & ")|*." & Type
            End If
            If saveDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                SaveFile = saveDialog.FileName
                ' The type extension is appended when the chosen name doesn't already end with it;
                ' for example, "proj" with type "d11" becomes "proj.d11", because its last four
                ' characters "proj" differ from ".d11".
                If Strings.Right(SaveFile, Type.Length + 1).ToLower <> "." & Type.ToLower Then SaveFile += "." & Type
                ' An existing target file is deleted first; if it still exists after two tries,
                ' the user is told and nothing is exported.
                If File.Exists(SaveFile) Then File.Delete(SaveFile)
                If File.Exists(SaveFile) Then File.Delete(SaveFile)
                If File.Exists(SaveFile) Then
                    MsgBox(LanguageAttribute(22).ToString & vbCrLf & SaveFile, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Norvex Interface: " & LanguageAttribute(65))
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If


        Dim erg As Integer
        ' The form stays disabled only while the exporter runs; DA11 and DA11s share Exp_DA11 and
        ' differ only by its second argument.
        FormDisable()
        If Aktiv.Tag.ToString.ToLower = "DA11".ToLower Then
            erg = Exp_DA11(SaveFile, False)
        ElseIf Aktiv.Tag.ToString.ToLower = "DA11s".ToLower Then
            erg = Exp_DA11(SaveFile, True)
        ElseIf Aktiv.Tag.ToString.ToLower = "DA12".ToLower Then
            erg = Exp_DA12(SaveFile)
        ElseIf Aktiv.Tag.ToString.ToLower = "X31".ToLower Then
            erg = Exp_X31(SaveFile)
        ElseIf Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower OrElse Aktiv.Tag.ToString.ToLower = "Excel".ToLower Then
            erg = Exp_LG(SaveFile)
        End If
        FormEnable()
        ' A negative result shows message 83, and zero shows message 75, which is also shown when
        ' no tag matched and erg kept its default of 0. A positive result opens Excel only for the
        ' Excel tags, and only if Report.xml exists.
        If erg < 0 Then
            MsgBox(LanguageAttribute(83).ToString, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Norvex Interface: " & LanguageAttribute(65))
        ElseIf erg = 0 Then
            MsgBox(LanguageAttribute(75).ToString, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Norvex Interface: " & LanguageAttribute(65))
        Else
            If (Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower AndAlso File.Exists(Folder_Temp + "\" & "Report.xml")) _
            OrElse (Aktiv.Tag.ToString.ToLower = "Excel".ToLower AndAlso File.Exists(Folder_Temp + "\" & "Report.xml")) Then
                Dim myStartInfo As New System.Diagnostics.ProcessStartInfo()
                myStartInfo.FileName = "excel.exe"
                myStartInfo.Arguments = Chr(34) & SaveFile & Chr(34)
                myStartInfo.UseShellExecute = True
                myStartInfo.WindowStyle = ProcessWindowStyle.Normal
                System.Diagnostics.Process.Start(myStartInfo)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Turns the five XML special characters into their predefined entities; for example, a&lt;b
    ''' &amp; "c" becomes a&amp;lt;b &amp;amp; &amp;quot;c&amp;quot;.
    ''' </summary>
    Private Function XMLSonderZeichen(ByVal nString As String) As String
        XMLSonderZeichen = nString
        Try
            ' The ampersand must be escaped first; done later, it would re-escape the entities
            ' added by the other replacements, e.g. "<" would end as "&amp;lt;". If a replacement
            ' throws, the string escaped so far is returned.
            XMLSonderZeichen = Replace(XMLSonderZeichen, ChrW(38), "&amp;", , , CompareMethod.Text)
            ' CompareMethod.Text has no effect on these single characters, since none of them has
            ' a case variant.
            XMLSonderZeichen = Replace(XMLSonderZeichen, ChrW(34), "&quot;", , , CompareMethod.Text)
            XMLSonderZeichen = Replace(XMLSonderZeichen, ChrW(39), "&apos;", , , CompareMethod.Text)
            XMLSonderZeichen = Replace(XMLSonderZeichen, ChrW(60), "&lt;", , , CompareMethod.Text)
            XMLSonderZeichen = Replace(XMLSonderZeichen, ChrW(62), "&gt;", , , CompareMethod.Text)
        Catch ex As Exception
        End Try
    End Function
End Class
