' Stand-in for the Windows Script Host's WScript.Shell, which Form1.CreateMyShortcut makes with
' CreateObject. It has only what is called: CreateShortcut, and the shortcut's TargetPath,
' WorkingDirectory and Save. Save writes the shortcut file at its path, naming its target and folder.
<Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class WScriptShell
    Public Function CreateShortcut(ByVal sPath As String) As WScriptShortcut
        Return New WScriptShortcut With {.FullName = sPath}
    End Function
End Class

Public Class WScriptShortcut
    Public FullName As String = "", TargetPath As String = "", WorkingDirectory As String = ""

    Public Sub Save()
        IO.File.WriteAllText(FullName, "[Shortcut]" & vbCrLf & "TargetPath=" & TargetPath & vbCrLf & "WorkingDirectory=" & WorkingDirectory & vbCrLf)
    End Sub
End Class
