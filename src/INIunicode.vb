Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Wraps the kernel32 profile functions for one INI file. Writes first make sure the file is UTF-16
''' with a byte order mark. The W profile functions write UTF-16 only into a file that already
''' starts with that mark, and write ANSI otherwise.
''' </summary>
Class INIunicode


#Region "API Deklarationen"

    ''' <summary>
    ''' Declare passes a ByVal String as a buffer that the API fills in place. Callers must size it
    ''' with Space first and then cut it to the returned length.
    ''' </summary>
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpSchlüsselName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionW" (ByVal Section As String, ByVal sReturnedString As String, ByVal lSize As Integer, ByVal FileName As String) As Integer
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' This uses the same entry point as WritePrivateProfileStringW. The two zeros arrive as a null
    ''' key and a null value, which removes the whole section with all its keys.
    ''' </summary>
    Private Declare Unicode Function DeletePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal Section As String, ByVal NoKey As Integer, ByVal NoSetting As Integer, ByVal FileName As String) As Integer

#End Region

    'Attribute
#Region "Attribute"

    Private m_Pfad As String
    Public Property Pfad() As String
        Get
            Return m_Pfad
        End Get
        Set(ByVal Value As String)
            m_Pfad = Value
            ' A new path has not been checked yet, so the next write checks and converts again.
            m_isUnicode = False
        End Set
    End Property

    Private m_isUnicode As Boolean = False

#End Region

    'Öffentliche Funktionen
#Region "Public functions"

    ''' <summary>
    ''' Erstellt eine Instanz der Klasse und setzt den Pfad zur Ini Datei
    ''' </summary>
    ''' <param name="Pfad_der_ini">Gibt den Pfad zur Ini Datei(Unicode) an</param>
    Sub New(ByVal Pfad_der_ini As String)
        Me.Pfad = Pfad_der_ini
        m_isUnicode = False
    End Sub

    ''' <summary>Lesen Sie ein Wert aus einer Ini Datei</summary>
    ''' <param name="Sektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="Schlüssel">Name des Schlüssels der ausgelesen werden soll</param>
    ''' <param name="Standardwert">Optional. Gibt den Standardwert an, der verwendet werden soll, wenn kein Eintrag zu finden ist.</param>
    ''' <param name="BufferSize">Optional.Standard ist 1024.Legt die größe des Puffers fest. Dieser stellt immer die Größe des von der API gefundenen Eintrages dar.Stimmt die Größe nicht,wird der falsche Wert angezeigt.Der Schlüssel ist dann abgeschnitten.Sie können bei Bedarf die BufferSize vergrößern.</param>
    ''' <returns>Gibt den Wert des Schlüssel in der Inidatei zurück</returns>
    Function WertLesen(ByVal Sektion As String, ByVal Schlüssel As String, Optional ByVal Standardwert As String = "", Optional ByVal BufferSize As Integer = 1024) As String
        ' With On Error Resume Next a failing step just continues, so ret still holds the default.
        On Error Resume Next
        Dim ret As String = Standardwert
        If m_Pfad = "" Then Return ret
        If Not System.IO.File.Exists(m_Pfad) Then Return ret

        Dim sReturn As String = Space(BufferSize)
        Dim lSize As Integer
        ' The result counts the copied characters without the terminating null. A longer value is
        ' cut to BufferSize - 1 characters.
        lSize = GetPrivateProfileString(Sektion, Schlüssel, Standardwert, sReturn, BufferSize, m_Pfad)
        ret = Left(sReturn, lSize)
        ' A key that exists with an empty value also yields Standardwert.
        If ret = "" Then ret = Standardwert
        Return ret
    End Function

    ''' <summary>Schreiben sie einen Wert in eine Ini Datei Sektion Schlüssel und Wert schreiben.Soll der Schlüssel gelöscht werden geben Sie als Wert "" an.</summary>
    ''' <param name="Sektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="Schlüssel">Name des Schlüssels der geschrieben werden soll</param>
    ''' <param name="Wert">Wert welcher in den Schlüssel geschrieben werden soll. Soll der Schlüssel gelöscht werden geben Sie als Wert "" an.</param>
    ''' <returns>Gibt als Boolean den Wert true oder false zurück. Fehleingaben prüfen!</returns>
    Function WertSchreiben(ByVal Sektion As String, ByVal Schlüssel As String, ByVal Wert As String) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        If m_Pfad = "" Then Return ret

        ' Reading works on ANSI files too, so only writes convert. The flag limits the check to
        ' the first write per path. If the check fails, the flag stays False and the next write
        ' tries again.
        If m_isUnicode = False Then convertANSI2UNICODE()


        Dim lSize As Integer
        lSize = WritePrivateProfileString(Sektion, Schlüssel, Wert, m_Pfad)
        ' Any nonzero API result counts as success.
        ret = CBool(lSize)
        Return ret
    End Function

    ''' <summary>Löscht einen Schlüssel aus der Ini Datei</summary>
    ''' <param name="Sektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="Schlüssel">Name des Schlüssels welcher gelöscht werden soll</param>
    ''' <returns>Gibt als Boolean den Wert true oder false zurück. Fehleingaben prüfen!</returns>
    Function SchlüsselLöschen(ByVal Sektion As String, ByVal Schlüssel As String) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        If m_Pfad = "" Then Return ret

        Dim lSize As Integer
        ' A null value makes the API remove the key. Unlike WertSchreiben, this does not check or
        ' convert the encoding.
        lSize = WritePrivateProfileString(Sektion, Schlüssel, Nothing, m_Pfad)
        ret = CBool(lSize)
        Return ret
    End Function

    ''' <summary>
    ''' Gibt ein Array mit allen vorhandenen Sektionen zurück
    ''' </summary>
    ''' <returns>Gibt ein String Array zurück</returns>
    Function SektionenLesen(Optional ByVal BufferSize As Integer = 1024) As String()
        On Error Resume Next
        ' Splitting an empty string gives one empty element, so an empty result is {""}, never a
        ' zero-length array.
        Dim ret As String() = "".Split(ControlChars.NullChar)
        If m_Pfad = "" Then Return ret
        If Not System.IO.File.Exists(m_Pfad) Then Return ret

        Dim sReturn As String = Space(BufferSize)
        Dim lSize As Integer
        ' A null section and key make the API list all section names, each ending in a null. lSize
        ' leaves out only the last null, so "A\0B\0" splits into {"A", "B", ""}.
        lSize = GetPrivateProfileString(Nothing, Nothing, "", sReturn, BufferSize, m_Pfad)
        Dim Zeichenkette As String = Left(sReturn, lSize)
        ret = Zeichenkette.Split(ControlChars.NullChar)
        Return ret
    End Function

    ''' <summary>
    ''' Sektionen Umbenennung
    ''' </summary>
    ''' <param name="OldSchlüssel">Gibt den Name der umzubenennenden Sektion an</param>
    ''' <param name="NewSchlüssel">Gibt den Name der Umbenennung an</param>
    ''' <returns>Gibt boolsch zurück "True" oder "False"</returns>
    Function SektionRename(ByVal OldSchlüssel As String, ByVal NewSchlüssel As String) As Boolean
        On Error Resume Next
        ' ret starts True, so a missing path or file still reports success.
        Dim ret As Boolean = True
        If m_Pfad = "" Then Return ret
        If Not System.IO.File.Exists(m_Pfad) Then Return ret

        If m_isUnicode = False Then convertANSI2UNICODE()

        ' The file is UTF-16 after the conversion above. CompareMethod.Text matches
        ' case-insensitively, and every occurrence of "[Old]" is replaced, also inside values.
        System.IO.File.WriteAllText(m_Pfad, Replace(System.IO.File.ReadAllText(m_Pfad, System.Text.Encoding.Unicode), "[" & OldSchlüssel & "]", "[" & NewSchlüssel & "]", 1, -1, CompareMethod.Text), System.Text.Encoding.Unicode)
        ' A failed read or write reports False.
        If Err.Number <> 0 Then ret = False
        Return ret
    End Function

    ''' <summary>
    ''' Funktion weil MQTO leere Zeile verlangt
    ''' </summary>
    Function AddEmptyRowAtEnd(ByVal Sektion As String) As Boolean
        On Error Resume Next
        Dim ret As Boolean = True
        If m_Pfad = "" Then Return ret

        If m_isUnicode = False Then convertANSI2UNICODE()

        ' The placeholder key goes through the API so it lands at the end of the section. Removing
        ' its text afterwards leaves an empty line there. An existing key named EMPTY in that
        ' section is overwritten and then removed as well.
        Dim key As String = "EMPTY"
        Dim lSize As Integer
        lSize = WritePrivateProfileString(Sektion, key, "EMPTY|EMPTY", m_Pfad)
        ' ret reflects only the API write. The replacement below reads with Encoding.Default, but
        ' ReadAllText honours the byte order mark, so the converted file is read as UTF-16.
        ' CompareMethod.Binary removes only the exact upper-case text.
        ret = CBool(lSize)

        'das interne leere Rückgabefeld muss Stringlos sein damit komma getrennte Zeilen im mqto gededen werden!'
        System.IO.File.WriteAllText(m_Pfad, Replace(System.IO.File.ReadAllText(m_Pfad, System.Text.Encoding.Default), key & "=" & "EMPTY|EMPTY", "", 1, -1, CompareMethod.Binary), System.Text.Encoding.Unicode)

        Return ret
    End Function

    ''' <summary>
    ''' Test, ob die abgefragte Sektion existiert.
    ''' </summary>
    ''' <param name="Sektion">Name der Sektion in der Ini Datei</param>
    ''' <param name="BufferSize">Optional. Standard ist 1024.Legt die Größe des Puffers fest. Dieser stellt immer die Größe des 
    ''' von der API gefundenen Eintrages dar.Stimmt die Größe nicht,
    ''' wird der falsche Wert angezeigt. Der Schlüssel ist dann abgeschnitten. Sie können bei Bedarf die BufferSize changen.</param>
    ''' <returns>Gibt als Boolean True oder False zurück.</returns>
    Public Function SektionExist(ByVal Sektion As String, Optional ByVal BufferSize As Integer = 1024) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        ' Both names are trimmed and compared case-insensitively. A blank name is never found.
        If Sektion.Trim = "" Then Return ret
        If m_Pfad = "" Then Return ret
        If Not System.IO.File.Exists(m_Pfad) Then Return ret

        Dim sReturn As String = Space(BufferSize)
        Dim lSize As Integer
        ' A name lying beyond BufferSize characters of the listing is cut off and not found.
        lSize = GetPrivateProfileString(Nothing, Nothing, "", sReturn, BufferSize, m_Pfad)
        Dim Zeichenkette As String = Left(sReturn, lSize)
        Dim s() As String = Zeichenkette.Split(ControlChars.NullChar)

        For i As Integer = 0 To UBound(s)
            If s(i).Trim() = "" Then Continue For
            If s(i).Trim.ToLower = Sektion.Trim.ToLower Then
                ret = True
                Exit For
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Returns the raw lines after the header of nSektion up to the next header, including comments
    ''' and blank lines. Returns Nothing when the path is empty, the file is missing, the header is
    ''' absent or reading fails.
    ''' </summary>
    Public Function SektionArray(nSektion As String) As String()

        Dim ret As String() = Nothing

        Try

            If m_Pfad <> "" AndAlso IO.File.Exists(m_Pfad) Then

                ret = IO.File.ReadAllLines(m_Pfad, Encoding.Unicode)
                ' The header must match the whole line, case-insensitively, with no surrounding
                ' spaces.
                Dim gefunden As Integer = Array.FindIndex(ret, Function(s) s.ToLower = "[" & nSektion.ToLower & "]")


                If gefunden > -1 Then

                    ' Searching the reversed array finds the last header of that name, and its
                    ' index equals the number of lines after it. Example:
                    ' {"[A]","x=1","[B]","y=2"} for B reverses to {"y=2","[B]","x=1","[A]"}. The
                    ' index is 1, so cutting to 1 and reversing back leaves {"y=2"}.
                    Array.Reverse(ret)
                    gefunden = Array.FindIndex(ret, Function(s) s.ToLower = "[" & nSektion.ToLower & "]")

                    If gefunden <= UBound(ret) Then Array.Resize(ret, gefunden)
                    Array.Reverse(ret)

                    ' Without a following header, every line to the end of the file stays.
                    gefunden = Array.FindIndex(ret, Function(s) s.StartsWith("[") AndAlso s.EndsWith("]"))
                    If gefunden > -1 Then Array.Resize(ret, gefunden)

                Else
                    Return Nothing
                End If

            End If


            Return ret
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the trimmed rest of the first line that starts with nKey &amp; "=", trimmed and
    ''' case-insensitive. The search runs from nStartID to nStartID + nMaxCounter, clamped to the
    ''' last index. Example: nStartID 2 and nMaxCounter 3 scan indices 2 to 5. "key = v" does not
    ''' match because of the space before "=". Returns "" when nothing matches.
    ''' </summary>
    Public Function WertArray(ByVal nSortedArray As String(), ByVal nKey As String, ByRef nStartID As Integer, ByVal nMaxCounter As Integer, nMaxTrueFalse As Boolean) As String
        On Error Resume Next
        Dim ret As String = ""
        nKey &= "="

        nMaxCounter = nStartID + nMaxCounter
        If nMaxCounter > UBound(nSortedArray) Then nMaxCounter = UBound(nSortedArray)

        For i As Integer = nStartID To nMaxCounter

            If Left(nSortedArray(i).Trim, nKey.Length).ToLower = nKey.ToLower Then
                ' With nMaxTrueFalse, nStartID moves past the hit so the next call continues
                ' behind it. Otherwise, or when nothing matches, it stays unchanged.
                If nMaxTrueFalse Then nStartID = i + 1

                ret = Right(nSortedArray(i).Trim, nSortedArray(i).Trim.Length - nKey.Length).Trim
                Exit For
            End If

        Next

        Return ret
    End Function

    ''' <summary>
    ''' Gibt ein Array mit allen Schlüssel und Werten der angegebenen Sektion zurück 
    ''' </summary>
    ''' <param name="BufferSize">Optional. Standard ist 65536. Legt die Größe des Puffers fest</param>
    ''' <returns>Gibt ein Array zurück</returns>
    Function SektionGetLines(ByVal Sektion As String, Optional ByVal BufferSize As Integer = 65536) As Array
        On Error Resume Next
        ' The result always begins with this empty element, so section lines follow from index 1.
        Dim ret As String() = "".Split(ControlChars.NullChar)
        If m_Pfad = "" OrElse Not System.IO.File.Exists(m_Pfad) Then Return ret

        Dim sReturn As String = Space(BufferSize)
        Dim lSize As Integer
        ' The API returns key=value lines separated by nulls. lSize counts the characters without
        ' the final null.
        lSize = GetPrivateProfileSection(Sektion, sReturn, BufferSize, m_Pfad)
        Dim Zeichenkette As String = sReturn
        Dim Zeilen As String() = Zeichenkette.Split(ControlChars.NullChar)


        If lSize > 0 And Not lSize = 1048574 Then
            Dim AnzZeichen As Long = BufferSize
            Dim ZeilenCount As Integer = 0
            ' AnzZeichen starts at BufferSize, so the loop runs until the non-empty lines plus one
            ' null each add up to lSize.
            Do While AnzZeichen < (BufferSize + lSize)
                Dim str As String = Zeilen(ZeilenCount)
                If str.Length > 0 Then
                    AnzZeichen += str.Length + 1
                    ' A line starting with ten dashes ends the read, and later lines are dropped.
                    If Left(str, Len("----------")) = "----------" Then Exit Do
                    If str.Substring(0, 1) <> ";" AndAlso Trim(str) <> "" Then
                        If str.Contains("=") Then
                            'erstelle eine neue Zeile
                            ReDim Preserve ret(UBound(ret) + 1)
                            ret(UBound(ret)) = Trim(str)
                        End If
                    End If

                End If
                ZeilenCount += 1
            Loop
        End If
        Return ret
    End Function

    ''' <summary>Löscht eine Sektion aus der Ini Datei mit Schlüsseln und Werten</summary>
    ''' <param name="Sektion">Name der Sektion welche gelöscht werden soll</param>
    ''' <returns>Gibt als Boolean den Wert true oder false zurück. Fehleingaben prüfen!</returns>
    Function SektionLöschen(ByVal Sektion As String) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        If m_Pfad = "" Then Return ret

        Dim lSize As Integer
        ' No encoding check is made before this write.
        lSize = DeletePrivateProfileSection(Sektion, 0, 0, m_Pfad)
        ret = CBool(lSize)
        Return ret
    End Function

    ''' <summary>Sichert die Ini Datei als Backup in eine andere Datei</summary>
    ''' <param name="ZielDatei">Pfad der Datei zum Ziel der Sicherung</param>
    ''' <returns>Gibt als Boolean den Wert true oder false zurück. Fehleingaben prüfen!</returns>
    Function BackupAnlegen(ByVal ZielDatei As String) As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        If m_Pfad = "" Then Return ret

        'Sicherungsdatei löschen
        On Error Resume Next
        ' Errors are swallowed, so the Exists checks are the only success signal. A target that
        ' survives deletion returns False, and success means the copy exists afterwards.
        If System.IO.File.Exists(ZielDatei) Then System.IO.File.Delete(ZielDatei)

        'Überprüfungsdurchlauf legt fest ob der Löschvorgang gelungen ist oder nicht
        If System.IO.File.Exists(ZielDatei) Then Return ret

        'Datei kopieren
        System.IO.File.Copy(m_Pfad, ZielDatei, True)

        If System.IO.File.Exists(ZielDatei) Then ret = True
        Return ret
    End Function

    ''' <summary>Löscht die Ini Datei</summary>
    ''' <returns>Gibt als Boolean den Wert true oder false zurück. Fehleingaben prüfen!</returns>
    Function DateiLöschen() As Boolean
        On Error Resume Next
        Dim ret As Boolean = False
        If m_Pfad = "" Then Return ret

        On Error Resume Next
        ' This also returns True when the file never existed.
        If System.IO.File.Exists(m_Pfad) Then System.IO.File.Delete(m_Pfad)

        'Überprüfungsdurchlauf legt fest ob der Löschvorgang gelungen ist oder nicht
        If Not System.IO.File.Exists(m_Pfad) Then ret = True
        Return ret
    End Function

#End Region

    'Private Funktions oder Subs
#Region "Private functions"


    'überprüfen ob Datei Ansi oder Unicode. BOM-Kennung ein Ansi wird als Unicode umgewandelt 
    Private Function convertANSI2UNICODE() As Integer
        Dim ret As Integer = -2    'Quellcodetransparenz  -1=Ansi Exception / 0=Kein Lesevorgang da Position im aktuellen Array [0] = etiquette / 1=Erstellung neuer Unicode Datei / 2=Umwandlung von Ansi zu Unicode 
        Try
            If Not System.IO.File.Exists(m_Pfad) Then
                ' Closing the writer with nothing written still emits the UTF-16 byte order mark,
                ' which keeps later API writes in UTF-16.
                Using wr As New IO.StreamWriter(m_Pfad, True, Encoding.Unicode)
                    wr.Write("")
                    wr.Close()
                    m_isUnicode = True  'neue Datei wird als Unicode erstellt daher isUnicode = true
                    ret = 1
                End Using
            Else
                Dim isUn As Boolean = True
                Using wr As New IO.StreamReader(m_Pfad, True)
                    ' CurrentEncoding reflects the byte order mark only after the first read.
                    wr.ReadLine()   'liefert die ersten 1024 Byte oder so. ReadKey ist ein schlechtes Beispiel und liefert nicht das ANSI oder Unicode Ergebniss aus
                    If Not wr.CurrentEncoding.EncodingName.ToLower = "Unicode".ToLower Then
                        isUn = False
                    End If
                End Using
                ' Any file not detected as UTF-16 little-endian is rewritten: a file without a
                ' mark, UTF-8 with a mark, or big-endian UTF-16. ReadAllText still honours a mark,
                ' so UTF-8 and big-endian text keep their characters.
                If Not isUn Then   'Datei liegt als Ansi vor und muss in Unicode umgewandelt werden
                    IO.File.WriteAllText(m_Pfad, IO.File.ReadAllText(m_Pfad, System.Text.Encoding.Default), System.Text.Encoding.Unicode)
                    m_isUnicode = True
                    ret = 2
                Else
                    m_isUnicode = True
                    ret = 0
                End If
            End If

            Return ret
        Catch ex As Exception
            Return -1
        End Try

    End Function

#End Region

End Class
