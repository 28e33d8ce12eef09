' Runs the export form's tab strip. A click, or a call with Nothing, makes one tab button active,
' moves the Aktiv marker under it and shows that tab's panel. For tabs other than ONLV and Excel,
' settings are read from the current user's registry under a subkey built from the tab text and
' LanguageID. GAEBCheckValues then sets which fields can be edited from the loaded checkboxes,
' while the Excel tab lists template files from the PelneLio folder instead. FormDisable covers
' the form with a captured image until FormEnable hides it. Every method runs under On Error
' Resume Next, so a failing step is skipped and the next one runs.
Imports System.IO

Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Removes the temporary folder only when it exists and its path ends in "PelneLio", compared
    ''' without case.
    ''' </summary>
    Private Sub DeleteTempFiles()
        On Error Resume Next

        Dim i As Integer
        ' i acts as a flag: 0 skips deletion and 1 allows it, and the nonzero value counts as True
        ' in the If below.
        If Not Directory.Exists(Me.Folder_TempOS) Then
            i = 0
        ElseIf Strings.Right(Me.Folder_TempOS, "PelneLio".Length).ToLower <> "PelneLio".ToLower Then
            i = 0
        Else
            i = 1
        End If

        If i Then
            ' Only top-level files are removed before the folder itself is deleted without
            ' recursion; any failed delete is skipped under On Error Resume Next.
            Dim S() As String = Directory.GetFiles(Me.Folder_TempOS, "*.*")
            Dim SIndex As Integer
            For SIndex = 0 To UBound(S)
                File.Delete(S(SIndex))
            Next
            Directory.Delete(Me.Folder_TempOS)
        End If
    End Sub

    ''' <summary>
    ''' Freezes the form visually. The current look is captured into Blender's background, and
    ''' Blender is then brought in front of every control.
    ''' </summary>
    Private Sub FormDisable()
        On Error Resume Next

        Me.Info.Text = ""

        ' BlenderButton is shown and the form repainted before the capture, so the snapshot
        ' includes it. It is hidden again right after.
        Me.BlenderButton.Visible = True
        Me.BlenderButton.BringToFront()
        Me.Refresh()

        ' The capture must follow Refresh, or the image could miss controls that have not been
        ' painted yet.
        Me.Blender.BackgroundImage = GetFormImage(Me, Me.Blender, 0.7)
        Me.BlenderButton.Visible = False

        Me.Blender.BringToFront()
        Me.Blender.Visible = True
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Undoes FormDisable by hiding the overlay; the controls underneath were left unchanged.
    ''' </summary>
    Private Sub FormEnable()
        On Error Resume Next
        Me.Blender.Visible = False
    End Sub

    ''' <summary>
    ''' Returns the decimal separator. By default it comes from the current culture's NumberFormat;
    ''' with False it is read from formatted output. "." is preset as the result if a step fails.
    ''' </summary>
    Private Function GetDecimalChar(Optional fromGlobalization As Boolean = True) As String
        On Error Resume Next

        GetDecimalChar = "."
        If fromGlobalization Then
            GetDecimalChar = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString
        Else
            Dim dummy_value As String
            ' Val always parses "." so this yields 1, and FormatNumber with a leading digit gives
            ' "1.00" or "1,00" by locale; the second character is the separator, e.g. "1,00" gives
            ' ",".
            dummy_value = FormatNumber(Val("1.00"), 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
            GetDecimalChar = Mid(dummy_value, 2, 1)
        End If
    End Function

    Private Sub tab_Click(sender As Object, e As EventArgs) Handles tab_ONLV.Click, tab_Excel.Click, tab_X31.Click, tab_DA12.Click, tab_DA11s.Click, tab_DA11.Click
        On Error Resume Next
        ' TryCast gives Nothing when the sender is not a Button, which makes tabClick choose the
        ' first visible tab itself.
        tabClick(TryCast(sender, Button))
    End Sub

    ''' <summary>
    ''' Activates a tab. With nButton Nothing, the first visible tab in the order DA11, DA11s, DA12,
    ''' X31, ONLV, Excel is used. ReadInfos is True while values load and is reset at the end.
    ''' </summary>
    Private Sub tabClick(nButton As Button)
        On Error Resume Next
        ReadInfos = True

        ' Each tab is grayed first, so after the loop only the chosen button is drawn in black.
        Me.tab_DA11.ForeColor = Color.Gray
        Me.tab_DA11.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_DA11.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_DA11
            If nButton.Name <> "tab_11" Then Me.tab_DA11.SendToBack()
        End If

        Me.tab_DA11s.ForeColor = Color.Gray
        Me.tab_DA11s.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_DA11s.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_DA11s
            If nButton.Name <> "tab_1s" Then Me.tab_DA11s.SendToBack()
        End If

        Me.tab_DA12.ForeColor = Color.Gray
        Me.tab_DA12.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_DA12.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_DA12
            If nButton.Name <> "tab_12" Then Me.tab_DA12.SendToBack()
        End If

        Me.tab_X31.ForeColor = Color.Gray
        Me.tab_X31.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_X31.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_X31
            If nButton.Name <> "tab_31" Then Me.tab_X31.SendToBack()
        End If

        Me.tab_ONLV.ForeColor = Color.Gray
        Me.tab_ONLV.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_ONLV.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_ONLV
            If nButton.Name <> "tab_ONLV" Then Me.tab_ONLV.SendToBack()
        End If

        Me.tab_Excel.ForeColor = Color.Gray
        Me.tab_Excel.FlatAppearance.BorderColor = Color.Gray
        If Me.tab_Excel.Visible = True And IsNothing(nButton) Then
            nButton = Me.tab_Excel
            If nButton.Name <> "tab_EXCEL" Then Me.tab_Excel.SendToBack()
        End If

        ' Moves focus to tab_00 so no tab button keeps the focus outline.
        Me.tab_00.Focus()
        Me.tab_00.SendToBack()

        nButton.ForeColor = Color.Black
        nButton.FlatAppearance.BorderColor = Color.Black

        ' Registry subkey per tab and language, e.g. tab text "A" with LanguageID 1 gives "A_1".
        Me.RegType = nButton.Text & "_" & Me.LanguageID
        ' Tag holds the short tab id, e.g. tab_X31 gives "X31"; it is stored as LastTab at the
        ' end.
        Me.Aktiv.Tag = nButton.Name.Replace("tab_", "")
        ' The marker sits 1 pixel inside each edge of the active button.
        Me.Aktiv.Left = nButton.Left + 1
        Me.Aktiv.Width = nButton.Width - 2
        Me.Aktiv.BringToFront()

        ' Save buttons are reset to enabled and shown before branching; the ONLV and Excel
        ' branches then hide or disable them.
        Me.B_Save.Visible = True
        Me.D_Save.Visible = True
        Me.D_Save.Enabled = True
        Me.D_Save.BackgroundImage = Me.flagAct
        Me.D_Save.FlatAppearance.BorderColor = Color.Black
        If nButton.Text = Me.tab_ONLV.Text Then
            Me.pan_GAEB.Visible = False
            Me.pan_ONORM.Visible = True
            Me.pan_EXCEL.Visible = False
            Me.B_Save.Visible = False
            Me.D_Save.Visible = False


        ElseIf nButton.Text <> Me.tab_Excel.Text Then
            Me.pan_GAEB.Visible = True
            Me.pan_ONORM.Visible = False
            Me.pan_EXCEL.Visible = False

            Dim S_Value As String
            S_Value = ""

            ' Default 1 stays unless the stored value is numeric and within 1 to 9999; a missing
            ' value reads as "" and keeps the default.
            Me.T100.Value = 1
            S_Value = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T100.Tag.ToString, "")
            If IsNumeric(S_Value) AndAlso CInt(S_Value) >= 1 AndAlso CInt(S_Value) <= 9999 Then Me.T100.Value = CInt(S_Value)

            ' Default 10 stays unless the stored value is numeric and within 0 to 100.
            Me.T101.Value = 10
            S_Value = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T101.Tag.ToString, "")
            If IsNumeric(S_Value) AndAlso CInt(S_Value) >= 0 AndAlso CInt(S_Value) <= 100 Then Me.T101.Value = CInt(S_Value)

            ' Text fields take the stored string directly, so a missing value clears the field.
            Me.T102.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T102.Tag.ToString, "")
            Me.T103.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T103.Tag.ToString, "")
            Me.T104.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T104.Tag.ToString, "")
            Me.T105.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T105.Tag.ToString, "")
            Me.T106.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T106.Tag.ToString, "")
            Me.T107.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T107.Tag.ToString, "")
            Me.T108.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T108.Tag.ToString, "")
            Me.T109.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T109.Tag.ToString, "")
            Me.T110.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T110.Tag.ToString, "")
            Me.T113.Text = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.T113.Tag.ToString, "")

            ' Only the first character of the value stored under L118's tag plus "_Text" is kept,
            ' then trimmed.
            Me.FillTitle = Strings.Left(SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L118.Tag.ToString & "_Text", ""), 1).Trim
            ' The label is language text 61 with "%1%" replaced by that character. It is shown
            ' only when the character is not blank.
            Me.L118.Text = LanguageAttribute(61).ToString.Replace("%1%", FillTitle)
            If Me.FillTitle.Trim <> "" Then
                Me.L118.Visible = True
            Else
                Me.L118.Visible = False
            End If

            ' Each checkbox is checked only when the stored value is exactly "1"; a missing or
            ' other value leaves it unchecked.
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L102.Tag.ToString, "") = "1" Then
                Me.L102.Checked = True
            Else
                Me.L102.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L103.Tag.ToString, "") = "1" Then
                Me.L103.Checked = True
            Else
                Me.L103.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L104.Tag.ToString, "") = "1" Then
                Me.L104.Checked = True
            Else
                Me.L104.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L105.Tag.ToString, "") = "1" Then
                Me.L105.Checked = True
            Else
                Me.L105.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L106.Tag.ToString, "") = "1" Then
                Me.L106.Checked = True
            Else
                Me.L106.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L107.Tag.ToString, "") = "1" Then
                Me.L107.Checked = True
            Else
                Me.L107.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L108.Tag.ToString, "") = "1" Then
                Me.L108.Checked = True
            Else
                Me.L108.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L109.Tag.ToString, "") = "1" Then
                Me.L109.Checked = True
            Else
                Me.L109.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L110.Tag.ToString, "") = "1" Then
                Me.L110.Checked = True
            Else
                Me.L110.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L111.Tag.ToString, "") = "1" Then
                Me.L111.Checked = True
            Else
                Me.L111.Checked = False
            End If
            ' L112 to L114 also stay unchecked while ErrorLabelQuantityList holds any entries,
            ' whatever the registry says.
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L112.Tag.ToString, "") = "1" AndAlso Me.ErrorLabelQuantityList.Count = 0 Then
                Me.L112.Checked = True
            Else
                Me.L112.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L113.Tag.ToString, "") = "1" AndAlso Me.ErrorLabelQuantityList.Count = 0 Then
                Me.L113.Checked = True
            Else
                Me.L113.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L114.Tag.ToString, "") = "1" AndAlso Me.ErrorLabelQuantityList.Count = 0 Then
                Me.L114.Checked = True
            Else
                Me.L114.Checked = False
            End If
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L115.Tag.ToString, "") = "1" Then
                Me.L115.Checked = True
            Else
                Me.L115.Checked = False
            End If
            ' Relies on L118's visibility having been set above; a hidden L118 is never checked.
            If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L118.Tag.ToString, "") = "1" AndAlso Me.L118.Visible = True Then
                Me.L118.Checked = True
            Else
                Me.L118.Checked = False
            End If

            ' X31 forces L116 on and L117 off and hides both. On other tabs the two act as a pair:
            ' only a stored "0" selects L117, and anything else selects L116.
            If nButton.Text = Me.tab_X31.Text Then
                Me.L116.Checked = True
                Me.L116.Visible = False
                Me.L117.Checked = False
                Me.L117.Visible = False
            Else
                If SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO\" & Me.RegType, Me.L116.Tag.ToString, "") = "0" Then
                    Me.L116.Checked = False
                    Me.L117.Checked = True
                Else
                    Me.L116.Checked = True
                    Me.L117.Checked = False
                End If
                Me.L116.Visible = True
                Me.L117.Visible = True
            End If

            ' Runs after every checkbox is loaded so the enabled states match the loaded values.
            GAEBCheckValues()
        Else
            ' The template list is rebuilt from scratch each time the Excel tab is opened.
            Me.Vorlagen.Items.Clear()

            ' The Excel tab shows D_Save disabled, with the flagPas image and a silver border.
            Me.D_Save.Enabled = False
            Me.D_Save.BackgroundImage = Me.flagPas
            Me.D_Save.FlatAppearance.BorderColor = Color.Silver

            Me.pan_GAEB.Visible = False
            Me.pan_ONORM.Visible = False
            Me.pan_EXCEL.Visible = True
            ' Only files directly in LG_Data\PelneLio are listed; a missing folder leaves the list
            ' empty.
            If Directory.Exists(Me.LG_Data & "\PelneLio") Then
                Dim DirInfo = New DirectoryInfo(Me.LG_Data & "\PelneLio")
                Dim FInfo As FileInfo
                Dim Index1 As Integer
                Dim FName As String

                For Each FInfo In DirInfo.GetFiles()
                    FName = ""
                    ' Names starting with "~$" are skipped.
                    If LCase(Strings.Left(FInfo.Name, 2)) = LCase("~$") Then
                        'Ignore
                    ElseIf LCase(Strings.Right(FInfo.Name, 3)) = LCase("xlt") Then
                        FName = Strings.Left(FInfo.Name, Len(FInfo.Name) - 4)
                    ElseIf LCase(Strings.Right(FInfo.Name, 4)) = LCase("xltm") Then
                        FName = Strings.Left(FInfo.Name, Len(FInfo.Name) - 5)
                    ElseIf LCase(Strings.Right(FInfo.Name, 4)) = LCase("xltx") Then
                        FName = Strings.Left(FInfo.Name, Len(FInfo.Name) - 5)
                    End If
                    If FName <> "" Then
                        ' Duplicates are compared without case, so "Plan.xlt" and "plan.xltx"
                        ' produce one entry: the first one found.
                        For Index1 = 0 To Me.Vorlagen.Items.Count - 1
                            If Me.Vorlagen.Items(Index1).ToString.ToLower = FName.ToLower Then
                                FName = ""
                                Exit For
                            End If
                        Next
                        If FName <> "" Then
                            Me.Vorlagen.Items.Add(FName)
                        End If
                    End If
                Next
            End If
        End If

        ' Saved for every tab, ONLV and Excel included, as the button name without "tab_" that
        ' the load looks up, under the common key rather than the per-language subkey.
        Call SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastTab", Me.Aktiv.Tag)
        ' Reached even after errors, because On Error Resume Next continues to the end.
        ReadInfos = False
    End Sub
    ''' <summary>
    ''' Sets which GAEB fields are enabled from the checkboxes. L102 checked disables L103 to L114
    ''' and T103 to T110. Otherwise L111 checked disables L110/T110, L114 checked disables
    ''' L113/T113, and L112 unchecked disables L113, T113 and L114.
    ''' </summary>
    Public Sub GAEBCheckValues()
        On Error Resume Next

        Dim ENA As Boolean = False

        ENA = Not Me.L102.Checked
        Me.L103.Enabled = ENA : Me.T103.Enabled = ENA
        Me.L104.Enabled = ENA : Me.T104.Enabled = ENA
        Me.L105.Enabled = ENA : Me.T105.Enabled = ENA
        Me.L106.Enabled = ENA : Me.T106.Enabled = ENA
        Me.L107.Enabled = ENA : Me.T107.Enabled = ENA
        Me.L108.Enabled = ENA : Me.T108.Enabled = ENA
        Me.L109.Enabled = ENA : Me.T109.Enabled = ENA
        Me.L110.Enabled = ENA : Me.T110.Enabled = ENA
        Me.L111.Enabled = ENA
        Me.L112.Enabled = ENA
        Me.L113.Enabled = ENA
        Me.L114.Enabled = ENA
        ' Worked case: L102 off, L111 on, L112 on and L114 off leave L110/T110 disabled and
        ' L113/T113 enabled.
        If ENA = True Then
            ENA = Not Me.L111.Checked
            Me.L110.Enabled = ENA : Me.T110.Enabled = ENA
            ENA = Not Me.L114.Checked
            Me.L113.Enabled = ENA : Me.T113.Enabled = ENA
            ' Checked last so it overrides the L114 rule: with L112 off, L113 stays disabled even
            ' when L114 is unchecked.
            If Me.L112.Checked = False Then
                Me.L113.Enabled = False : Me.T113.Enabled = False
                Me.L114.Enabled = False
            End If
        End If
    End Sub

End Class
