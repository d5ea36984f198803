' Recursively copies every value, keeping its value kind, and every subkey from one registry key
' into another.
Imports Microsoft.Win32

Public Module RegistryExtensions

    Public Sub CopyTo(source As RegistryKey, destination As RegistryKey)
        For Each valueName In source.GetValueNames()
            destination.SetValue(valueName, source.GetValue(valueName), source.GetValueKind(valueName))
        Next

        For Each subkeyName In source.GetSubKeyNames()
            ' Source opened read-only; CreateSubKey opens or creates the target. Values with
            ' matching names are overwritten and others are kept.
            Using subkeySource = source.OpenSubKey(subkeyName, False)
                Using subkeyDest = destination.CreateSubKey(subkeyName)
                    CopyTo(subkeySource, subkeyDest)
                End Using
            End Using
        Next
    End Sub
End Module
