' Runs the GAEB file import through GAEB2Datatable and turns its integer result into a message box
' for the user, hiding the form first in each handled case. Codes -10 through 0 each build their
' message from LanguageAttribute texts; any other result shows nothing. ImportFehlerNr is read
' only when composing the -8 and -7 messages.
Partial Class FormImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-level number whose text is substituted for the %1% placeholder in the -8 and -7
    ''' messages.
    ''' </summary>
    Dim ImportFehlerNr As Long

    Private Sub GAEBFileimport()
        ' A runtime error in a statement is skipped and execution continues with the next one, so
        ' a failing lookup or message does not abort the routine.
        On Error Resume Next


        Select Case GAEB2Datatable(GAEB_File)
            Case -10
                Me.Hide()
                ' Answering No clears nResult to an empty string; Yes leaves it as it was.
                If MsgBox(LanguageAttribute(84) & vbNewLine & vbNewLine & LanguageAttribute(85), vbQuestion Or vbYesNo Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(86)) = vbNo Then
                    nResult = ""
                End If
            Case -9

                'Achtung: Leistungsverzeichnis kann nicht mehrfach importiert werden 
                Me.Hide()
                ' Base message; the WBS and KEY texts are appended only when non-empty, each under
                ' its own heading line.
                Dim szMesg As String = LanguageAttribute(99)
                If UniqueWBS <> "" Then
                    szMesg = szMesg & vbNewLine & LanguageAttribute(41) & vbNewLine & UniqueWBS
                End If
                If UniqueKEY <> "" Then
                    szMesg = szMesg & vbNewLine & LanguageAttribute(42) & vbNewLine & UniqueKEY
                End If
                MsgBox(szMesg, vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -8

                Me.Hide()
                ' %1% is replaced case-insensitively (vbTextCompare) by the number text, with any
                ' "####" in it turned into a line break; the placeholder is looked for in texts 21
                ' and 22.
                MsgBox(LanguageAttribute(20) & vbNewLine & Replace(LanguageAttribute(21) & " " & LanguageAttribute(22).ToString, "%1%", ImportFehlerNr.ToString.Replace("####", vbNewLine), 1, -1, vbTextCompare), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -7

                Me.Hide()
                ' Unlike -8, the placeholder is appended after text 21 itself, so the number text
                ' always appears.
                MsgBox(LanguageAttribute(20) & vbNewLine & Replace(LanguageAttribute(21) & " %1%", "%1%", ImportFehlerNr.ToString.Replace("####", vbNewLine), 1, -1, vbTextCompare), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -6

                Me.Hide()
                ' Codes -6 to -1 share texts 20 and 21 and differ only in the final text appended.
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(24), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -5

                Me.Hide()
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(23), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -4

                Me.Hide()
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(25), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -3

                Me.Hide()
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(26), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -2

                Me.Hide()
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(27), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case -1

                Me.Hide()
                MsgBox(LanguageAttribute(20) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(28), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))

            Case 0
                Me.Hide()
                ' Zero shows only text 20.
                MsgBox(LanguageAttribute(20), vbInformation Or vbOKOnly Or vbMsgBoxSetForeground, "Fabrikam Interface: " & LanguageAttribute(65))
        End Select

    End Sub

End Class
