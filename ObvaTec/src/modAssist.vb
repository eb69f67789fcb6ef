Imports Microsoft.Win32

Module modAssist

    ''' <summary>
    ''' True when HKEY_CLASSES_ROOT has a top-level subkey named ext, in any letter case.
    ''' </summary>
    Function KnownExtension(ByVal ext As String) As Boolean
        Dim extList As New List(Of String)
        Dim regKey As String = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & ext
        Return Registry.ClassesRoot.GetSubKeyNames.Contains(ext, StringComparer.OrdinalIgnoreCase)
    End Function

End Module
