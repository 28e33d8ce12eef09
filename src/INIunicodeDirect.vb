Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Stateless variant that takes the path on every call. No flag is kept, so every write checks the
''' encoding again.
''' </summary>
Module INIunicodeDirect

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>Direktes Setzen eines Schlüssel und Wert in eine Ini Datei</summary>
    ''' <param name="nFileName">Name der Incidatei</param>
    ''' <param name="nSektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="nKey">Name des Schlüssels</param>
    ''' <param name="nValue">wert des Schlüssels</param>
    ''' <returns>Gibt als Long den Wert korrekt geschrieben:=1 / einen Wert kleiner 0 zurück. Fehleingaben prüfen!</returns>
    Function DirectWrite(ByVal nFileName As String, ByVal nSektion As String, ByVal nKey As String, ByVal nValue As String) As Long
        On Error Resume Next
        Dim ret As Long = 0
        ' The conversion result is ignored, and the write is tried even after a failed check (-1).
        convertANSI2UNICODE(nFileName)
        ' Returns the raw API result: nonzero on success, 0 on failure. It stays 0 when an error
        ' is swallowed.
        ret = WritePrivateProfileString(nSektion, nKey, nValue, nFileName)
        Return ret
    End Function

    ''' <summary>Lesen Sie ein Wert aus einer Ini Datei</summary>
    ''' <param name="nFile">Pfad zur Ini Datei(Unicode)</param>
    ''' <param name="nSektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="nKey">Name des Schlüssels der ausgelesen werden soll</param>
    ''' <param name="nDefault">Optional. Gibt den Standardwert an, der verwendet werden soll, wenn kein Eintrag zu finden ist.</param>
    ''' <param name="nBufferSize">Optional. Standard ist 1024. Legt die größe des Puffers fest. Dieser stellt immer die Größe des von der API gefundenen Eintrages dar. Stimmt die Größe nicht,
    ''' wird der falsche Wert angezeigt. Der Schlüssel ist dann abgeschnitten. Sie können bei Bedarf die BufferSize vergrößern</param>
    ''' <returns>Gibt den Wert des Schlüssel in der Inidatei zurück</returns>
    Function DirectRead(ByVal nFile As String, ByVal nSektion As String, ByVal nKey As String, Optional ByVal nDefault As String = "", Optional ByVal nBufferSize As Integer = 1024) As String
        On Error Resume Next
        Dim ret As String = nDefault
        If Not System.IO.File.Exists(nFile) Then Return ret

        Dim sReturn As String = Space(nBufferSize)
        Dim lSize As Integer
        ' Unlike WertLesen, an existing key with an empty value returns "". nDefault comes back
        ' only when the key or section is missing.
        lSize = GetPrivateProfileString(nSektion, nKey, nDefault, sReturn, nBufferSize, nFile)
        ret = Left(sReturn, lSize)
        Return ret
    End Function

    'überprüfen ob Datei Ansi oder Unicode. BOM-Kennung ein Ansi wird als Unicode umgewandelt 
    Private Function convertANSI2UNICODE(ByVal nFile As String) As Integer
        Dim ret As Integer = -2    'Quellcodetransparenz  -1=Ansi Exception / 0=Kein LesevORgang da Position im aktuellen Array [0] = etiquette / 1=Erstellung neuer Unicode Datei / 2=Umwandlung von Ansi zu Unicode 
        Try
            If Not System.IO.File.Exists(nFile) Then
                ' Closing the writer still emits the UTF-16 byte order mark, so later API writes
                ' stay UTF-16.
                Using wr As New IO.StreamWriter(nFile, True, Encoding.Unicode)
                    wr.Write("")
                    wr.Close()
                    ret = 1
                End Using
            Else
                Dim isUn As Boolean = True
                Using wr As New IO.StreamReader(nFile, True)
                    ' Detection happens on this first read. Any result other than UTF-16
                    ' little-endian leads to a rewrite below.
                    wr.ReadLine()   'liefert die ersten 1024 Byte oder so. ReadKey ist ein schlechtes Beispiel und liefert nicht das ANSI oder Unicode Ergebniss aus
                    If Not wr.CurrentEncoding.EncodingName.ToLower = "Unicode".ToLower Then
                        isUn = False
                    End If
                End Using
                If Not isUn Then   'Datei liegt als Ansi vor und muss in Unicode umgewandelt werden
                    IO.File.WriteAllText(nFile, IO.File.ReadAllText(nFile, System.Text.Encoding.Default), System.Text.Encoding.Unicode)
                    ret = 2
                Else
                    ret = 0
                End If
            End If

            Return ret
        Catch ex As Exception
            Return -1
        End Try
    End Function

End Module
