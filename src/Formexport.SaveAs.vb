' A mouse press on the save button builds a context menu whose items carry numeric tags, and
' choosing an item runs cMenu_Click. That handler sets the export field list, asks for a target
' file in a save dialog that opens in a remembered folder, and writes the file with the export
' routine for the current format. It then opens the result in the way the chosen tag asks for. The
' format comes from Aktiv.Tag, which decides the extension, the dialog title, the export routine
' and which menu items are shown. GetFormImage is separate: it copies a form's client area into a
' bitmap and covers it with a translucent white layer.
Imports System.IO

Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

    'Benötigte Konstante definieren
    Private Const SRCCOPY As Integer = &HCC0020

    ''' <summary>
    ''' The menu is rebuilt on every press, and the previous one is disposed first. Tags 1 to 3 are
    ''' the defaults, and some formats then change them.
    ''' </summary>
    Private Sub D_Save_MouseDown(sender As Object, e As MouseEventArgs) Handles D_Save.MouseDown
        On Error Resume Next
        tab_00.Focus()

        If cmS IsNot Nothing Then cmS.Dispose()
        cmS = New ContextMenuStrip
        Dim m0 As ToolStripItem = cmS.Items.Add(LanguageAttribute(71).ToString, Nothing, AddressOf Me.cMenu_Click)
        m0.Name = "x1"
        m0.Tag = 1
        Dim m1 As ToolStripItem = cmS.Items.Add(LanguageAttribute(72).ToString, Nothing, AddressOf Me.cMenu_Click)
        m1.Name = "x2"
        m1.Tag = 2
        Dim m2 As ToolStripItem = cmS.Items.Add(LanguageAttribute(73).ToString, Nothing, AddressOf Me.cMenu_Click)
        m2.Name = "x3"
        m2.Tag = 3
        ' For X31 the third item becomes tag 4, which opens a browser. For MS-Excel the item with
        ' tag 2 is hidden and the third item becomes tag 5, which opens Excel. Every other format
        ' keeps tags 1 to 3.
        If Aktiv.Tag.ToString.ToLower = "X31".ToLower Then
            m2.Text = LanguageAttribute(74).ToString
            m2.Tag = 4
        ElseIf Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower Then
            m1.Visible = False
            m2.Text = LanguageAttribute(80).ToString
            m2.Tag = 5
        End If
        cmS.Show(D_Save, e.Location)
    End Sub

    Sub cMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next

        Dim item As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' The tag is read here, but it is only used after the export, to decide how the written
        ' file is opened.
        Dim iTAG As Integer = CType(item.Tag, Integer)

        ' expFields 
        If L112.Checked Then
            expFieldMax = 13
            If L114.Checked Then
                expFields(0) = "Label"
            Else
                expFields(0) = "Comments"
            End If
        Else
            expFieldMax = 10
            expFields(0) = "Comments"
        End If
        Dim myFiles As String = ""
        Dim myEnding As String = ""
        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.OverwritePrompt = True
        saveFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        ' Non-Excel formats prefer the folder in AVAattribute(92) when it exists, and otherwise
        ' use the folder stored under the format name. Excel only checks the stored folder. If no
        ' candidate folder exists, the dialog stays on Documents.
        If Not Aktiv.Tag.ToString = "MS-Excel" Then

            If System.IO.Directory.Exists(AVAattribute(92)) Then
                saveFileDialog1.InitialDirectory = AVAattribute(92)
            Else
                If System.IO.Directory.Exists(SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", Aktiv.Tag.ToString, "")) Then
                    saveFileDialog1.InitialDirectory = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", Aktiv.Tag.ToString, "")
                End If
            End If
        Else
            If System.IO.Directory.Exists(SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", Aktiv.Tag.ToString, "")) Then
                saveFileDialog1.InitialDirectory = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", Aktiv.Tag.ToString, "")
            End If
        End If
        saveFileDialog1.FileName = ""
        If Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower Then
            myEnding = "xml"
            saveFileDialog1.Title = "MS-Excel"
            saveFileDialog1.Filter = saveFileDialog1.Title & " (*." & myEnding & ")|*." & myEnding
            saveFileDialog1.DefaultExt = myEnding
            ' Excel first removes an old Report.xml from the temp folder. If the file is still
            ' there afterwards, for example because it is locked, the user is warned and the
            ' handler returns before any dialog appears.
            If File.Exists(Folder_Temp & "\Report.xml") Then File.Delete(Folder_Temp & "\Report.xml")
            If File.Exists(Folder_Temp & "\Report.xml") Then
                MsgBox(LanguageAttribute(22).ToString & vbCrLf & Folder_Temp & "\Report.xml", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: " & LanguageAttribute(65))
                Return
            End If
        ElseIf Aktiv.Tag.ToString.ToLower = "X31".ToLower Then
            myEnding = Aktiv.Tag.ToString.ToLower
            saveFileDialog1.Title = "REB-VB 23.003"
            saveFileDialog1.Filter = saveFileDialog1.Title & " (*." & myEnding & ")|*." & myEnding
            saveFileDialog1.DefaultExt = myEnding
        Else
            ' The extension comes from the tag: "DA12" is lowered to "da12", and replacing "da1"
            ' with "d1" gives "d12".
            myEnding = Replace(Aktiv.Tag.ToString.ToLower, "da1", "d1", 1, -1, CompareMethod.Text)  ' DA11s-->d11s
            saveFileDialog1.Title = "REB-VB 23.003"
            saveFileDialog1.Filter = saveFileDialog1.Title & " (*." & myEnding & ")|*." & myEnding
            saveFileDialog1.DefaultExt = myEnding
        End If
        If saveFileDialog1.ShowDialog = DialogResult.OK Then
            myFiles = saveFileDialog1.FileName
            ' The extension is added only when the name does not already end in it. With "d12",
            ' the last four characters are compared with ".d12", so "plan" becomes "plan.d12" and
            ' "plan.D12" is left as it is.
            If Not Strings.Right(myFiles, myEnding.Length + 1).ToLower = "." + myEnding.ToLower Then
                myFiles = myFiles + "." + myEnding
            End If
            ' An existing target is deleted up to twice. If it still exists after that, the
            ' handler warns and stops, so an export never starts on a file that could not be
            ' removed.
            If File.Exists(myFiles) Then File.Delete(myFiles)
            If File.Exists(myFiles) Then
                File.Delete(myFiles)
            End If
            If (File.Exists(myFiles)) Then
                MsgBox(LanguageAttribute(22).ToString & vbCrLf & myFiles, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: " & LanguageAttribute(65))
                Return
            End If
        Else
            Return
        End If
        ' The folder is saved under the format name only after a file was chosen and cleared, so
        ' the next dialog for this format opens there.
        SettingsREG.CreateValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", Aktiv.Tag.ToString, Path.GetDirectoryName(myFiles))


        Dim value As Integer
        ' The form is disabled during the export and enabled again afterwards, whatever value the
        ' export returns.
        FormDisable()
        ' Tags are compared without regard to case. DA11 and DA11s share Exp_DA11 and differ only
        ' in the Boolean flag. A tag that matches no format leaves value at 0.
        If Aktiv.Tag.ToString.ToLower = "DA11".ToLower Then
            value = Exp_DA11(myFiles, False)
        ElseIf Aktiv.Tag.ToString.ToLower = "DA11s".ToLower Then
            value = Exp_DA11(myFiles, True)
        ElseIf Aktiv.Tag.ToString.ToLower = "DA12".ToLower Then
            value = Exp_DA12(myFiles)
        ElseIf Aktiv.Tag.ToString.ToLower = "X31".ToLower Then
            value = Exp_X31(myFiles)
        ElseIf Aktiv.Tag.ToString.ToLower = "MS-Excel".ToLower Then
            value = Exp_LG(myFiles)
        End If

        FormEnable()
        ' Below zero means the sheet limit was passed. Zero shows message 75 and also results
        ' when no format matched or the export ended on an error.
        If value < 0 Then
            MsgBox(LanguageAttribute(83).ToString, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: " & LanguageAttribute(65))
            Return
        ElseIf value = 0 Then
            MsgBox(LanguageAttribute(75).ToString, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: " & LanguageAttribute(65))

        Else
            ' A positive result leads to an action chosen by the menu tag. Tag 1 opens the
            ' containing folder, and tag 2 opens the file with its associated program.
            If iTAG = 1 Then
                System.Diagnostics.Process.Start(Path.GetDirectoryName(myFiles))
            ElseIf iTAG = 2 Then
                System.Diagnostics.Process.Start(myFiles)
            Else
                If iTAG = 3 Or iTAG = 4 OrElse iTAG = 5 Then
                    ' Tag 3-->Notepad
                    ' Tag 4-->Browser
                    Dim startInfo As New System.Diagnostics.ProcessStartInfo
                    If iTAG = 3 Then
                        startInfo.FileName = "notepad.exe"
                    ElseIf iTAG = 4 Then
                        ' For tag 4 the file is copied to tmp.xml in the temp folder, replacing
                        ' any earlier copy, and the browser is given that copy instead of the
                        ' exported file.
                        If File.Exists(Folder_Temp & "\tmp.xml") Then File.Delete(Folder_Temp & "\tmp.xml")
                        File.Copy(myFiles, Folder_Temp & "\tmp.xml", True)
                        myFiles = Folder_Temp & "\tmp.xml"
                        startInfo.FileName = "iexplore.exe"
                    ElseIf iTAG = 5 Then
                        startInfo.FileName = "excel.exe"
                    End If
                    ' The path is wrapped in quotes so that paths containing spaces reach the
                    ' started program as a single argument.
                    startInfo.Arguments = """" & myFiles & """"
                    startInfo.UseShellExecute = True
                    startInfo.WindowStyle = ProcessWindowStyle.Normal
                    System.Diagnostics.Process.Start(startInfo)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors are skipped, so a failed step carries on with the following statements and the bitmap
    ''' can come back partly drawn or empty.
    ''' </summary>
    Public Function GetFormImage(ByVal nForm As Form, ByVal nBlender As Panel, Optional ByVal nOpacity As Double = 0.7) As Bitmap
        On Error Resume Next

        Dim myFormGraphics As Graphics = nForm.CreateGraphics()

        ' The bitmap has the size of the form's client area and is created to match the form's
        ' graphics.
        Dim myNewImage As New Bitmap(
            nForm.ClientSize.Width, nForm.ClientSize.Height,
            myFormGraphics)

        Dim myGraphics As Graphics = Graphics.FromImage(myNewImage)
        ' Device-Context (DC) des Zielbildes holen
        Dim myDestDC As IntPtr = myGraphics.GetHdc()

        ' The copy below places the destination at the negated Left and Top of nBlender. This puts
        ' the form pixel at the panel's top-left corner at the image origin, so the image starts
        ' at the panel's position.
        Dim myFormDC As IntPtr = myFormGraphics.GetHdc
        ' Formular in das Image hineinkopieren
        BitBlt(myDestDC, -1 * (nBlender.Left), -1 * (nBlender.Top), nForm.ClientSize.Width, nForm.ClientSize.Height, myFormDC, 0, 0, SRCCOPY)

        ' device-contexts wieder freigeben
        myFormGraphics.ReleaseHdc(myFormDC)
        ' Each device context is released before its Graphics object is disposed.
        myFormGraphics.Dispose()
        myGraphics.ReleaseHdc(myDestDC)
        myGraphics.Dispose()

        ' transparenz verleihen
        myGraphics = Graphics.FromImage(myNewImage)

        ' Alpha is 255 times nOpacity, and CInt rounds halves to even, so the default 0.7 gives
        ' 178.5, which becomes 178. nOpacity must stay between 0 and 1 to keep alpha within 0 to
        ' 255, and 1 gives solid white.
        Dim myBrush As New SolidBrush(Color.FromArgb(CInt(255 * nOpacity), 255, 255, 255))
        myGraphics.FillRectangle(myBrush, nForm.ClientRectangle)

        myBrush.Dispose()
        myGraphics.Dispose()

        ' ergebnis liefern
        Return myNewImage
    End Function
End Class
