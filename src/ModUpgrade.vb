''' <summary>
''' Checks a remote version number for TaxBrowser and, when it is not older than the one recorded
''' under the given folder, downloads and installs the executable. CheckBrowserVersion drives the
''' whole path. It reads the local version text, fetches the remote one through GetVersionNum, and
''' uses FindExistingProcess to deal with a running copy. It then downloads the new file and puts it
''' in place of the executable. The module fields hold state across calls, so later calls return at
''' once while iCheckedBrowser stays above zero.
''' </summary>
Module ModUpgrade
    ''' <summary>
    ''' Set to 1 once a check starts and stays set even when the network check or download fails, so
    ''' later calls in the same run do not retry.
    ''' </summary>
    Public iCheckedBrowser As Integer = 0
    ''' <summary>
    ''' Holds the result of FindExistingProcess: 0 for no match, the process ID for one match, or
    ''' the match count when several run.
    ''' </summary>
    Public iProcessID4Browser As Integer = 0
    'update TaxBrowser only
    Public Sub CheckBrowserVersion(ByVal sPath365 As String)
        If iCheckedBrowser > 0 Then
            Return
        End If

        ' Appends the trailing backslash so the relative parts below join correctly, e.g. C:\App
        ' becomes C:\App\Sys\locales\Ver12.txt.
        If Not sPath365.EndsWith("\") Then
            sPath365 += "\"
        End If
        Dim sVersionFile As String = sPath365 & "Sys\locales\Ver12.txt"
        ' Serves as the local version when no version file exists yet, so a first install still
        ' has something to compare against.
        Dim sVersionThis365 As String = "1.1"


        If My.Computer.FileSystem.FileExists(sVersionFile) Then
            sVersionThis365 = My.Computer.FileSystem.ReadAllText(sVersionFile)
        End If
        ' Marked before the network call, so even a timeout counts as a finished check.
        iCheckedBrowser = 1

        Dim sVersionNew365 As String = GetVersionNum("https://updates.example/Ver12.txt")
        If String.IsNullOrEmpty(sVersionNew365) Then Return
        If sVersionThis365 = sVersionNew365 Then Return '相同版本号不用升级
        If Not IsNumeric(sVersionNew365) Then Return
        ' A malformed local file is treated as the default version rather than blocking the
        ' upgrade.
        If Not IsNumeric(sVersionThis365) Then sVersionThis365 = "1.1"
        ' Compares the versions as numbers once the text check has passed. Local "1.1" and remote
        ' "1.2" go ahead, and so do "1.10" and "1.1", which differ as text but are equal as
        ' numbers.
        If CDbl(sVersionNew365) < CDbl(sVersionThis365) Then Return
        Dim sAppType1 As String = "TaxBrowser"
        Dim sExePath4 As String = sPath365 & "Sys\" & sAppType1 & ".exe"
        Dim sUrl4New As String = "https://downloads.example/TaxBrowser.exe"

        ' Tracks progress. 1 means the running copy was killed or the first backup delete failed,
        ' 2 means ready to download, 3 means downloaded, 4 means the replace failed and 5 means
        ' installed. Only 5 writes the version file.
        Dim iUpgradeStep4 As Short = 0
        With My.Computer.FileSystem


            If .FileExists(sExePath4) Then
                iProcessID4Browser = FindExistingProcess(sAppType1)
                If iProcessID4Browser > 0 Then
                    ' A value above 100 is taken as a process ID and killed after confirmation. A
                    ' smaller value means several instances are running, e.g. 3, and the user is
                    ' only asked to close them.
                    If iProcessID4Browser > 100 Then

                        If MsgBox("当前有运行" & sAppName & ",需要强制退出吗？", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "软件升级") = MsgBoxResult.Cancel Then
                            Exit Sub
                        Else
                            Try
                                Dim objProcess As Process
                                objProcess = Process.GetProcessById(iProcessID4Browser)
                                objProcess.Kill()
                                iUpgradeStep4 = 1
                            Catch ex As Exception
                                MsgBox(ex.Message, MsgBoxStyle.Critical, "Failed to quit " & sAppType1)
                            End Try
                        End If
                    Else
                        MsgBox("当前有运行" & sAppName & ",需要退出后才能升级更新", MsgBoxStyle.Information, "软件升级")
                    End If
                    ' Stops here unless the kill succeeded.
                    If iUpgradeStep4 = 0 Then Exit Sub
                End If
                Try
                    ' Clears read-only and similar attributes so the later overwrite by MoveFile
                    ' can succeed; a failure here is ignored.
                    IO.File.SetAttributes(sExePath4, IO.FileAttributes.Normal)
                Catch ex As Exception

                End Try

                ' The download lands in this side file first, so a failed download leaves the
                ' existing executable untouched.
                Dim sExePathBak As String = System.Windows.Forms.Application.StartupPath & "\" & sAppType1 & "0.bak"
                If .FileExists(sExePathBak) Then
                    Try
                        .DeleteFile(sExePathBak)
                        iUpgradeStep4 = 2
                    Catch ex As Exception
                        iUpgradeStep4 = 1
                    End Try
                    If iUpgradeStep4 = 1 Then
                        Try
                            IO.File.SetAttributes(sExePathBak, IO.FileAttributes.Normal)
                        Catch ex As Exception

                        End Try
                        ' Short pause before the second delete attempt after clearing attributes.
                        System.Threading.Thread.Sleep(200)
                        Try
                            My.Computer.FileSystem.DeleteFile(sExePathBak)
                            iUpgradeStep4 = 2
                        Catch ex As Exception
                            MsgBox("需要手动删除以下文件以升级更新:" & vbCrLf & vbCrLf & sExePath4, MsgBoxStyle.Critical)
                        End Try
                    End If
                Else
                    iUpgradeStep4 = 2
                End If
                If iUpgradeStep4 = 2 Then
                    Try
                        My.Computer.Network.DownloadFile(sUrl4New, sExePathBak)
                        iUpgradeStep4 = 3
                    Catch ex As Exception
                        MsgBox("请确保网络连接以完成软件下载与升级更新", MsgBoxStyle.Critical)
                    End Try

                    If iUpgradeStep4 = 3 Then
                        Try
                            My.Computer.FileSystem.MoveFile(sExePathBak, sExePath4, True)
                            iUpgradeStep4 = 5
                        Catch ex As Exception
                            iUpgradeStep4 = 4
                            MsgBox(ex.Message, MsgBoxStyle.Critical, "Failed to update " & sAppType1)
                        End Try
                    End If
                End If
            Else
                Try
                    ' With no existing executable, the file is downloaded straight to its final
                    ' path.
                    My.Computer.Network.DownloadFile(sUrl4New, sExePath4)
                    iUpgradeStep4 = 5
                Catch ex As Exception
                    iUpgradeStep4 = 3
                    MsgBox("请确保网络连接以完成软件下载与升级更新", MsgBoxStyle.Critical)
                End Try
            End If
        End With
        ' The new version is recorded only on success, so a failed upgrade is tried again on a
        ' later run.
        If iUpgradeStep4 = 5 Then
            My.Computer.FileSystem.WriteAllText(sVersionFile, sVersionNew365, False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the response body as text, or an empty string on any failure, which the caller
    ''' treats as no update available.
    ''' </summary>
    Private Function GetVersionNum(ByVal sURL As String) As String
        Dim oResponse As System.Net.HttpWebResponse
        Dim oRequest As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(sURL), System.Net.HttpWebRequest)
        oRequest.UserAgent = ".NET Framework Test Client"
        ' The 1500 ms limit keeps a slow server from stalling the caller for long.
        oRequest.Timeout = 1500
        Dim s As String = ""
        Dim iStep4 As Short = 0

        Try
            oResponse = DirectCast(oRequest.GetResponse(), System.Net.HttpWebResponse)
            iStep4 = 1
            s = New System.IO.StreamReader(oResponse.GetResponseStream(), System.Text.Encoding.Default).ReadToEnd()
        Catch ex As Exception
        Finally
            ' iStep4 shows that a response was obtained; it is closed only then, because after a
            ' failed request there is no response to close.
            If iStep4 > 0 Then oResponse.Close()
        End Try
        Return s
    End Function

    Public Function FindExistingProcess(ByVal sAppType1 As String) As Integer
        Dim iReturnPID As Integer
        Dim objProcessAry() As Process = System.Diagnostics.Process.GetProcessesByName(sAppType1)

        Select Case objProcessAry.Length
            Case Is < 1
                iReturnPID = 0
            Case 1
                iReturnPID = objProcessAry(0).Id
            Case Else
                iReturnPID = objProcessAry.Length
        End Select
        Return iReturnPID
    End Function


End Module
