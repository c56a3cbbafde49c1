Imports System.IO

Module ModADS
    '检查文件是否有附属流，即文件是否需要解锁；否则第一次点击时将会有安全警告；第一次点击打开后，安全警告将被取消；
    'Windows uses the Zone.Identifier ADS to determine from which zone a file was downloaded (Copied/Moved as well).
    'Depending on the Zone, Windows then shows warning messages when you open files from remote and restricts access to the file.
    'https://www.codeproject.com/Articles/35995/How-To-Remove-The-Zone-Identifier-From-File-Metada

    'This works with Win XP and Win 7/Win8
    Private Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributes" (ByVal fileName As String) As Int32

    Private Declare Function DeleteFile Lib "kernel32" Alias "DeleteFile" (ByVal fileName As String) As Boolean

    Function Unlock4File(sDestiFile As String) As Int32
        'try to unlock the file by deleting its Zone.Identifier stream
        'return 2 if unlocked or nothing to unlock; 1 if the stream could not be deleted
        Try
            'make sure it's not read only
            File.SetAttributes(sDestiFile, File.GetAttributes(sDestiFile) And Not FileAttributes.ReadOnly)
            'wait a moment
            Threading.Thread.Sleep(300)
        Catch e As Exception
        End Try
        Dim sName As String = sDestiFile & ":Zone.Identifier"
        Dim fAttriFlags As Int16 = 0
        If GetFileAttributes(sName) = -1 Then
            sName &= ":$DATA"

            If GetFileAttributes(sName) >= 0 Then fAttriFlags = 1
        Else
            fAttriFlags = 1
        End If

        If fAttriFlags = 0 Then
            Unlock4File = 2 'already ok to begin with
        Else
            If DeleteFile(sName) Then
                Unlock4File = 2
            Else
                Unlock4File = 1
            End If
        End If
    End Function

End Module
