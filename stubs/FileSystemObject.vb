' Stand-in for Windows' COM object Scripting.FileSystemObject, which cannot be had here.
' Mono's CreateObject makes this class by its ProgId; it holds the one member the program calls.
<Runtime.InteropServices.ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    Public Function FileExists(lfilnm As String) As Boolean
        Return IO.File.Exists(lfilnm)
    End Function

End Class
