' Locates an installed list generator through INI files, checks its license and opens its folders
' from the form. CheckLG reads syrora.ini in the Windows folder for the program path, then csp.ini
' in that path for the data path. It then accepts either of two license values: one from csp.ini
' built from the C: volume serial through GetVolumeSerialNumber, or one from lizenz.ini built from
' the data path. The mouse handler opens either the program folder or a data subfolder.
Imports syrora.MuM
Imports System.Management

Partial Friend Class Formexport
    Inherits Form

    Private Function CheckLG(ByRef LG_Prg As String, ByRef LG_Data As String) As Boolean
        ' Every early exit returns False, and both outputs are cleared first so a caller never
        ' keeps paths from an earlier call.
        CheckLG = False
        Try
            LG_Prg = ""
            LG_Data = ""
            If Not IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\syrora.ini") Then Exit Function
            Dim Opath As String = INIunicodeDirect.DirectRead(Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\syrora.ini", "Listengenerator", "AppPath6", "", 1024)

            If Not IO.File.Exists(Opath & "\csp.ini") Then Exit Function
            Dim Ldata As String = INIunicodeDirect.DirectRead(Opath & "\csp.ini", "ListenGenerator", "Pfad", "", 1024)
            If Not IO.Directory.Exists(Ldata) Then Exit Function


            Dim Summe As Integer = 0
            Dim I As Integer = 0
            Dim Sn As String = ""
            Dim MNr As String = ""
            Dim gfg As String = ""
            Dim hj As String = ""

            ' The paths are handed back before any license check, so they are filled even when the
            ' result is False.
            LG_Prg = Opath
            LG_Data = Ldata

            Try
                Sn = GetVolumeSerialNumber("c")
                ' A serial such as "1A2B3C4D" becomes "1A2B-3C4D".
                gfg = Microsoft.VisualBasic.Left(Sn, 4) & "-" & Microsoft.VisualBasic.Right(Sn, 4)
                ' The key name includes the trimmed machine name, so each computer reads its own
                ' entry.
                hj = INIunicodeDirect.DirectRead(Opath & "\csp.ini", "ListenGenerator", "LizenzV6-" & Environment.MachineName.Trim, "", 1024)

                If Len(hj) > 1 And Len(gfg) > 1 Then
                    Summe = 0
                    For I = 1 To Len(gfg)
                        ' For character code c each term simplifies to 2c²+40c-40; for example '1'
                        ' (49) adds 6722. The total is then compared as decimal text with the
                        ' stored value.
                        Summe += Asc(Mid(gfg, I, 1)) * Asc(Mid(gfg, I, 1)) + (Asc(Mid(gfg, I, 1)) * Asc(Mid(gfg, I, 1)) + 40 * Asc(Mid(gfg, I, 1))) - 40
                    Next
                    If CStr(Summe) = hj Then
                        CheckLG = True
                        Exit Function
                    End If
                End If
            Catch ex As Exception
            End Try


            ' Reached when the machine key is absent, does not match or the first block threw.
            Try
                If Not IO.File.Exists(Ldata & "\lizenz.ini") Then Exit Function
                ' Doubled backslashes are collapsed and case is lowered, so differently written
                ' forms of the same folder give the same key.
                Sn = Replace(Ldata, "\\", "\", , , vbTextCompare)
                Sn = LCase(Sn)
                If Len(Sn) < 8 Then Exit Function

                ' Every lll-th character is sampled from position 1; a 17-character path gives
                ' step 2 and nine samples, of which only the first eight are used below.
                Dim lll As Integer = Int(Len(Sn) / 8)
                MNr = ""
                For I = 1 To Len(Sn) Step lll
                    If MNr = "" Then MNr = Mid(Sn, I, 1) Else MNr = MNr & Mid(Sn, I, 1)
                Next
                ' The samples are reordered as 4,1,6,8, then a colon, then 2,3,5,7; the colon also
                ' counts in the sum.
                Sn = Mid(MNr, 4, 1)
                Sn = Sn & Mid(MNr, 1, 1)
                Sn = Sn & Mid(MNr, 6, 1)
                Sn = Sn & Mid(MNr, 8, 1)
                Sn = Sn & ":" & Mid(MNr, 2, 1)
                Sn = Sn & Mid(MNr, 3, 1)
                Sn = Sn & Mid(MNr, 5, 1)
                Sn = Sn & Mid(MNr, 7, 1)
                gfg = Sn

                hj = INIunicodeDirect.DirectRead(Ldata & "\lizenz.ini", "Admin", "LizenzV6", "", 1024)

                If Len(hj) > 1 And Len(gfg) > 1 Then
                    Summe = 0
                    For I = 1 To Len(gfg)
                        Summe += Asc(Mid(gfg, I, 1)) * Asc(Mid(gfg, I, 1)) + (Asc(Mid(gfg, I, 1)) * Asc(Mid(gfg, I, 1)) + 40 * Asc(Mid(gfg, I, 1))) - 40
                    Next
                    If CStr(Summe) = hj Then
                        CheckLG = True
                    End If
                End If
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Function

    Private Function GetVolumeSerialNumber(Optional ByVal VolumeID As String = "c") As String
        Dim strName As String = ""
        Try
            ' The drive letter is lowered and given a colon, and the first non-empty serial is
            ' kept.
            Dim Obj As ObjectQuery = New ObjectQuery("select * from Win32_LogicalDisk where name = '" & VolumeID.ToLower & ":'")
            Dim searcher = New ManagementObjectSearcher(Obj)
            Dim queryCollection As ManagementObjectCollection = searcher.Get
            For Each m As ManagementObject In queryCollection
                strName = m("VolumeSerialNumber").ToString().Trim
                If Not strName = "" Then Exit For
            Next
            ' Pads shorter serials on the left and keeps only the last eight characters of longer
            ' ones.
            strName = Microsoft.VisualBasic.Right("00000000" & strName, 8)
        Catch ex As Exception
            strName = "00000000"
        End Try
        Return strName
    End Function

    Private Sub VorlagenPfad_MouseDown(sender As Object, e As MouseEventArgs) Handles VorlagenPfad.MouseDown
        On Error Resume Next

        ' Nothing is opened unless both folders exist.
        If IO.Directory.Exists(LG_Data) = False OrElse IO.Directory.Exists(LG_Prg) = False Then Exit Sub

        ' The subfolder is created on demand so the left-click target exists.
        If IO.Directory.Exists(LG_Data & "\PelneLio") = False Then
            IO.Directory.CreateDirectory(LG_Data & "\PelneLio")
        End If

        Dim startInfo2 As New System.Diagnostics.ProcessStartInfo
        ' The right button opens the program folder and any other button opens the data subfolder;
        ' shell execution lets a folder path open in the shell.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            startInfo2.FileName = LG_Prg
        Else
            startInfo2.FileName = LG_Data & "\PelneLio"
        End If
        startInfo2.Arguments = ""
        startInfo2.UseShellExecute = True
        startInfo2.WindowStyle = ProcessWindowStyle.Normal
        Dim procBil2 As Process = Process.Start(startInfo2)
    End Sub

    Private Sub syrora_Click(sender As Object, e As EventArgs) Handles L301.Click
        On Error Resume Next
        ' Errors from starting the shell handler are ignored.
        Process.Start("https://www.softwarehaus.example")
    End Sub

End Class
