' Stand-in for the Windows Script Host's WScript.Shell, which has no COM here: under Mono, CreateObject("WScript.Shell")
' makes this class. It holds only what Form1 calls. Save writes the shortcut as a desktop entry that starts its target
' with Mono, as the README starts MMM.
<Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class WScriptShell
    Public Function CreateShortcut(Path As String) As Shortcut
        Return New Shortcut With {.Path = Path}
    End Function

    Public Class Shortcut
        Public Path, TargetPath As String
        Public WindowStyle As Integer

        Public Sub Save()
            IO.File.WriteAllText(Path, "[Desktop Entry]" & vbLf & "Type=Application" & vbLf & "Name=MMM" & vbLf &
                                 "Exec=env MONO_IOMAP=all mono """ & TargetPath.Replace("\", "/") & """" & vbLf)
        End Sub
    End Class
End Class
