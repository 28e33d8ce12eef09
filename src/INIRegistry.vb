Imports Microsoft.Win32

''' <summary>
''' Reads and writes string values in the registry (under Mono kept per user).
''' </summary>
Class INIRegistry

    Enum ERegistryPossibleRoots
        HKEY_CURRENT_USER
    End Enum

    Private Function RootKey(ByVal nRoot As ERegistryPossibleRoots) As RegistryKey
        Return Registry.CurrentUser
    End Function

    ''' <summary>The value as a string, or nDefault when the key or the value is missing.</summary>
    Function QueryValue(ByVal nRoot As ERegistryPossibleRoots, ByVal nKey As String, ByVal nName As String, ByVal nDefault As String) As String
        Using xKey As RegistryKey = RootKey(nRoot).OpenSubKey(nKey)
            If xKey Is Nothing Then Return nDefault
            Dim xValue As Object = xKey.GetValue(nName)
            If xValue Is Nothing Then Return nDefault
            Return xValue.ToString
        End Using
    End Function

    ''' <summary>Creates the key where needed and sets the value as a string.</summary>
    Sub CreateValue(ByVal nRoot As ERegistryPossibleRoots, ByVal nKey As String, ByVal nName As String, ByVal nValue As String)
        Using xKey As RegistryKey = RootKey(nRoot).CreateSubKey(nKey)
            xKey.SetValue(nName, nValue)
        End Using
    End Sub

End Class
