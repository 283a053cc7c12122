' Reads a string value from a registry key, checking the current user hive first and the local
' machine hive only if the key is absent there.
Option Explicit On
Module RegUtils


    Function GetRegString(ByRef RegKey As String, ByRef StrValue As String) As String
        Dim t As Microsoft.Win32.RegistryKey
        Dim sValue As String

        'first try HKCU
        t = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegKey, False)

        If Not t Is Nothing Then
            sValue = CStr(t.GetValue(StrValue))
            t.Close()
        Else
            ' A key that exists under HKCU but lacks the value still skips this fallback.
            t = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKey, False)
            If Not t Is Nothing Then
                sValue = CStr(t.GetValue(StrValue))
                t.Close()
            Else
                MsgBox("Registry Key not found!!", , "Error")
                sValue = ""
            End If

        End If

        GetRegString = sValue

    End Function


End Module
