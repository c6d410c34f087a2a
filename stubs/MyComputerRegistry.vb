' Stand-in for one member of Visual Basic's run-time library, My.Computer.Registry.GetValue: under
' Mono the library's GetValue keeps every key it opens for the life of the process and so never sees
' what another process writes later. This one opens the key, reads and closes it.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Registry As New RegistryReader
    End Class

    Friend Class RegistryReader
        ''' <summary>Reads a key under HKEY_CURRENT_USER, the one hive gpedit reads. Nothing for a missing
        ''' key, defaultValue for a missing value, as .NET answers.</summary>
        Public Function GetValue(keyName As String, valueName As String, defaultValue As Object) As Object
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyName.Substring(keyName.IndexOf("\"c) + 1))
                Return If(key Is Nothing, Nothing, key.GetValue(valueName, defaultValue))
            End Using
        End Function
    End Class
End Namespace
