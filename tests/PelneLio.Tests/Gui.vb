Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs code that shows forms under Xvfb: a timer records and closes each message box and hands
''' every other open form to onForm, which may look at it and close it.
''' </summary>
Module Gui

    ''' <summary>The repository's examples folder, with the sample tenders and quantities.</summary>
    Friend ReadOnly Examples As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(Gui).Assembly.Location), "..", "..", "..", "..", "..", "examples"))

    Function Run(ByVal action As Action, Optional ByVal onForm As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick,
                Sub()
                    For Each openForm As Form In Application.OpenForms.Cast(Of Form).ToList
                        If openForm.GetType.FullName.Contains("MessageBox") Then
                            messages.Add(openForm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(openForm))
                            openForm.Close()
                        ElseIf onForm IsNot Nothing Then
                            onForm(openForm)
                        End If
                    Next
                End Sub
            timer.Start()
            action()
        End Using
        Return messages
    End Function

    ''' <summary>The [DE] texts as the start loads them from PelneLio.cul.</summary>
    Function Texts() As String()
        Return GetType(syrora.PelneLio.PlugIn).GetMethod("LanguageTexts", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New syrora.PelneLio.PlugIn, {"DE"})
    End Function

    Function NewTempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath, "PelneLioTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function DataFile(ByVal name As String) As String
        Return Path.Combine(Path.GetDirectoryName(GetType(Gui).Assembly.Location), "Data", name)
    End Function

End Module
