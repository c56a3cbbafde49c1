Imports System.IO
Public Class Form1
    Private iLoaded As Short = 0
    Private sPathXML As String = "C:\NORTETEC"
    Private iStartFromType As Integer = 0
    Private sDesk As String = ""

    ''' <summary>
    ''' Runs at start-up and decides between reader mode and installer mode. It may open a file
    ''' passed on the command line, switch the button text to view or upgrade, or return early. If
    ''' it returns while iLoaded is still 0, Activated closes the form.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The per-user folder comes from USERPROFILE, with APPDATA as the fallback when
        ' USERPROFILE is empty. The PNG folder is created beneath it if missing.
        sUserPath = Environ("USERPROFILE")
        If String.IsNullOrEmpty(sUserPath) = True Then
            sUserPath = Environ("APPDATA")
        End If
        sPath4PNG = sUserPath & "\mivoMex"
        With My.Computer.FileSystem
            If .DirectoryExists(sPath4PNG) = False Then
                .CreateDirectory(sPath4PNG)
            End If
        End With
        sUser = System.Environment.UserName.ToLower
        ' The user name is lower-cased and cut to its first 20 characters.
        If sUser.Length > 20 Then sUser = sUser.Substring(0, 20)


        sPath4App = sPathXML
        sAppStart = Application.StartupPath

        Dim sPath As String = Application.ExecutablePath
        Dim iPos As Integer = sPath.LastIndexOf("\")
        If sPath.Substring(iPos + 1).StartsWith("xmlReader") Then
            sAppName = "xmlReader.exe"
        Else
            sAppName = "xmlReader.exe"
        End If
        ' Only a start folder ending in the install folder name on drive C, or ending in \Debug,
        ' gives reader mode (2); an executable path containing "install" forces installer mode
        ' (0). For example, the install folder name on drive D gives 0.
        If sAppStart.EndsWith("\NORTETEC") Then
            If sPath.Contains("install") Then
                iStartFromType = 0
            ElseIf sAppStart.StartsWith("C:") Then
                iStartFromType = 2
            Else
                iStartFromType = 0
            End If
        ElseIf sAppStart.EndsWith("\Debug") Then
            iStartFromType = 2
        Else
            iStartFromType = 0
        End If

        Dim dToday As Date = Today()
        ' Past a fixed year the load stops here, leaving iLoaded at 0, so Activated closes the
        ' form right after the message and browser launch.
        If dToday.Year > 2026 Then
            MsgBox("软件版本需要升级。请访问网站 reader-update.example 获取免费更新", MsgBoxStyle.Information, "xmlReader 2.111")
            System.Diagnostics.Process.Start("https://reader-update.example")
            Return
        End If

        ' The whole command line is flattened by removing line breaks and quotes, then cut after
        ' the executable name. For example, "C:\A\xmlReader.exe" D:\b.xml becomes
        ' C:\A\xmlReader.exe D:\b.xml, and the text after ".exe " (index + 5) gives D:\b.xml.
        Dim sAppData As String = Environment.CommandLine

        If sAppData.Contains(vbLf) Then sAppData = sAppData.Replace(vbLf, "")
        If sAppData.Contains(vbCr) Then sAppData = sAppData.Replace(vbCr, "")
        If sAppData.Contains(ControlChars.Quote) Then sAppData = sAppData.Replace(ControlChars.Quote, "")
        Dim sFileName As String = ""

        iPos = sAppData.IndexOf(".exe ")
        If iPos > 0 Then
            sFileName = sAppData.Substring(iPos + 5).Trim
        Else
            sFileName = ""
            ' An empty Then branch means the line ends at the executable, so there is no argument.
            ' Otherwise ".exe" followed by some other separator has one character skipped after
            ' it, and the remainder is kept only if it is longer than 6 characters.
            If sAppData.EndsWith(".exe") Then
            Else
                iPos = sAppData.IndexOf(".exe")
                If iPos > 0 Then
                    sAppData = sAppData.Substring(iPos + 5).Trim
                    If sAppData.Contains(vbLf) Then sAppData = sAppData.Replace(vbLf, "")
                    If sAppData.Contains(vbCr) Then sAppData = sAppData.Replace(vbCr, "")
                    If sAppData.Length > 6 Then
                        sFileName = sAppData
                    End If
                End If
            End If
        End If
        ' Command-line switches are only honoured in reader mode with an argument longer than 4
        ' characters; "/install" drops back to installer mode with no file.
        If iStartFromType = 2 And sFileName.Length > 4 Then
            '阅读器处理文件
            If sFileName.StartsWith("/install") Then
                iStartFromType = 0
                sFileName = ""
            Else
                ' The prefix is stripped and the global iConvert2html is set to 2 for "convert:"
                ' or 1 for "view:". For example, view:D:\b.xml leaves D:\b.xml with mode 1.
                iPos = sFileName.IndexOf("convert:")
                If iPos >= 0 Then
                    sFileName = sFileName.Substring(iPos + 8)
                    iConvert2html = 2
                Else
                    iPos = sFileName.IndexOf("view:")
                    If iPos >= 0 Then
                        sFileName = sFileName.Substring(iPos + 5)
                        iConvert2html = 1
                    End If
                End If
                ' iPos is negative here only when neither prefix was found, so "/startBrowser" is
                ' honoured only without convert: or view:, and it opens the browser instead of any
                ' file.
                If iPos < 0 Then
                    iPos = sFileName.IndexOf("/startBrowser")
                    If iPos >= 0 Then
                        StartTaxBrowser("inv-veri:")
                        Return
                    End If
                End If
            End If
        End If

        'zxing.dll 用于生成 二维码图片
        Dim sFile As String = sPathXML & "\zxing.dll"
        '下载 ****************
        Dim iNet As Short = 0
        ' In reader mode a copy of zxing.dll under 400 KB next to the executable is deleted and
        ' fetched again. A failed download shows two messages and stops the load, so the form
        ' closes on activation.
        If iStartFromType > 0 Then '阅读文档模式
            With My.Computer.FileSystem
                sFile = sAppStart & "\zxing.dll"
                If .FileExists(sFile) Then
                    ' Length / 1024 is floating-point division: 409,599 bytes gives about 399.99
                    ' and is deleted, while 409,600 bytes is kept. Delete errors are ignored, and
                    ' the file then simply stays.
                    If .GetFileInfo(sFile).Length / 1024 < 400 Then
                        Try
                            .DeleteFile(sFile)
                        Catch ex As Exception

                        End Try
                    End If
                End If
                If .FileExists(sFile) = False Then
                    Try
                        My.Computer.Network.DownloadFile("https://reader-files.example/zxing.txt", sFile)
                    Catch ex As Exception
                        iNet = -2
                    End Try
                End If
            End With
            If iNet < 0 Then
                MsgBox("需要联网下载组件 zxing.dll以显示发票二维码", vbInformation)
                MsgBox("请保持网络连接通畅，需要下载必要的组件以支持阅读器", MsgBoxStyle.Critical)
                Exit Sub
            End If


        End If
        ' The compression libraries are fetched in both modes when absent; download failures are
        ' ignored and do not stop start-up.
        sFile = sAppStart & "\System.IO.Compression.dll"
        If My.Computer.FileSystem.FileExists(sFile) Then
        Else
            Try
                My.Computer.Network.DownloadFile("https://reader-components.example/Compression.dll", sFile)
            Catch ex As Exception

            End Try
        End If
        If iNet >= 0 Then
            sFile = sAppStart & "\System.IO.Compression.FileSystem.dll"
            If My.Computer.FileSystem.FileExists(sFile) Then
            Else
                Try
                    My.Computer.Network.DownloadFile("https://reader-components.example/FileSystem.dll", sFile)
                Catch ex As Exception

                End Try
            End If
        End If

        If iNet < 0 Then
        ElseIf iStartFromType > 0 Then
            ' Reader mode without a file stays open with a view button only if the second
            ' executable exists in the install folder; otherwise it falls through as installer
            ' mode.
            If String.IsNullOrEmpty(sFileName) Then
                If My.Computer.FileSystem.FileExists(sPathXML & "\XML格式数电票阅读器.exe") Then
                    OK_Button.Text = "查看"
                    iLoaded = 1
                    Return
                Else
                    iStartFromType = 0
                End If
            Else
                LoadReader(sFileName)
                Return
            End If
        End If
        ' iFile counts how many of the two executables are already in the install folder. Both
        ' present gives an upgrade button; in every case the form is kept by setting iLoaded to 1.
        Dim iFile As Short = 0
        If String.IsNullOrEmpty(sFileName) Then
            With My.Computer.FileSystem
                If .FileExists(sPathXML & "\" & sAppName) Then
                    iFile = 1
                End If
                If .FileExists(sPathXML & "\XML格式数电票阅读器.exe") Then
                    iFile = iFile + 1
                End If
                If iFile = 2 Then
                    OK_Button.Text = "升级"
                    iLoaded = 1
                Else

                    iLoaded = 1
                    Return
                End If
            End With
        Else
            ' A file argument in installer mode is also opened at once, and the form then closes
            ' on activation because iLoaded stays 0.
            LoadReader(sFileName)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Copies the running executable over sDestiFile and returns 1 on success or -1 on failure.
    ''' After a first failure it kills other processes with the same name, clears the target's
    ''' attributes, waits 300 ms and tries once more; only a successful copy is passed to
    ''' Unlock4File.
    ''' </summary>
    Private Function ReplaceReader(ByVal sDestiFile As String, Optional ByVal iSetAttribute As Short = 0) As Short
        '尝试替换 八种 数电票文件
        Dim iFlgCopied As Short = 0
        With My.Computer.FileSystem
            Try
                .CopyFile(Application.ExecutablePath, sDestiFile, True)
                iFlgCopied = 1
            Catch ex As Exception
                iFlgCopied = -1 '文件替换失败 需要安装
            End Try
            If iFlgCopied < 0 Then
                '强制关闭进程
                Dim iPos As Integer = sAppName.IndexOf(".")
                KillExistingProcess(sAppName.Substring(0, iPos))
                Try
                    File.SetAttributes(sDestiFile, FileAttributes.Normal) 'key for deleting readonly files
                    Threading.Thread.Sleep(300) '停顿300毫秒，简而言之，就是升级前相应的程序必须退出
                Catch ex As Exception

                End Try

                Try
                    .CopyFile(Application.ExecutablePath, sDestiFile, True)
                    iFlgCopied = 1
                Catch ex As Exception
                    iFlgCopied = -1 '文件替换失败 需要安装
                End Try
            End If
        End With
        If iFlgCopied = 1 Then
            Unlock4File(sDestiFile)
        End If
        Return iFlgCopied
    End Function

    ''' <summary>
    ''' Kills every process with the given name except the current one, but only when at least two
    ''' are found. A single matching process is left running even when it is not this one.
    ''' </summary>
    Private Sub KillExistingProcess(ByVal sKeyWord As String)
        '杀掉自己进程之前的进程
        Dim processlist As Process() = System.Diagnostics.Process.GetProcessesByName(sKeyWord)
        Dim iCount As Integer = processlist.Length()
        If iCount >= 2 Then
            Dim iPID As Integer = System.Diagnostics.Process.GetCurrentProcess.Id
            For n As Integer = 0 To iCount - 1
                If processlist(n).Id <> iPID Then processlist(n).Kill() '强制退出
            Next
        End If
    End Sub


    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    ''' <summary>
    ''' iLoaded drives this: 0 closes and disposes the form, and 1 sets the title once and moves to
    ''' 2, so later activations do nothing.
    ''' </summary>
    Private Sub Form1_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If iLoaded = 0 Then
            Me.Close()
            Me.Dispose()
        ElseIf iLoaded = 1 Then
            Me.Text = "NORTETEC 电子发票阅读器 (Version 2.111)"
            iLoaded = 2
        End If

    End Sub

    ''' <summary>
    ''' The archived invoice list comes first; when it was shown, whether cancelled or used, the
    ''' file chooser is skipped.
    ''' </summary>
    Private Sub ShowListOrChooseFile2Open()
        Dim sFile As String = ""
        If CheckFiling2Show() > 0 Then Return

        With DialogFiles
            .Q_Job = 10
            .Q_Folder = "" '选择文件的原始文件夹
            .ShowDialog()
            If .DialogResult = DialogResult.OK Then
                sFile = .Q_FileName
            End If
            .Dispose()
        End With
        If String.IsNullOrEmpty(sFile) Then
        Else
            ' The wait cursor is shown and DoEvents lets it paint before the blocking reader call.
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            Application.DoEvents()
            LoadReader(sFile)
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If
        Return
    End Sub

    ''' <summary>
    ''' Returns 0 when there is no data folder or no archived rows, 1 when the list was cancelled,
    ''' and 2 after opening the chosen file.
    ''' </summary>
    Private Function CheckFiling2Show() As Short
        '检查是否有文件归档以方便阅读
        If GetFilesLocation() < 1 Then Return 0 '没有打开过db
        Dim sSubDB As String = sPath4db & "My" & Today.Year.ToString & ".tbl"
        Dim dtLast As DataTable, sMsg As String
        If My.Computer.FileSystem.FileExists(sSubDB) = False Then
            ' From January to March, a missing file for the current year Y falls back to the file
            ' for year Y-1.
            If Today.Month < 4 Then
                Dim y1 As Integer = Today.Year - 1
                sSubDB = sPath4db & "My" & y1.ToString & ".tbl"
                '1-3月份的发票还存放在前一年db子文件中
            End If
        End If

        dtLast = MakeMyTable("List1", 2, "FPDM,InvNo,KPRQ,VCODE,Buyer,CostCAT,Amt,Tax,Amount,VNAME,VTAXID,Mark,VAT,Created", "@@D@@@...@@##D", False, True, ",")
        If My.Computer.FileSystem.FileExists(sSubDB) Then
            Try
                ' Read errors are swallowed, leaving an empty table, which then returns 0 so the
                ' file chooser is shown instead.
                dtLast.ReadXml(sSubDB)
            Catch ex As Exception

            End Try

        End If
        If dtLast.Rows.Count < 1 Then Return 0

        sMsg = ""
        With DlgList
            .Q_Table4List = dtLast
            .Q_Title = "查看已归档的发票"
            .ShowDialog()
            If .DialogResult = DialogResult.OK Then
                sMsg = .Q_ChosenFile
            End If
        End With
        If String.IsNullOrEmpty(sMsg) Then Return 1
        ' The list returns a name relative to the data folder, so the folder path is prepended.
        sMsg = sPath4db & sMsg
        LoadReader(sMsg)
        Return 2
    End Function

    ''' <summary>
    ''' Makes sure zxing.dll is next to the executable, classifies the file by its XML content, and
    ''' opens the matching form modally. It returns 0 if the component cannot be fetched or an
    ''' .xml/.inv file is missing, and 1 otherwise.
    ''' </summary>
    Private Function LoadReader(ByVal sFileName As String) As Short
        Dim iNet As Short = 0
        Dim sFile As String = Application.StartupPath & "\zxing.dll"
        If My.Computer.FileSystem.FileExists(sFile) = False Then
            '下载二维码生成函数必要组件
            Try
                My.Computer.Network.DownloadFile("https://reader-files.example/zxing.txt", sFile)
                iNet = 1
            Catch ex As Exception
                iNet = -2
            End Try
        End If
        If iNet < 0 Then
            MsgBox("需要联网下载组件zxing.dll 以显示发票二维码", vbInformation)
            Return 0
        End If
        '显示数电票，默认一行显示，文件夹显示2行
        '2023/6/19 根据文件内容检查类别 ******
        Dim iTyp As Short = 1 'xml
        Dim iKind As Short = 1 '母票 一行显示
        ' Only .xml and .inv files are inspected; iTyp drops to 0 and rises again only when the
        ' required tags are found. Any other extension stays at type 1 and kind 1.
        If sFileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Or sFileName.EndsWith(".inv", StringComparison.OrdinalIgnoreCase) Then
            iTyp = 0
            If My.Computer.FileSystem.FileExists(sFileName) = False Then Return 0
            Dim sInfo As String = My.Computer.FileSystem.ReadAllText(sFileName)
            ' All three tags must be present. A tax bureau signature gives type 2 with a kind
            ' test, while an invoice type tag alone gives type 1.
            If sInfo.Contains("<EInvoice>") _
                And sInfo.Contains("<GeneralOrSpecialVAT>") _
                And sInfo.Contains("<SellerIdNum>") Then
                '最低部件齐全
                If sInfo.Contains("<TaxBureauSignature>") Then
                    ' Kinds are chosen by nested tags: railway ticket with station phonetics gives
                    ' 3, air itinerary with its label and root gives 2, and passenger transport
                    ' with a passenger-service item gives 6. Any other signed invoice keeps kind
                    ' 1.
                    iTyp = 2
                    If sInfo.Contains("<RailwayE-Ticket>") Then
                        If sInfo.Contains("<PhonicsOfDepartureStation>") Then
                            iKind = 3
                        End If
                    ElseIf sInfo.Contains("<LabelName>航空运输客票电子行程单<") Then
                        If sInfo.Contains("<ItineraryReceiptOfE-TicketForAirTransportation>") Then
                            iKind = 2
                        End If
                    ElseIf sInfo.Contains("<PassengerTransportation>") Then
                        If sInfo.Contains("<ItemName>*运输服务*客运") Then
                            iKind = 6
                        End If
                    End If

                ElseIf sInfo.Contains("<EInvoiceType>") Then
                    iTyp = 1
                End If
            End If
        End If
        ' Files that failed the tag checks go to FrmBrowser job 0, with the file path placed in
        ' Q_Base64QR.
        If iTyp = 0 Then '显示数电票二维码图片 通常是文件夹
            With FrmBrowser
                .Q_Job = 0 '显示xml和inv文件夹中的数电票二维码
                .Q_Base64QR = sFileName
                .ShowDialog()
                .Dispose()
            End With
            Return 1
        End If

        ' In convert or view mode a railway ticket becomes kind 0, which matches no branch below,
        ' so nothing is shown but 1 is still returned.
        If iConvert2html > 0 Then
            If iKind = 3 Then '高铁电子票暂不处理
                iKind = 0
            End If
        End If
        '显示数电票 
        If iKind = 1 Then '普通数电票
            ' In convert or view mode an ordinary invoice goes to FrmBrowser through Q_FileFrom
            ' instead of FrmMain.
            If iConvert2html > 0 Then
                With FrmBrowser
                    .Q_FileFrom = sFileName
                    .ShowDialog()
                    .Dispose()
                End With
            Else
                ' Both branches set job 1, so an empty name and a given name reach FrmMain the
                ' same way.
                Dim oReader As FrmMain = FrmMain

                If String.IsNullOrEmpty(sFileName) Then
                    '弹出列表中选择
                    oReader.Q_Job = 1 '选择发票文件显示
                Else
                    oReader.Q_Job = 1 '直接打开指定文件
                End If
                oReader.Q_FileAddress = sFileName
                oReader.ShowDialog()
                oReader.Dispose()
            End If
        ElseIf iKind = 2 Then '单张航空运输客票电子行程单
            With FrmAir
                .Q_FileAddress = sFileName
                .ShowDialog()
                .Dispose()
            End With
        ElseIf iKind = 3 Then '铁路电子客票
            With FrmRailway
                .Q_FileAddress = sFileName
                .ShowDialog()
                .Dispose()
            End With

        ElseIf iKind = 6 Then '运输服务 暂停开发
            With FrmTransport
                .Q_FileAddress = sFileName
                .ShowDialog()
                .Dispose()
            End With
        End If

        Return 1
    End Function


    ''' <summary>
    ''' Only a confirmed prompt closes the form, with a Cancel result.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If MsgBox("确认要卸载 XML格式数电票阅读器吗？" & vbCrLf & vbCrLf & "这是绿色软件，删除所在的XML365文件夹即可", vbOKCancel Or vbInformation, "XML格式数电票阅读器") = vbCancel Then
            Exit Sub
        End If
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' In reader mode the button opens the list or chooser. In installer mode nothing happens while
    ''' the path box is empty.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        '2023/6/6 since less 2 seconds to loading
        '2023/6/18 if has not been replaced 替换标准文件***

        If iStartFromType > 0 Then
            '显示查看功能
            ShowListOrChooseFile2Open()
            Return
        End If

        Dim iStart As Integer = 0
        Dim sPath As String
        Dim iNet As Short
        Dim sFile As String
        If String.IsNullOrEmpty(TextBoxPath.Text) Then '选择文件夹 
        Else
            '仿XML365 建立文件夹
            sPathXML = TextBoxPath.Text
            sAppStart = Application.StartupPath
            iNet = 0
            sFile = sPathXML & "\zxing.dll"
            With My.Computer.FileSystem
                If .DirectoryExists(sPathXML) = False Then
                    .CreateDirectory(sPathXML)
                End If


                ' zxing.dll is placed in the target only if missing. A copy of at least 400 KB
                ' next to the executable is copied over, while a smaller one is deleted. iNet
                ' stays 0 when nothing was copied, which triggers the download.
                If .FileExists(sFile) Then
                Else
                    If .FileExists(sAppStart & "\zxing.dll") Then
                        If .GetFileInfo(sAppStart & "\zxing.dll").Length / 1024 < 400 Then
                            Try
                                .DeleteFile(sAppStart & "\zxing.dll")
                            Catch ex As Exception

                            End Try
                        Else
                            Try
                                '复制文件到指定目录中去
                                .CopyFile(sAppStart & "\zxing.dll", sFile)
                                iNet = 1
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    If iNet = 0 Then '如果拷贝不成功，则也需要下载
                        Try
                            My.Computer.Network.DownloadFile("https://reader-files.example/zxing.txt", sFile)
                        Catch ex As Exception
                            iNet = -2
                        End Try
                    End If

                End If
            End With
            ' Without zxing.dll nothing else is copied and the form stays open.
            If iNet < 0 Then
                MsgBox("需要联网下载组件zxing.dll 以显示发票二维码", vbInformation)
                Exit Sub
            End If

            '2023/8/19 拷贝 zip lib 图标 to nortetec

            Dim iFlg4Zip As Short = 0 'Unzip png part
            With My.Computer.FileSystem
                sFile = sPathXML & "\ICSharpCode.SharpZipLib.dll"
                If .FileExists(sFile) Then
                    iNet = 1 '已存在
                Else
                    iNet = 0 '拷贝或下载
                    '复制文件到指定目录中去
                    If .FileExists(sAppStart & "\ICSharpCode.SharpZipLib.dll") Then
                        .CopyFile(sAppStart & "\ICSharpCode.SharpZipLib.dll", sFile)
                        iNet = 1
                    End If
                    If iNet = 0 Then '如果拷贝不成功，则也需要下载
                        Try
                            My.Computer.Network.DownloadFile("https://reader-files.example/ICSharpCode.SharpZipLib.txt", sFile)
                            iNet = 1
                        Catch ex As Exception
                            iNet = -2
                        End Try
                    End If
                End If
                ' iFlg4Zip is 1 when taxb.ofd was already in the target or has just been copied
                ' there.
                sFile = sPathXML & "\taxb.ofd"
                If .FileExists(sFile) Then
                    iFlg4Zip = 1 '已存在
                Else
                    iNet = 0 '拷贝或下载
                    If .FileExists(sAppStart & "\taxb.ofd") Then
                        .CopyFile(sAppStart & "\taxb.ofd", sFile)
                        iNet = 1
                    End If
                    If iNet > 0 Then
                        iFlg4Zip = 1
                    End If
                End If
                If .FileExists(sAppStart & "\taxg.ofd") Then
                    sFile = sPathXML & "\taxg.ofd"
                    If .FileExists(sFile) Then
                    Else
                        iNet = 0
                        .CopyFile(sAppStart & "\taxg.ofd", sFile)
                        iNet = 1
                    End If

                End If

            End With
            ' Unzipping also requires the zip library next to the running executable, not in the
            ' target folder.
            If iFlg4Zip > 0 Then
                Dim sDll As String = Application.StartupPath & "\ICSharpCode.SharpZipLib.dll"
                If My.Computer.FileSystem.FileExists(sDll) Then
                    FrmSharpZip.Unzip4PNGWithSharpZip()
                End If
            End If

            ' StartsWith is a prefix test, so running from D:\Tools2 also counts as inside
            ' D:\Tools and skips the self-copy.
            If sAppStart.StartsWith(sPathXML) Then
            Else
                ' The executable copies itself under both names; a failure is shown in LabelMsg
                ' and leaves the form open for a retry.
                If ReplaceReader(sPathXML & "\" & sAppName, 0) < 1 Then
                    LabelMsg.Text = "未能顺利复制 " & sAppName
                    Return
                    '不能实现阅读功能
                End If

                If ReplaceReader(sPathXML & "\XML格式数电票阅读器.exe", 1) < 1 Then
                    LabelMsg.Text = "未能顺利复制 XML格式数电票阅读器.exe"
                    Return
                End If
            End If

            ' These copies run only for missing files, which can happen when the self-copy step
            ' was skipped above.
            sPath = sPathXML & "\" & sAppName
            If My.Computer.FileSystem.FileExists(sPath) Then
            Else
                ReplaceReader(sPath, 0)
            End If

            sPath = sPathXML & "\XML格式数电票阅读器.exe"
            If My.Computer.FileSystem.FileExists(sPath) Then
            Else
                ReplaceReader(sPath, 0)
            End If

            sPath4App = sPathXML '这是目标

            ' The dialog result is stored as an integer and compared with OK. On success the
            ' shortcut is made for sPath, which at this point is the second executable's path.
            With DialogRegistry
                .Q_Job = 1
                .Q_Path4App = sPathXML '安装
                .ShowDialog()
                iStart = .DialogResult
                .Dispose()
            End With

            If iStart = DialogResult.OK Then
                '创建快捷方式
                CreateMyShortcut(sPath)
                MsgBox("恭喜，已顺利安装XML格式数电票阅读器，双击数电票文件即可轻松查看!", vbOKOnly Or vbInformation, "XML/OFD 数电票阅读器")
            End If
            ' The form closes whether or not the dialog returned OK.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Function Unzip4PNGWithFileZip() As Integer
        Dim sFile As String = sPathXML & "\taxb.ofd"
        If My.Computer.FileSystem.FileExists(sFile) = False Then
            Return 0
        End If

        Dim iEncode As Integer = 0

        If iEncode = 0 Then
            MsgBox("下载的文件格式不对，不能提取", MsgBoxStyle.Critical, "Unzip with FileZip")
        End If

        Return 0

    End Function

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' An empty argument starts the browser without the prefix used by /startBrowser.
        StartTaxBrowser("")
    End Sub

    ''' <summary>
    ''' Creates a desktop shortcut named after the target without ".exe", with the working folder
    ''' set to the target's folder. For example, C:\A\x.exe gives x.lnk with working folder C:\A. An
    ''' existing shortcut is left untouched.
    ''' </summary>
    Private Sub CreateMyShortcut(ByVal sTargetApp As String)
        If String.IsNullOrEmpty(sDesk) Then sDesk = My.Computer.FileSystem.SpecialDirectories.Desktop
        Dim iPos As Integer = sTargetApp.LastIndexOf("\")
        Dim sAppName As String = sTargetApp.Substring(iPos + 1)
        Dim sWorkDir As String = sTargetApp.Substring(0, iPos)
        If sAppName.EndsWith(".exe") Then
            sAppName = sAppName.Substring(0, sAppName.Length - 4)
        End If
        If My.Computer.FileSystem.FileExists(sDesk & "\" & sAppName & ".lnk") Then
            Exit Sub '已存在
        End If
        Dim myWscriptShell

        Dim link
        myWscriptShell = CreateObject("WScript.Shell")
        ' Any COM error from here jumps to L0, so a failed shortcut is silent.
        On Error GoTo L0

        link = myWscriptShell.CreateShortcut(sDesk & "\" & sAppName & ".lnk")
        link.TargetPath = sTargetApp
        link.WorkingDirectory = sWorkDir

        link.Save()
        link = Nothing
L0:
        Return

    End Sub
End Class
