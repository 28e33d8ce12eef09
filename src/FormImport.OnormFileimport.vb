Imports syrora.ExtendedTools.DataTableUtility
Imports syrora.PelneLio.ImportFunctions
Imports syrora.ExtendedTools.CSVDelimiter
#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

Partial Friend Class FormImport
    Inherits Form


    ' -------------------------------
    ' -------- ONORM-Files ----------
    Private Sub ONORMFileimport()

        ' Resume Next also covers the case bodies: if a LanguageAttribute lookup inside a MsgBox
        ' call fails, that MsgBox is skipped, so the window can end up hidden with no message
        ' shown.
        On Error Resume Next
        ' Errors are not passed to the caller because of On Error Resume Next. Only codes -7 to 0
        ' hide the window and show a message. Code 1 and any unlisted value do nothing, so the
        ' window stays open.
        Select Case ONORM2Datatable(ONORM_File)
            ' ONORM2Datatable returns -7 after it finds WBS or KEY values that occur more than
            ' once, and stores them in UniqueWBS and UniqueKEY one per CrLf-separated line.
            Case -7
                Me.Hide()
                Dim output As String = LanguageAttribute(20)
                ' Each heading and list is added only when non-empty. If both are empty, a -7
                ' shows only LanguageAttribute(20).
                If UniqueWBS <> "" Then
                    ' The list already separates its values with CrLf, so two duplicate WBS values
                    ' "A" and "B" appear as two lines under heading 41.
                    output = output & vbNewLine & LanguageAttribute(41) & vbNewLine & UniqueWBS
                End If
                If UniqueKEY <> "" Then
                    output = output & vbNewLine & LanguageAttribute(42) & vbNewLine & UniqueKEY
                End If
                ' OkOnly, DefaultButton1 and ApplicationModal are zero-valued flags, so this style
                ' gives the same box as the other cases.
                MsgBox(output, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' Codes -6 to -1 share the same first two texts and differ only in the last
            ' LanguageAttribute index.
            Case -6
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(24), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORMeinlesen returned -2 because it caught an exception while loading or importing.
            Case -5
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(23), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORMeinlesen returned -1 because ONORMimp reported failure.
            Case -4
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(25), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORMeinlesen returned 0 because the attribute check gave an error text or no
            ' countable nodes were found.
            Case -3
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(26), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORMread.xml was missing after the line-by-line rewrite.
            Case -2
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(27), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORMcopy.xml was missing after the namespaces were stripped.
            Case -1
                Me.Hide()
                MsgBox(LanguageAttribute(99) & vbNewLine & LanguageAttribute(21) & " " & LanguageAttribute(28), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' ONORM2Datatable returns 0 for any exception it caught, so no detail text is added to
            ' the message.
            Case 0
                Me.Hide()
                MsgBox(LanguageAttribute(99), MsgBoxStyle.OkOnly + MsgBoxStyle.Information + MsgBoxStyle.DefaultButton1 + MsgBoxStyle.ApplicationModal + MsgBoxStyle.MsgBoxSetForeground, "Nordwerk Interface: " & LanguageAttribute(65))
                Exit Select
            ' 1 means success, and ONORM2Datatable has set nResult to Import.xml's path if that
            ' file was written.
            Case 1
        End Select
    End Sub

End Class
