Imports System
Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.IO.Compression

Public Class FrmDwn

    Private iLoaded As Integer = 0
    
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("https://bravalix.cn/")
    End Sub

    Private sApp As String = ""
    ''' <summary>
    ''' Progress counter shared by the button handler and DownloadBigFile; both advance it and push
    ''' it into ProgressBar1.Value.
    ''' </summary>
    Private iProgress As Integer = 0
    ''' <summary>
    ''' The progress bar stays hidden until a download starts, and the path box is read-only so the
    ''' user cannot type a folder into it.
    ''' </summary>
    Private Sub FrmDwn_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ProgressBar1.Visible = False
        TextPath.ReadOnly = True
    End Sub

    Private Sub FrmDwn_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated

        If iLoaded < 0 Then
            Me.Close()
            System.Windows.Forms.Application.Exit()
            Exit Sub
        End If

    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim sPath As String = TextPath.Text.Trim
        ' If the chosen folder does not exist, a fixed folder on drive C is used instead, creating
        ' the parent and then the subfolder when either is missing.
        If Not (My.Computer.FileSystem.DirectoryExists(sPath)) Then
            With My.Computer.FileSystem
                sPath = "C:\NORTETEC"
                If Not .DirectoryExists(sPath) Then .CreateDirectory(sPath)
                sPath = "C:\NORTETEC\Convert"
                If Not .DirectoryExists(sPath) Then .CreateDirectory(sPath)
            End With
        End If
        ' File names are appended straight to sPath below, so it must end with a backslash.
        If Not sPath.EndsWith("\") Then sPath = sPath & "\"
        iProgress = 1
        ProgressBar1.Value = iProgress
        ProgressBar1.Visible = True
        ' Small files are fetched one by one in this order; each one that is present or downloaded
        ' moves the bar up by one.
        Dim sFiles As String() = ("itext.barcodes.dll;itext.bouncy-castle-adapter.dll;itext.bouncy-castle-connector.dll;itext.bouncy-castle-fips-adapter.dll;itext.forms.dll" _
            & ";itext.kernel.dll;itext.layout.dll;itext.commons.dll;itext.pdfa.dll;itext.pdfua.dll;itext.styledxmlparser.dll;itext.svg.dll" _
            & ";Microsoft.Extensions.Logging.dll;Microsoft.Extensions.Logging.Abstractions.dll;Microsoft.Extensions.Options.dll" _
            & ";System.IO.Compression.dll;System.IO.Compression.FileSystem.dll;System.ValueTuple.dll;System.IO.Compression.ZipFile.dll;LICENSE.md;xml2pdf.exe.config").Split(";"c)
        Dim nUpper As Integer = UBound(sFiles)
        Dim sUrl As String = "https://downloads.example/"
        Dim iError As Integer = 0
        With My.Computer
            For i = 0 To nUpper
                ' Files already on disk are skipped, so running this again only fetches what is
                ' missing.
                If Not (.FileSystem.FileExists(sPath & sFiles(i))) Then
                    Try
                        .Network.DownloadFile(sUrl & sFiles(i), sPath & sFiles(i))
                    Catch ex As Exception
                        iError = 1
                        MsgBox(ex.Message, vbCritical, sFiles(i))
                    End Try
                End If
                ' The first failed download stops the loop; its message box has already been
                ' shown, and the larger files below are not attempted.
                If iError > 0 Then Exit For
                iProgress += 1
                ProgressBar1.Value = iProgress
                Application.DoEvents()
            Next
        End With
        If iError <= 0 Then
            ' Large files use DownloadBigFile, which resumes a partial part file; its result is 1
            ' when downloaded, 2 when already present and -1 on failure, so anything below 1
            ' counts as an error.
            Dim sSeedFile As String = "BouncyCastle.Cryptography.dll"
            With My.Computer.FileSystem
                If Not .FileExists(sPath & sSeedFile) Then
                    Dim nCode As Short = DownloadBigFile(sUrl & sSeedFile, sPath & sSeedFile, 6707, 7)
                    If nCode < 1 Then iError += 1
                End If
                If iError = 0 Then iProgress += 7
                ProgressBar1.Value = iProgress
                sSeedFile = "itext.html2pdf.dll"
                If Not .FileExists(sPath & sSeedFile) Then
                    Dim nCode As Short = DownloadBigFile(sUrl & sSeedFile, sPath & sSeedFile, 5784, 6)
                    If nCode < 1 Then iError += 1
                End If
                If iError = 0 Then iProgress += 6
                ProgressBar1.Value = iProgress
                Application.DoEvents()
                sSeedFile = "itext.font_asian.dll"
                If Not .FileExists(sPath & sSeedFile) Then
                    Dim nCode As Short = DownloadBigFile(sUrl & sSeedFile, sPath & sSeedFile, 6312, 7)
                    If nCode < 1 Then iError += 1
                End If
                If iError = 0 Then iProgress += 7
                ProgressBar1.Value = iProgress
                Application.DoEvents()

                sSeedFile = "itext.io.dll"
                If Not .FileExists(sPath & sSeedFile) Then
                    Dim nCode As Short = DownloadBigFile(sUrl & sSeedFile, sPath & sSeedFile, 1516, 2)
                    If nCode < 1 Then iError += 1
                End If
                If iError = 0 Then iProgress += 2
                ' Any failure among the large files shows a network message and leaves the form
                ' open, so the user can retry and resume from the part files left behind.
                If iError > 0 Then
                    MsgBox("请确保网络连接通畅，以顺利下载", vbCritical, "未能完成下载")
                    Exit Sub
                End If
                ProgressBar1.Value = iProgress
                Application.DoEvents()

                ' The executable is fetched last with a plain download, after all of its library
                ' files are in place.
                sSeedFile = "xml2pdf.exe"
                If Not (My.Computer.FileSystem.FileExists(sPath & sSeedFile)) Then
                    Try
                        My.Computer.Network.DownloadFile(sUrl & sSeedFile, sPath & sSeedFile)
                    Catch ex As Exception
                        iError = 1
                        MsgBox(ex.Message, vbCritical, sSeedFile)
                    End Try
                End If
                ' On success the bar is set to 64, a message is shown and the dialog closes with
                ' DialogResult.OK.
                If iError <= 0 Then
                    ProgressBar1.Value = 64
                    Application.DoEvents()
                    MsgBox("恭喜，已完成下载安装。您可以开始使用了", MsgBoxStyle.Information)
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Downloads sUrl to fileName through a part file named fileName &amp; "0", resuming it with an
    ''' HTTP range request when it exists; nSize is the expected size in kilobytes and nStep is how
    ''' many progress units the file is worth.
    ''' </summary>
    Private Function DownloadBigFile(ByVal sUrl As String, ByVal fileName As String, ByVal nSize As Integer, ByVal nStep As Integer) As Int16
        Dim eState As Int16 = 0
        ' Progress value this file should reach once it is done, whatever the partial ticks add
        ' along the way.
        Dim iPClone As Integer = iProgress + nStep
        If My.Computer.FileSystem.FileExists(fileName) Then
            iProgress = iPClone
            ProgressBar1.Value = iProgress
            eState = 2
            Return eState
        End If
        ' A zero size falls back to 2000 so the divisions below still give usable step sizes.
        If nSize = 0 Then nSize = 2000
        ProgressBar1.Value = iProgress
        Dim iStep As Integer = 0
        Dim iCount As Integer = 0
        ' Number of buffer reads per progress tick: for 6707 and 7 this is 6707 / 2.56 / 7 + 2 ≈
        ' 376.3, stored as 376. The count is of reads, not bytes, so short reads slow the ticks.
        Dim nMinStep As Integer = nSize / 2.56 / nStep + 2
        Dim tempFile As String = fileName & "0"
        Dim iTry As Integer = 0
        If My.Computer.FileSystem.FileExists(tempFile) Then iTry = 1
        Dim bBuf(2560) As Byte
        Dim nRead As Integer = 0
        Dim oUri As New Uri(sUrl)
        ' A resumed download asks for the rest of the part already written; a new one starts a part.
        Dim fs As FileStream
        Dim req As HttpWebRequest = HttpWebRequest.Create(oUri)
        Dim nPos As Integer = 0
        If iTry > 0 Then
            Dim fi As FileStream = File.OpenRead(tempFile)
            nPos = fi.Length
            fi.Close()
            ' Bytes per progress unit, used to credit a resumed part: 6707 / 7 * 1024 + 1 =
            ' 981139, so a 2,000,000-byte part gives iStep = 2.
            Dim nBytePerStep As Integer = nSize / nStep * 1024 + 1
            iStep = Math.Floor(nPos / nBytePerStep)
            If iStep > 0 Then
                iProgress += iStep
                ' Values of 62 and above are not pushed to the bar here; the bar only moves
                ' further through the success paths.
                If iProgress < 62 Then ProgressBar1.Value = iProgress
                Application.DoEvents()
            End If

            fs = File.OpenWrite(tempFile)
            ' Asks the server for everything from byte nPos to the end of the file.
            req.AddRange(nPos)
        Else
            fs = File.Create(tempFile)
        End If
        Dim response As HttpWebResponse
        Try
            ' If the request fails, the part file is closed and kept, so a later call can resume
            ' from it.
            response = req.GetResponse()
        Catch ex As Exception
            eState = -1
            fs.Close()
        End Try
        If eState < 0 Then
            Return eState
        End If

        ' A server that ignores the range sends the whole file, which then replaces the part.
        If iTry > 0 Then
            ' A 206 reply is appended after the existing bytes; any other reply carries the whole
            ' file, so the part is truncated and rewritten from the start.
            If response.StatusCode = HttpStatusCode.PartialContent Then fs.Seek(nPos, SeekOrigin.Current) Else fs.SetLength(0)
        End If
        Try
            nRead = response.GetResponseStream().Read(bBuf, 0, 2560)

            Do While (nRead > 0)
                fs.Write(bBuf, 0, nRead)
                nRead = response.GetResponseStream().Read(bBuf, 0, 2560)
                iCount += 1
                ' Every nMinStep reads, one progress unit is added and the UI is allowed to
                ' repaint.
                If iCount = nMinStep Then
                    iProgress += 1
                    If iProgress < 62 Then ProgressBar1.Value = iProgress
                    Application.DoEvents()
                    iCount = 0
                End If
            Loop
            eState = 1
        Catch ex As Exception
            eState = -1
        Finally
            ' Both streams are closed on success and on failure alike, so the part file is never
            ' left open.
            fs.Close()
            response.GetResponseStream().Close()
        End Try
        If eState > 0 Then
            Dim iPos As Integer = fileName.LastIndexOf("\")
            Dim sTo As String = fileName.Substring(iPos + 1)
            ' RenameFile takes only the new name, not a path, which is why the name after the last
            ' backslash is cut out.
            My.Computer.FileSystem.RenameFile(tempFile, sTo)
            iProgress = iPClone
            ProgressBar1.Value = iProgress
            Application.DoEvents()
        End If
        Return eState
    End Function
    ''' <summary>
    ''' Asks for confirmation; any answer other than Cancel closes the dialog with
    ''' DialogResult.Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs)

        If MsgBox("确认要卸载 XML格式发票转换器吗？" & vbCrLf & vbCrLf _
                  & "这是绿色软件，删除所在的文件夹即可卸载", MsgBoxStyle.Information + vbOKCancel, "NORTETEC") <> MsgBoxResult.Cancel Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

End Class
