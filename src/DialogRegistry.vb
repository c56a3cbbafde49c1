' Registers per-user file associations for the executable in the folder given through Q_Path4App:
' on Load it runs MakeAssociation for .xml, then .inv (which also adds .zip through
' Try2OpenWithProgID), and .ofd only when the .inv call returned 10. The dialog closes itself on
' activation and reports OK when iResult, the last status kept by Load, is 10. MakeAssociation
' writes App Paths, the ProgID and extension under Software\Classes, and Explorer FileExts, in
' that order, and notifies the shell only when something changed. RegisterFileType4OFD0 and
' RegisterThisApplication0 write similar entries through HKEY_CLASSES_ROOT and report how far they
' got as a step number. Q_Path4App and Q_Job must be set before the form loads, because Load reads
' both.
Imports Microsoft.Win32

Public Class DialogRegistry

    ''' <summary>
    ''' Activated closes the dialog whenever this is below 1.
    ''' </summary>
    Private iLoaded As Short = 0
    Private sPath4App As String = ""
    ''' <summary>
    ''' Status of the last MakeAssociation call made in Load, read by Activated: 10 means the
    ''' registration finished, 0 means App Paths could not be opened.
    ''' </summary>
    Private iResult As Integer = 0
    ''' <summary>
    ''' When this is 1, MakeAssociation stops with 10 right after the Software\Classes step if
    ''' neither the ProgID nor the extension needed a change, so FileExts is not touched.
    ''' </summary>
    Private iJob As Short = 0
    Public WriteOnly Property Q_Job() As Short
        Set(ByVal values As Short)
            iJob = values
        End Set
    End Property
    ''' <summary>
    ''' Folder of the executable, without a trailing backslash, because "\" and the file name are
    ''' appended. For example, "D:\Reader" gives the command "D:\Reader\xmlReader.exe" "%1", quoted
    ''' so that a folder or file with spaces stays one argument. It must be set before Load runs.
    ''' </summary>
    Public WriteOnly Property Q_Path4App() As String
        Set(ByVal values As String)
            sPath4App = values
        End Set
    End Property

    ''' <summary>
    ''' Shell notification used after association keys are written, so Explorer rereads them without
    ''' a restart.
    ''' </summary>
    Private Declare Sub SHChangeNotify Lib "shell32.dll" Alias "SHChangeNotify" (ByVal eventId As Integer, ByVal flags As Integer, ByVal item1 As IntPtr, ByVal item2 As IntPtr)

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DialogRegistry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each call overwrites iResult, so the .xml status is discarded and only the .inv status
        ' decides whether .ofd is registered. For example, if .inv returns 0, .ofd is skipped and
        ' Activated closes without setting OK.
        iResult = MakeAssociation(".xml", 0)
        ' iExtra 1 makes this call also register Inv.Document under the .zip FileExts entry.
        iResult = MakeAssociation(".inv", 1)
        If iResult = 10 Then
            iResult = MakeAssociation(".ofd", 0)
        End If
    End Sub

    ''' <summary>
    ''' Activated runs after Load has finished, so the dialog closes before the user can act on it,
    ''' with DialogResult OK only when the last registration returned 10.
    ''' </summary>
    Private Sub DialogRegistry_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If iLoaded < 1 Then
            If iResult = 10 Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
            Me.Close()
        End If
    End Sub

    '1 - default
    '2 - under top
    '3 - underground
    Private Function MakeAssociation(Optional ByVal sExt As String = ".inv", Optional ByVal iExtra As Short = 0) As Short
        ' Registers sExt for the current user: App Paths entry, ProgID class with its open
        ' command, extension default, then Explorer FileExts. It returns 0 when App Paths cannot
        ' be opened and 10 when it completes. iOpt tracks changes: 0 means none, 1 means something
        ' was written, 2 (3 after a new description) means the class had a Shell key whose command
        ' still needs checking.
        Dim Key As RegistryKey
        ' ProgID and description for .inv, the default case. .xml and .ofd replace them below.
        Dim sKey As String = "Inv.Document"
        Dim sDiscrip As String = "XML格式数电票"
        '1.xml 2.inv
        Dim iLevel As Short = 2
        ' Both tests are case-sensitive, so ".XML" matches neither and is registered as
        ' Inv.Document. Any extension ending in lower-case "ofd" gets OFD.Document.
        If sExt = ".xml" Then
            sKey = "XML.Document" : sDiscrip = "XML文件或数电票"
            iLevel = 1
        ElseIf sExt.EndsWith("ofd") Then
            sKey = "OFD.Document" : sDiscrip = "OFD 电子发票"
            iLevel = 3
        End If

        Dim sPath As String = sPath4App
        Dim iStep As Short = 0
        Dim iOpt As Short = 0
        ' Any exception while opening or creating App Paths is swallowed and leaves iStep at 0,
        ' which the check below returns as 0.
        Try
            'Search under software\microsoft\windows\currentversion
            ' If key does not exist, then create a new one
            Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\App Paths", True)
            If Key Is Nothing Then
                Dim parentKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion", True)
                ' If CurrentVersion cannot be opened for writing, parentKey is Nothing, this line
                ' throws, and the Catch turns that into a return of 0.
                Key = parentKey.CreateSubKey("App Paths")
                parentKey.Close()
            End If
            iStep = 1
        Catch ex As Exception
        End Try
        If iStep < 1 Then
            Return iStep
        ElseIf Key Is Nothing Then
            Return 0
        Else
            ' Both branches write the same two values, so an existing App Paths entry is always
            ' overwritten. With sPath "D:\Reader", Path becomes "D:\Reader\" and the default value
            ' becomes the folder, a backslash and sAppName.
            Dim probeKey As RegistryKey = Key.OpenSubKey(sAppName)
            If probeKey Is Nothing Then
                Dim newsubkey As RegistryKey = Key.CreateSubKey(sAppName)
                newsubkey.SetValue("", sPath & "\" & sAppName)
                newsubkey.SetValue("Path", sPath & "\")
                newsubkey.Close()
            Else
                probeKey.Close()
                Dim subkey As RegistryKey = Key.OpenSubKey(sAppName, True)
                subkey.SetValue("", sPath & "\" & sAppName)
                subkey.SetValue("Path", sPath & "\")
                subkey.Close()
            End If
            Key.Close()

            ' Software\Classes under the current user is the per-user part of HKEY_CLASSES_ROOT,
            ' so no administrator rights are needed here.
            Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Classes", True)

            If Key.OpenSubKey(sKey) Is Nothing Then
                Dim newsubkey As RegistryKey = Key.CreateSubKey(sKey)
                newsubkey.SetValue("", sDiscrip)
                newsubkey.CreateSubKey("Shell").CreateSubKey("Open").CreateSubKey("Command").SetValue("", """" & sPath & "\" & sAppName & """ ""%1""")
                iOpt = 1
            Else
                Dim subkey As RegistryKey = Key.OpenSubKey(sKey, True)
                If subkey.GetValue("") Is Nothing Then
                    subkey.SetValue("", sDiscrip)
                    iOpt = 1
                ElseIf iLevel < 3 AndAlso Not subkey.GetValue("").ToString.Contains("XML") Then
                    subkey.SetValue("", sDiscrip)
                    iOpt = 1
                ElseIf iLevel >= 3 AndAlso Not subkey.GetValue("").ToString.Contains("OFD") Then
                    subkey.SetValue("", sDiscrip)
                    iOpt = 1
                End If
                ' An existing Shell key is kept. Its command is checked below instead of being
                ' recreated; iOpt 3 means the description changed as well.
                If subkey.OpenSubKey("Shell") Is Nothing Then
                    subkey.CreateSubKey("Shell").CreateSubKey("Open").CreateSubKey("Command").SetValue("", """" & sPath & "\" & sAppName & """ ""%1""")
                    iOpt = 1
                Else
                    ' iOpt becomes 2 when the description was kept and 3 when it was just
                    ' rewritten. The command check below subtracts 2 when the command is already
                    ' correct, leaving 0 or 1.
                    iOpt += 2
                End If
                subkey = Nothing
                If iOpt >= 2 Then
                    'windows 10
                    Try
                        ' Open and Command are created when missing. An exception is swallowed and
                        ' iOpt stays 2 or 3, counting as a change.
                        Dim cmdKey As RegistryKey = Key.OpenSubKey(sKey, True).OpenSubKey("Shell", True).CreateSubKey("Open").CreateSubKey("Command")
                        If cmdKey.GetValue("") Is Nothing Then
                            cmdKey.SetValue("", """" & sPath & "\" & sAppName & """ ""%1""")
                        ElseIf Not cmdKey.GetValue("").ToString.Contains("""" & sPath & "\" & sAppName & """") Then
                            cmdKey.SetValue("", """" & sPath & "\" & sAppName & """ ""%1""")
                        Else
                            ' The command already names this executable in quotes, so only the
                            ' description may have changed.
                            iOpt -= 2
                        End If
                        cmdKey = Nothing
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' The extension's default value points to the ProgID. It is rewritten only when empty
            ' or naming another ProgID.
            If Key.OpenSubKey(sExt) Is Nothing Then
                Key.CreateSubKey(sExt).SetValue("", sKey)
                iOpt = 1
            Else
                Dim subkey As RegistryKey = Key.OpenSubKey(sExt, True)
                If subkey.GetValue("") Is Nothing Then
                    subkey.SetValue("", sKey) : iOpt = 1
                ElseIf subkey.GetValue("").ToString <> sKey Then
                    subkey.SetValue("", sKey) : iOpt = 1
                End If
                subkey = Nothing
            End If
            Key.Close()
            ' From here on, exceptions are not caught inside this function.
            If iOpt = 0 AndAlso iJob = 1 Then
                Return 10
            End If

            ' An empty byte array gives a binary value with no data. Only the value name matters
            ' to Explorer.
            Dim binValue() As Byte = New Byte() {}

            ' The FileExts default value is set to sKey on both paths, even when nothing else
            ' changes. Only a new key or a missing OpenWithProgids entry sets iOpt.
            Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts", True)
            If Key.OpenSubKey(sExt) Is Nothing Then
                Dim newsubkey As RegistryKey = Key.CreateSubKey(sExt)
                newsubkey.SetValue("", sKey)
                ' OpenWithProgids entries are bare value names: Explorer reads only the name, so the
                ' value is written as empty binary data.
                newsubkey.CreateSubKey("OpenWithProgids").SetValue(sKey, binValue, RegistryValueKind.Binary)
                iOpt = 1
            Else
                Dim subkey As RegistryKey = Key.OpenSubKey(sExt, True)
                subkey.SetValue("", sKey)
                If subkey.OpenSubKey("OpenWithProgids") Is Nothing Then
                    subkey.CreateSubKey("OpenWithProgids").SetValue(sKey, binValue, RegistryValueKind.Binary)
                    iOpt = 1
                ElseIf subkey.OpenSubKey("OpenWithProgids").GetValue(sKey, "N").ToString = "N" Then
                    subkey.OpenSubKey("OpenWithProgids", True).SetValue(sKey, binValue, RegistryValueKind.Binary)
                    iOpt = 1
                End If
                subkey = Nothing
            End If
            Key.Close()

            ' The status is set to 10 before the .zip step, and Try2OpenWithProgID's return value
            ' is ignored, so a .zip failure does not change this function's result.
            iStep = 10
            If iExtra > 0 Then
                Call Try2OpenWithProgID(".zip")
            End If
            If iOpt = 0 Then
                Return 10
            Else
                ' The event is the shell's association-changed notification with flush, and it is
                ' sent only when iOpt shows that some key or value was written in this call.
                SHChangeNotify(&H8000000, &H1000, IntPtr.Zero, IntPtr.Zero)
                Return iStep
            End If
        End If
    End Function

    'Inv.Document is for inv and xml file i.e Invoice Document file
    Private Function Try2OpenWithProgID(ByVal sExt As String) As Short
        ' Returns the last step reached: 16 means the extension key was created but
        ' OpenWithProgids failed, 18 means the value was written, and 0 means a writable key could
        ' not be opened or nothing needed writing.
        Dim Key As RegistryKey
        Dim sDocumentType As String = "Inv.Document"
        Dim iStep As Short = 0
        Dim binValue() As Byte = New Byte() {}
        Dim sSubPath As String

        ' The key is first opened read-only to inspect it. It is reopened writable only on the
        ' path that has to write.
        sSubPath = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & sExt
        Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sSubPath)
        If Key Is Nothing Then
            Try
                ' If FileExts itself is missing, OpenSubKey returns Nothing and this line throws.
                ' The MsgBox then reports the failure and iStep stays 0.
                Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts", True).CreateSubKey(sExt)
                iStep = 16 ' create file ext name under auto open
                Key.CreateSubKey("OpenWithProgids").SetValue(sDocumentType, binValue, RegistryValueKind.Binary)
                iStep = 18
            Catch ex As Exception
                MsgBox("Failed to associate file extention " & sExt & " to this application." & vbCrLf & vbCrLf & ex.Message, vbInformation, "不能建立文件关联")
            End Try
            ' A failure after iStep was set to 16 does not return here, so the partly created key
            ' is still closed at the end and 16 is returned.
            If iStep < 16 Then
                Return iStep
            End If
        Else
            If Key.OpenSubKey("OpenWithProgids") Is Nothing Then
                Key.Close()
                Try
                    ' The key was just found, so this normally succeeds and iStep 15 means
                    ' writable access was obtained.
                    Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sSubPath, True)
                    iStep = 15 'create OpenWithProgids key under auto open
                Catch ex As Exception
                End Try
                If iStep < 15 Then
                    Return iStep
                End If
                Key.CreateSubKey("OpenWithProgids").SetValue(sDocumentType, binValue, RegistryValueKind.Binary)
                iStep = 18
            Else
                ' "N" is the fallback for a missing value. When Inv.Document is already listed,
                ' nothing is written and the function returns 0 after closing the key.
                If Key.OpenSubKey("OpenWithProgids").GetValue(sDocumentType, "N").ToString = "N" Then
                    Key.Close()
                    Try
                        Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sSubPath & "\OpenWithProgids", True)
                        iStep = 17 'create vale of sDocumentType under OpenWithProgids
                    Catch ex As Exception
                    End Try
                    If iStep < 17 Then
                        Return iStep
                    End If
                    ' Writes the value only, with iStep left at 17, so 17 is the result when just
                    ' the value was added.
                    Key.SetValue(sDocumentType, binValue, RegistryValueKind.Binary)
                End If
            End If
        End If

        Key.Close()
        Return iStep
    End Function

    '-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-
    'Register file .OFD type 
    '-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-
    Private Function RegisterFileType4OFD0() As Short
        Dim Key As RegistryKey
        Dim sExt As String = ".ofd"
        Dim sDocumentType As String = "OFD.Document"
        Dim sDiscrib As String = "OFD Document File"
        Dim iStep As Short = 0
        Dim binValue() As Byte = New Byte() {}
        Dim sSubPath As String

        Try
            ' Registers .ofd and OFD.Document through HKEY_CLASSES_ROOT. An exception there is
            ' shown as a request to run the program as administrator, and then the function
            ' returns 0.
            Key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sExt, False)
            If Key Is Nothing Then
                Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(sExt)
                Key.SetValue("", sDocumentType)
                Key.SetValue("PerceivedType", "Document")
                ' Here the OpenWithProgids value is written with RegistryValueKind.None, while the
                ' per-user functions use Binary. Either way, only the value name is meant to
                ' matter.
                Key.CreateSubKey("OpenWithProgids").SetValue(sDocumentType, binValue, RegistryValueKind.None)
                Key.Close()
            Else
                Key.Close()
            End If
            iStep = 11
        Catch ex As Exception
            MsgBox("需要以管理员身份运行这个程序.", vbInformation, "Step 11")
        End Try
        If 0 = iStep Then
            Return 0
        Else
            ' A failure while creating OFD.Document is swallowed. iStep stays 11 and the per-user
            ' FileExts step still runs.
            Try
                Key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sDocumentType, False)
                If Key Is Nothing Then
                    Key = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(sDocumentType)
                    Key.SetValue("", sDiscrib)
                    ' The command quotes the executable and the "%1" argument so that paths with
                    ' spaces stay one argument each. An existing OFD.Document key is left as it
                    ' is.
                    Key.CreateSubKey("Shell").CreateSubKey("Open").CreateSubKey("Command").SetValue("", """" & sPath4App & "\" & sAppName & """ ""%1""")
                    Key.Close()
                Else
                    Key.Close()
                End If
                iStep = 12
            Catch ex As Exception
            End Try

            ' Try to associate file extention .ofd without dependence of Frieldly App Name(Agreed)
            sSubPath = "Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & sExt
            ' The per-user FileExts part follows the same pattern and step numbers as
            ' Try2OpenWithProgID.
            Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sSubPath)
            If Key Is Nothing Then
                Try
                    Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts", True).CreateSubKey(sExt)
                    iStep = 16 ' create file ext name under auto open
                    Key.CreateSubKey("OpenWithProgids").SetValue(sDocumentType, binValue, RegistryValueKind.None)
                    iStep = 18
                Catch ex As Exception
                    MsgBox("Failed to associate file extention .ofd to this application." & vbCrLf & vbCrLf & ex.Message, vbInformation, "不能建立文件关联")
                End Try
                If iStep < 16 Then
                    Return iStep
                End If
            Else
                If Key.OpenSubKey("OpenWithProgids") Is Nothing Then
                    Key.Close()
                    Try
                        Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(sSubPath, True)
                        iStep = 15 'create OpenWithProgids key under auto open
                    Catch ex As Exception
                    End Try
                    If iStep < 15 Then
                        Return iStep
                    End If
                    Key.CreateSubKey("OpenWithProgids").SetValue(sDocumentType, binValue, RegistryValueKind.None)
                    iStep = 18
                Else
                    ' When OpenWithProgids already exists, the value is only read and nothing is
                    ' written, so the function returns 11 or 12 from the earlier steps.
                    Dim s As String = CStr(Key.OpenSubKey("OpenWithProgids").GetValue(sDocumentType, "N"))
                End If
            End If

            Key.Close()

            ' The shell is notified on every path that reaches this point, whether or not anything
            ' was written.
            SHChangeNotify(&H8000000, &H1000, IntPtr.Zero, IntPtr.Zero)

            Return iStep
        End If
    End Function


    '
    'Create registry under [HKEY_CLASSES_ROOT]
    'This Function is necessary when Windows Defender SmartScreen is On for release version based on our experiences with upperate vesion
    Private Function RegisterThisApplication0() As Short
        Dim iStep As Short = 0
        ' Path under HKEY_CLASSES_ROOT\Applications, keyed by sAppName, that holds the friendly
        ' name, SupportedTypes and the open command.
        Dim sSubentry As String = "Applications\" & sAppName

        Dim key As RegistryKey
        Try
            ' Only an exception sets the failure path here. A missing key returns Nothing, iStep
            ' becomes 1, and that leads to the creation branch.
            key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sSubentry, False)
            iStep = 1
        Catch ex As Exception
            MsgBox("需要以管理员身份运行这个程序.", vbInformation, "Step 1")
        End Try
        If 0 = iStep Then
            Return 0
        ElseIf key Is Nothing Then
            Try
                ' If Applications is missing, key stays Nothing and CreateSubKey below throws. The
                ' Catch then shows the administrator message, because iStep is still below 6.
                key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Applications", True)
                iStep = 2
            Catch ex As Exception
            End Try
            If iStep < 2 Then
                MsgBox("无法注册，需要以管理员身份运行", vbCritical, "Step 2")
                Return 0
            End If

            Try
                key.CreateSubKey(sAppName).SetValue("FriendlyAppName", "OFD全电发票阅读器")
                key.Close()
                System.Threading.Thread.Sleep(200)
                key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sSubentry, True)
                ' iStep 6 is set before SupportedTypes is written, so a failure after this point
                ' gives no message and falls through to the command step.
                iStep = 6
                Dim skey As RegistryKey
                skey = key.CreateSubKey("SupportedTypes")
                ' SupportedTypes lists extensions as value names with empty string data.
                skey.SetValue(".ofd", "") 'version 1.0.0.2
                skey.SetValue(".zip", "")
                skey.SetValue(".xml", "") ' version 1.0.0.3
            Catch ex As Exception
                If iStep < 6 Then
                    MsgBox("需要以管理员身份运行这个程序." & vbCrLf & vbCrLf & ex.Message, vbInformation, "Step 3")
                End If
            End Try
            If iStep < 6 Then
                Return 0
            End If
        Else

            ' An existing entry without SupportedTypes gets the three types and returns 10 at
            ' once, without checking its command.
            If key.OpenSubKey("SupportedTypes") Is Nothing Then
                Try
                    key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sSubentry, True)
                    iStep = 5
                Catch ex As Exception
                    MsgBox("需要以管理员身份运行这个程序." & vbCrLf & vbCrLf & ex.Message, vbInformation, "Step 5")
                End Try
                If iStep < 5 Then
                    Return 0
                End If
                Dim subkey As RegistryKey
                subkey = key.CreateSubKey("SupportedTypes")
                subkey.SetValue(".ofd", "") 'version 1.0.0.2
                subkey.SetValue(".zip", "")
                subkey.SetValue(".xml", "")
                key.Close()
                Return 10
            Else
                ' 5 marks that the key was found complete but is only open read-only. The command
                ' step below reopens it writable before writing.
                iStep = 5
            End If
        End If

        If key.OpenSubKey("shell\open\command") Is Nothing Then
            If 5 = iStep Then
                Try
                    key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sSubentry, True)
                    iStep = 6
                Catch ex As Exception
                End Try
                If iStep < 6 Then
                    Return iStep
                End If
            End If
            Try
                key.CreateSubKey("shell").CreateSubKey("open").CreateSubKey("command").SetValue("", """" & sPath4App & "\" & sAppName & """ ""%1""")
                iStep = 10
                key.Close()
            Catch ex As Exception
            End Try
        Else
            ' A command counts as correct when it contains the quoted full path of the executable,
            ' so extra arguments are allowed. Otherwise it is replaced and 10 is returned on
            ' success.
            If CStr(key.OpenSubKey("shell\open\command").GetValue("", "")).Contains("""" & sPath4App & "\" & sAppName & """") Then 'sAppName by defult and contain directory
                iStep = 10
            End If
            If iStep < 10 Then
                Try
                    key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sSubentry, True)
                    key.OpenSubKey("shell\open\command", True).SetValue("", """" & sPath4App & "\" & sAppName & """ ""%1""")
                    iStep = 10
                    key.Close()
                Catch ex As Exception
                    MsgBox("Failed to register this application for ofd file" & vbCrLf & vbCrLf & ex.Message, vbInformation, "shell open")
                End Try
            End If
        End If

        ' 10 means the command is in place. 0 means an early failure, and 5 or 6 means the command
        ' could not be written.
        Return iStep
    End Function

    Private Sub ShowMessage(ByVal sMsg As String, ByVal iStep As Integer)
        ' Label1 shows the message and Label2 shows the step number, for example "Step 12".
        Label1.Text = sMsg
        Label2.Text = "Step " & iStep.ToString
    End Sub

    Private Sub SetErrorMessage(ByVal iStep As Integer)
        ' The fixed text asks the user to run the program as administrator, and Label2 shows the
        ' step where it stopped.
        Label1.Text = "需要以管理员身份来运行！"
        Label2.Text = "Error at Step " & iStep.ToString
    End Sub

End Class
