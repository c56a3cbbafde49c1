' Extracts content from a zip-format archive using SharpZipLib in two ways. ExtractPageContent
' returns the text of the first ".xml" entry among the archive's first six entries.
' Unzip4PNGWithSharpZip finds the archive in one of two fixed locations and writes each ".png"
' entry into ModThis.sPath4PNG. It reports the outcome as an integer code and shows a message box
' on failure. ReadBytes turns the current entry of a ZipInputStream into a byte array.
Imports System.IO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip

Public Class FrmSharpZip

    Private Sub FrmSharpZip_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Returns an empty string if no matching entry is found or if reading it fails.
    ''' </summary>
    Public Function ExtractPageContent(sZipFile As String) As String

        Dim sFileContent As String = ""

        ' The archive is opened twice: ZipInputStream gives the entry order, and ZipFile gives
        ' random access to the chosen entry's content.
        Dim zFiles As New ZipFile(sZipFile)
        Dim entry As ZipEntry
        Dim zipStream As New ZipInputStream(File.OpenRead(sZipFile))

        Dim i As Integer = 1

        Try
            Do
                entry = zipStream.GetNextEntry

                'if null, end of file
                If entry Is Nothing Then Exit Do

                ' EndsWith here is case-sensitive, so ".XML" entries are skipped.
                If (entry.Name.EndsWith(".xml")) Then
                    Dim raw As Stream = zFiles.GetInputStream(entry)
                    ' True lets the reader detect the encoding from a byte order mark.
                    Dim entryReader As StreamReader = New StreamReader(raw, True)

                    Try
                        sFileContent = entryReader.ReadToEnd

                    Catch ex As Exception
                    End Try

                    Try
                        entryReader.Close()
                    Catch ex As Exception

                    End Try

                    'found this type, quit
                    Exit Do


                End If

                ' Counts entries examined, so the loop ends after the sixth entry that is not XML.
                i += 1
            Loop Until i > 6
        Finally
            Try
                zipStream.Dispose()
            Catch ex As Exception

            End Try
            zFiles.Close()
        End Try

        ExtractPageContent = sFileContent

    End Function


    ''' <summary>
    ''' Returns 1 when the archive is in neither location. Returns 2 when the loop finishes after
    ''' handling at least one .png entry. Returns 0 when no .png entry is found or an exception
    ''' occurs.
    ''' </summary>
    Public Function Unzip4PNGWithSharpZip() As Integer

        Dim sZipFile As String

        sZipFile = "C:\XML365\taxb.ofd"


        If Not My.Computer.FileSystem.FileExists(sZipFile) Then
            sZipFile = Application.StartupPath & "\taxb.ofd"

            If Not My.Computer.FileSystem.FileExists(sZipFile) Then
                Return 1
            End If
        End If


        ' Records the stage reached: 0 before opening, 1 while enumerating, 2 while checking the
        ' target, 3 while writing. The stage is shown in the error message.
        Dim iStep As Integer = 0    '0 didin't even open the file

        Dim zipStream As ZipInputStream = Nothing
        Dim entry As ZipEntry
        Dim sEntryName As String = ""
        Dim iExtraCond As Integer = 0   '0 -- unzip failed
        Try
            zipStream = New ZipInputStream(File.OpenRead(sZipFile))

            iStep = 1

            Dim i As Integer
            Dim pngFile As String
            Dim iLastPR As Integer

            For i = 1 To 50   ' test max 50 entries
                entry = zipStream.GetNextEntry

                'if null, end of file
                If entry Is Nothing Then Exit For

                sEntryName = entry.Name

                If (sEntryName.EndsWith(".png")) Then
                    '.png file
                    iLastPR = sEntryName.LastIndexOf("\")
                    If iLastPR < 0 Then iLastPR = sEntryName.LastIndexOf("/")

                    If iLastPR < 0 Then
                        pngFile = ModThis.sPath4PNG & "\" & sEntryName
                    Else
                        pngFile = ModThis.sPath4PNG & "\" & sEntryName.Substring(iLastPR + 1)
                    End If

                    iExtraCond = 0  '0: default , 3 -- skip it

                    iStep = 2
                    ' Division is floating point. A 16,384-byte file gives 16 > 15 and is kept. A
                    ' 15,360-byte file gives exactly 15 and is overwritten.
                    If My.Computer.FileSystem.FileExists(pngFile) AndAlso _
                        My.Computer.FileSystem.GetFileInfo(pngFile).Length / 1024 > 15 Then
                        iExtraCond = 3
                    End If

                    iStep = 3
                    If iExtraCond < 3 Then
                        ' Reads from the stream's position inside the current entry. Size can be
                        ' -1 when the entry header does not give it.
                        File.WriteAllBytes(pngFile, ReadBytes(zipStream, entry.Size))
                    End If

                    iExtraCond = 2
                End If

            Next

        Catch ex As Exception
            iExtraCond = 0
        End Try

        Try
            ' zipStream is Nothing if opening failed, and the resulting exception is caught here.
            zipStream.Dispose()
        Catch ex As Exception
        End Try

        If iExtraCond = 0 Then
            If iStep = 0 Then
                MsgBox("下载的文件格式不对，不能提取", vbCritical, "Unzip with SharpZip")
            Else
                MsgBox("未能顺利提取，error at step " & iStep.ToString & ", " & sEntryName, vbCritical, "Unzip with SharpZip")
            End If

        End If

        Unzip4PNGWithSharpZip = iExtraCond

    End Function

    ''' <summary>
    ''' Read may return fewer bytes than asked, so the loop keeps reading until the buffer is full
    ''' or the stream ends.
    ''' </summary>
    Private Function ReadBytes(ByVal stream As Stream, ByVal length As Long) As Byte()
        ' A negative size, unknown until the entry has been read, reads the entry to its end.
        If length < 0 Then
            Dim oMem As New MemoryStream()
            stream.CopyTo(oMem)
            Return oMem.ToArray()
        End If
        ' CInt throws for sizes beyond the Integer range.
        Dim data As Byte() = New Byte(CInt(Math.Max(length, 0)) - 1) {}

        Dim offset As Integer = 0
        Do While offset < data.Length
            Dim count As Integer = stream.Read(data, offset, data.Length - offset)
            If count <= 0 Then Exit Do
            offset += count
        Loop

        Return data
    End Function
End Class
