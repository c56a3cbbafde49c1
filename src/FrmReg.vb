Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.ComponentModel

Public Class FrmReg
    ''' <summary>
    ''' Set to 2 once the text box handlers are attached, so later Activated events skip
    ''' re-attaching them; FormClosing forces an OK result only when this is 10.
    ''' </summary>
    Dim sAttention As String = ""
    Dim iLoaded As Integer = 0
    Dim iJob As Int16 = 0
    Dim dtClient As DataTable
    Dim sFileXML As String = ""
    Dim iVersion As Int32
    Dim iClicked As Integer = 0
    ''' <summary>
    ''' Outlook application object from GetMailAccount, kept on the form after the account lookup.
    ''' </summary>
    Dim objOL As Object
    ''' <summary>
    ''' Number taken from the focused text box name (TextBox7 gives 7); the keyboard navigation
    ''' steps from it.
    ''' </summary>
    Dim iCtrlSeq As Integer
    ''' <summary>
    ''' Text of the box when it gained focus; Escape restores it, and an empty value means Escape
    ''' clears the box instead.
    ''' </summary>
    Dim sOriginal As String = ""
    Dim sMyCell As String = ""
    Dim sEmail As String = ""
    Dim sContact As String = ""
    Dim iNewID As Int16 = 0
    Dim conn As SqlConnection
    Dim conMyID As Integer = 0
    Dim sMyTaxID As String = ""
    Dim sCompanyName As String = ""
    Dim sJobTitle As String = ""
    ''' <summary>
    ''' Becomes 10 only when the email address was read from an Outlook account; SendEmail sends
    ''' nothing below 10, and the value is written as MARK2 on the server.
    ''' </summary>
    Dim iMailType As Integer = 0
    ''' <summary>
    ''' Becomes 2 after the registration step in CmdSend_Click; from then on a clipboard text with
    ''' the personal marker is accepted as the authorization code.
    ''' </summary>
    Dim iPhase As Integer = 0
    ''' <summary>
    ''' Last text taken from the clipboard or TextBox11, checked by Verify4CompanyVersionAuthCode
    ''' and CheckClipboard.
    ''' </summary>
    Dim sCopy As String = ""

    Private Sub FrmReg_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Dim xC As Object
        ' Handlers are attached on the first activation, not in Load. The guard stops a second set
        ' of handlers on every later activation, which would otherwise run each event twice.
        If Me.iLoaded < 2 Then
            For Each xC In Me.Controls
                ' Only controls named TextBox… get the shared handlers; the cast below assumes
                ' every such control really is a TextBox.
                If xC.Name.ToString.StartsWith("TextBox") Then
                    With CType(xC, TextBox)
                        AddHandler .Enter, AddressOf TextBox1_Enter
                        AddHandler .Leave, AddressOf TextBox1_Leave
                        AddHandler .Click, AddressOf TextBox1_Click
                        AddHandler .KeyDown, AddressOf TextBox5_KeyDown
                    End With
                End If
            Next
            Me.iLoaded = 2
        End If
        ' After registration the user may switch to a mail client and copy the code. Returning to
        ' the form raises Activated, so a valid code on the clipboard closes the dialog with OK
        ' and needs no further click.
        If iPhase = 2 Then
            If Me.CheckClipboard = 2 Then
                DialogResult = System.Windows.Forms.DialogResult.OK
                Close()
            End If
        End If
    End Sub


    '取得Mac Address for win7,win10
    Private Function GetMac4Win7() As String
        Dim Mac As String = ""
        ' Result is the address of the first adapter of type Ethernet, in the order
        ' GetAllNetworkInterfaces returns them, written as hex digits with the dashes removed;
        ' with no such adapter the result is empty.
        Dim AdapterList() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces()
        For Each NetAdapter In AdapterList
            If NetAdapter.NetworkInterfaceType = NetworkInterfaceType.Ethernet Then
                Mac = BitConverter.ToString(NetAdapter.GetPhysicalAddress().GetAddressBytes()).Replace("-", "").Trim()
                Exit For
            End If
        Next
        Return Mac
    End Function


    Private Sub GotoNextControl(ByVal iTargetSeq As Integer)
        Dim sName As String
        Try
            ' Sequence numbers map to controls: above 10 jumps to the send button, below 5 wraps
            ' to TextBox5, anything else focuses TextBoxN. A name with no control returns Nothing,
            ' Focus then throws, and the Catch ignores the move.
            If iTargetSeq > 10 Then
                Me.cmdSend.Focus()
            ElseIf iTargetSeq < 5 Then
                sName = "TextBox5"
                Me.Controls(sName).Focus()
            Else
                Me.iCtrlSeq = iTargetSeq
                sName = "TextBox" + iTargetSeq.ToString
                Me.Controls(sName).Focus()
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub TextBox_EscapePressed(ByVal tCurrent As TextBox)
        Dim textBox As TextBox
        textBox = tCurrent
        ' With no original text, Escape just clears the box. Otherwise it puts back the text
        ' captured on Enter and selects it, so the next keystroke replaces it.
        If String.IsNullOrEmpty(Me.sOriginal) Then
            If Not String.IsNullOrEmpty(textBox.Text) Then
                textBox.Clear()
            End If
        Else
            If String.IsNullOrEmpty(textBox.Text) Then
                textBox.Text = Me.sOriginal
            ElseIf Not String.Equals(Me.sOriginal, textBox.Text) Then
                textBox.Text = Me.sOriginal
            End If
            textBox.SelectAll()
        End If
        textBox = Nothing
    End Sub

    Private Sub TextBox1_Enter(sender As Object, e As EventArgs)
        With CType(sender, TextBox)
            ' "TextBox" is seven characters, so Substring(7) leaves the number: TextBox11 gives
            ' 11. A control named differently would make CInt throw.
            Me.iCtrlSeq = CInt(.Name.Substring(7))
            .BackColor = SystemColors.Info

            If String.IsNullOrEmpty(.Text) Then
                Me.sOriginal = ""
            Else
                ' Keeps the entry value for Escape, and selects it so typing overwrites it.
                Me.sOriginal = .Text
                .SelectAll()
            End If
        End With
        ' Resets the click flag so that the first click after entering selects all text once.
        Me.iClicked = 0
    End Sub

    Private Sub TextBox1_Leave(sender As Object, e As EventArgs)
        With CType(sender, TextBox)
            .BackColor = SystemColors.Window
        End With
    End Sub

    Private Sub TextBox1_Click(sender As Object, e As EventArgs)
        ' The first click after focus selects the whole value; later clicks only place the caret.
        ' Without the flag, each click would undo the user's own caret placement.
        If (Me.iClicked = 0) Then
            If Not String.IsNullOrEmpty(Me.sOriginal) Then
                CType(sender, TextBox).SelectAll()
                Me.iClicked = 1
            End If
        End If
    End Sub


    Private Sub FrmReg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sMail As String
        Me.iLoaded = 0

        Me.LabelSwitch.Visible = False
        If ModThis.sUser = "devuser_" Then
            LabelSwitch.Visible = True
        End If
        With Me.Label1
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With
        With Me.LabelSwitch
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With
        With Me.Label11
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With

        Me.TextBox5.ReadOnly = True
        Me.TextBox6.ReadOnly = True

        ' Saved form values live in the user folder and are read back here on each load.
        Me.sFileXML = ModThis.sUserPath + "\Order-XML.tbl"

        Dim iRows As Integer = 0
        ' Table rows pair a caption (column Label) with a value (column F1). Row 0 maps to
        ' TextBox5 and row 4 maps to TextBox9, so row index = box number − 5.
        dtClient = MakeDataTable("CompanyInfo")
        If My.Computer.FileSystem.FileExists(Me.sFileXML) Then
            Me.dtClient.ReadXml(Me.sFileXML)
            iRows = dtClient.Rows.Count
            ' Only a file with exactly five rows is trusted. Any other count clears the table, and
            ' the five caption rows are rebuilt below.
            If iRows = 5 Then
                Try
                    With dtClient
                        Try
                            ' A value that was never entered reads back as DBNull, and CStr would
                            ' throw on it, so it is tested first.
                            If Not IsDBNull(Me.dtClient.Rows(0).Item(1)) Then
                                Me.TextBox5.Text = CStr(.Rows(0).Item(1))
                            End If
                            Me.TextBox6.Text = CStr(.Rows(1).Item(1))
                        Catch ex As Exception
                        End Try

                        For i As Integer = 7 To 9
                            Try
                                ' Rows 2–4 fill TextBox7–9. A bad single value is skipped without
                                ' stopping the others.
                                Me.Controls("TextBox" + i.ToString).Text = CStr(.Rows(i - 5).Item(1))

                            Catch ex As Exception
                            End Try
                        Next
                    End With
                Catch ex As Exception
                    iRows = 0
                End Try
                If iRows = 0 Then Me.dtClient.Rows.Clear()
            Else
                dtClient.Clear()
                iRows = 0
            End If
        End If

        If iRows = 0 Then
            ' Creates the five caption rows (tax ID, company name, contact, job title, email) with
            ' empty values. GetInputValues and GetCompanyInfo depend on these five rows being
            ' present.
            AddRows2Tbl(dtClient, "公司税号,公司名称,联系人,职位,邮箱")
        End If

        ' The tax ID and company name always come from the current invoice data, overriding
        ' whatever the saved file held for rows 0 and 1.
        Me.sMyTaxID = ModThis.sTaxID
        Me.sCompanyName = ModThis.sBuyer
        Me.TextBox5.Text = sMyTaxID
        ' The displayed name is capped at 50 characters; Register2Server cuts it again to 30
        ' before an insert.
        If Me.sCompanyName.Length > 50 Then
            Me.sCompanyName = Me.sCompanyName.Substring(0, 50)
        End If
        Me.TextBox6.Text = sCompanyName

        sMail = Me.GetMailAccount
        ' An Outlook address is locked in as the email and sets iMailType to 10, which is what
        ' lets SendEmail send automatically.
        If sMail.Contains("@") Then
            Me.TextBox9.Text = sMail
            iMailType = 10
            Me.TextBox9.ReadOnly = True
        End If

    End Sub

    Private Sub Label_MouseEnter(sender As Object, e As EventArgs)
        Dim thisLabel As Label
        thisLabel = CType(sender, Label)
        thisLabel.Font = New Font(thisLabel.Font, FontStyle.Underline)
    End Sub
    Private Sub Label_MouseLeave(sender As Object, e As EventArgs)
        Dim thisLabel As Label
        thisLabel = CType(sender, Label)
        thisLabel.Font = New Font(thisLabel.Font, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' Returns an SMTP address from the Outlook profile, or an empty string when Outlook cannot be
    ''' reached or no account has an @.
    ''' </summary>
    Function GetMailAccount() As String
        Dim iRet As Integer = 0
        Dim sEmail As String

        Try
            ' GetObject with no path attaches to an Outlook that is already running. When it
            ' fails, CreateObject below starts a new instance.
            Me.objOL = GetObject(, "Outlook.Application")
            iRet = 1
        Catch ex As Exception
        End Try
        If Me.objOL Is Nothing Then iRet = 0

        If iRet = 0 Then
            Try
                Me.objOL = CreateObject("Outlook.Application")
                iRet = 1
            Catch ex As Exception
            End Try
            If Me.objOL Is Nothing Then iRet = 0
        End If

        If iRet > 0 Then
            sEmail = ""
            Try
                ' Accounts whose address starts with "outlook" are blanked and skipped. The loop
                ' stops at the first other address shorter than 20 characters. If none is that
                ' short, the value left is that of the last account read.
                For Each Account In Me.objOL.Session.Accounts
                    sEmail = Account.SmtpAddress
                    If sEmail.Contains("@") Then
                        If sEmail.StartsWith("outlook") Then
                            sEmail = ""
                        Else
                            If sEmail.Length < 20 Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Any COM failure while reading accounts is caught here. The address read so far
                ' is still used if it contains an @.
                iRet = 0
            End Try

            If sEmail.Contains("@") Then
                GetMailAccount = sEmail
            Else
                GetMailAccount = ""
            End If

        Else
            GetMailAccount = ""
        End If

        Return GetMailAccount

    End Function

    ''' <summary>
    ''' Both columns hold strings, matching the Label/F1 layout that ReadXml loads and WriteXml
    ''' saves.
    ''' </summary>
    Private Function MakeDataTable(ByVal TableName As String) As DataTable
        Dim dt As DataTable
        Dim dc As DataColumn

        dt = New DataTable(TableName)

        dc = New DataColumn()

        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "Label"
        dc.ReadOnly = False
        dc.Unique = False
        dt.Columns.Add(dc)

        dc = New DataColumn()
        dc.DataType = System.Type.GetType("System.String")
        dc.ColumnName = "F1"
        dc.ReadOnly = False
        dc.Unique = False
        dt.Columns.Add(dc)

        Return dt
    End Function

    Private Sub CmdSend_Click(sender As Object, e As EventArgs) Handles cmdSend.Click
        Dim iRet As Integer = 0
        Dim sMail As String
        Dim sBody As String
        Dim sMessage As String

        ' Consent is asked only when the checkbox is unticked, and answering No stops before any
        ' input check or network work.
        If Not Me.CheckBox1.Checked Then
            If MsgBox("您好，确认同意我们以后用邮件联系您吗？", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Sub
        End If

        ' GetInputValues returns 2 only after every field passes and the values have been saved to
        ' the XML file; 0 means it already focused or reported the bad field.
        iRet = Me.GetInputValues
        If iRet < 1 Then Exit Sub

        ModThis.sMsgErr = ""
        ' Returns 0 on a connection or SQL failure, −1 for an unusable email, and 2 when the
        ' record exists or was added.
        Dim iCode As Int16 = Register2Server(1)

        ' The connection is closed here as well in case Register2Server returned while it was
        ' still open.
        If Not Me.conn Is Nothing Then
            Try
                Me.conn.Close()
                Me.conn = Nothing
            Catch ex As Exception
            End Try
        End If
        If iCode = 0 Then
            ' The "Error at step 1: " prefix is set only when the database could not be opened, so
            ' that case gets the network-specific message.
            If sMsgErr.StartsWith("Error at step 1: ") Then
                MsgBox("需要确保联网，以在线登记您填写的信息" + vbCrLf + vbCrLf + "如果不能连接外网，请添加微信号 ReaderHelp01 说明情况" + vbCrLf + vbCrLf + sMsgErr, MsgBoxStyle.Information, Me.sCompanyName)
            Else
                MsgBox("未能顺利注册，请添加微信号 ReaderHelp01 说明情况" + vbCrLf + vbCrLf + sMsgErr, MsgBoxStyle.Information, Me.sCompanyName)
            End If
            Exit Sub
        End If

        sMail = "你好，申请免费使用XML格式数电发票阅读器"
        sBody = "同时，我同意使用这个邮箱来收取授权码以及其他软件产品相关的邮件。" + vbCrLf + vbCrLf + Me.GetCompanyInfo

        ' Sends automatically only when the address came from Outlook. Otherwise SendEmail returns
        ' 0, and DialogMail shows the same text for the user to send by hand.
        iRet = Me.SendEmail("注册XML格式数电发票阅读器", sMail + vbCrLf + vbCrLf + sBody)
        If iRet > 0 Then
            Me.cmdSend.Enabled = False
            sMessage = "您好，已自动发送邮件并可一分钟内收到授权码。请稍候检查收件箱或垃圾箱"
            MsgBox(sMessage, MsgBoxStyle.Information, "注册XML格式数电发票阅读器")
            Threading.Thread.Sleep(2000)
        Else
            With DialogMail
                .Q_MailBody = sMail + vbCrLf + vbCrLf + sBody
                .ShowDialog()
                .Dispose()
            End With

            Me.cmdSend.Enabled = False
        End If

        ' Clears old clipboard text before phase 2. From then on, Activated and CheckClipboard
        ' treat any clipboard text holding the marker as the newly received code.
        My.Computer.Clipboard.Clear()
        iPhase = 2

        Me.TextBox11.Enabled = True
    End Sub

    ''' <summary>
    ''' Checks the inputs in form order. On the first failure it focuses or reports that field and
    ''' returns 0. When all pass, it stores the cleaned values in the fields, writes the table to
    ''' the XML file and returns 2.
    ''' </summary>
    Private Function GetInputValues() As Int16
        Dim tBox As Control
        Dim iChk As Integer
        Dim iSeq As Int16

        If String.IsNullOrEmpty(Me.TextBox5.Text) Then
            Return 0
        Else
            Me.sMyTaxID = Me.TextBox5.Text
            ' The tax ID must be exactly 18 characters; Register2Server and GetVariantOfTaxID take
            ' fixed substrings from it.
            If Me.sMyTaxID.Length <> 18 Then
                MsgBox("纳税人识别号的录入正确非常重要，请认真录入", MsgBoxStyle.Information)
                Me.TextBox5.Focus()
                Return 0
            Else
                If Me.sMyTaxID.Contains(",") Then
                    Me.TextBox5.Focus()
                    Return 0
                End If
            End If
        End If

        Me.sCompanyName = Me.TextBox6.Text.Trim
        ' Names containing the "personal" marker are rejected in both full-width and ASCII
        ' parenthesis forms.
        If Me.sCompanyName.Contains("（个人）") Then
            MsgBox("需要是公司名称，而不可以是个人", MsgBoxStyle.Information)
            Me.TextBox6.Focus()
            Return 0
        ElseIf Me.sCompanyName.Contains("(个人)") Then
            MsgBox("需要是公司名称，而不可以是个人", MsgBoxStyle.Information)
            Me.TextBox6.Focus()
            Return 0
        End If

        If String.IsNullOrEmpty(Me.TextBox7.Text) Then
            MsgBox("理解您保护个人隐私。不填写姓名，可以填写称呼？", MsgBoxStyle.Information + MsgBoxStyle.Question, "XML格式数电发票阅读器")
            Me.TextBox7.Focus()
            Return 0
        Else
            Me.sContact = Me.TextBox7.Text.Trim
            ' Single and double quotes are removed from the contact, job title and email before
            ' they are stored.
            If Me.sContact.Contains("'") Then
                Me.sContact = Me.sContact.Replace("'", "")
            End If
            If Me.sContact.Contains("""") Then
                Me.sContact = Me.sContact.Replace("""", "")
            End If
            iChk = Me.CheckContactOK
            If iChk < 1 Then Return 0

            ' The contact is cut to 6 characters only after CheckContactOK has accepted the full
            ' text.
            If Me.sContact.Length > 6 Then
                Me.sContact = Me.sContact.Substring(0, 6)
            End If
        End If

        ' A non-zero result is the number of the first failing box. TextBox9 gets its own email
        ' message; the other boxes are named by the caption in row iSeq − 5.
        iSeq = Me.CheckInputOK
        If iSeq > 0 Then
            tBox = Me.Controls("TextBox" + iSeq.ToString)
            tBox.Focus()
            If iSeq = 9 Then
                MsgBox("理解您保护个人隐私。我们没有要求手机号码，只是邮箱，也不能提供么？", MsgBoxStyle.Information + MsgBoxStyle.Question, "XML格式数电发票阅读器")
            Else
                MsgBox(dtClient.Rows(iSeq - 5)(0).ToString + "需要填写完整", MsgBoxStyle.Information, "申请授权")
            End If
            Return 0
        End If

        If String.IsNullOrEmpty(Me.TextBox8.Text) Then
            Me.sJobTitle = ""
        Else
            Me.sJobTitle = Me.TextBox8.Text.Trim
            If Me.sJobTitle.Contains("'") Then
                Me.sJobTitle = Me.sJobTitle.Replace("'", "")
            End If
            If Me.sJobTitle.Contains("""") Then
                Me.sJobTitle = Me.sJobTitle.Replace("""", "")
            End If
        End If

        If String.IsNullOrEmpty(Me.TextBox9.Text) Then
            MsgBox("理解您想保护个人隐私。并没有要求手机号码，只是邮箱，也不能提供么？", MsgBoxStyle.Information + MsgBoxStyle.Question, "XML格式数电发票阅读器")
            Return 0
        End If

        Me.sEmail = Me.TextBox9.Text.Trim
        If Me.sEmail.Contains("'") Then
            Me.sEmail = Me.sEmail.Replace("'", "")
        End If
        If Me.sEmail.Contains("""") Then
            Me.sEmail = Me.sEmail.Replace("""", "")
        End If
        ' The @ must come after at least one character. Addresses over 50 characters, and a few
        ' placeholder prefixes, are refused without a message.
        If Me.sEmail.IndexOf("@") < 1 Then
            Me.TextBox9.Focus()
            Return 0
        ElseIf Me.sEmail.Length > 50 Then
            Me.TextBox9.Focus()
            Return 0
        ElseIf Me.sEmail.StartsWith("123@") Or Me.sEmail.StartsWith("1234") Then
            Return 0
        End If

        With dtClient
            ' Writes TextBox5–9 back into rows 0–4, trimmed and with empty text stored as "". This
            ' saved form is what Load restores on the next visit.
            For i As Integer = 5 To 9
                If String.IsNullOrEmpty(Me.Controls("TextBox" + i.ToString).Text) Then
                    .Rows(i - 5).Item(1) = ""
                Else
                    .Rows(i - 5).Item(1) = Me.Controls("TextBox" + i.ToString).Text.Trim
                End If
            Next
            .AcceptChanges()
            .WriteXml(Me.sFileXML)
            Return 2
        End With

    End Function

    ''' <summary>
    ''' Returns 1 when every character is an ASCII letter or a space. A digit gives −1 with a rebuke
    ''' message. Any other character with a non-negative Asc value gives 0 with a format message.
    ''' Characters whose Asc value is negative fall through every test and are accepted.
    ''' </summary>
    Private Function CheckContactOK() As Int16
        Dim iLen As Int32
        Dim iAsc As Int32
        Dim iOK As Int16

        If String.IsNullOrEmpty(Me.sContact) Then
            Return 0
        End If

        iLen = Me.sContact.Length
        iOK = 1
        For i As Int32 = 0 To iLen - 1
            iAsc = Asc(Me.sContact.Substring(i, 1))
            If iAsc >= 65 AndAlso iAsc <= 90 Then Continue For
            If iAsc >= 97 AndAlso iAsc <= 122 Then Continue For
            If iAsc = 32 Then Continue For
            If iAsc >= 48 AndAlso iAsc <= 57 Then
                iOK = -1
                MsgBox("懒得理你。待人以诚,这么难吗？ ", MsgBoxStyle.Question)
                Exit For
            End If
            If iAsc >= 0 Then
                iOK = 0
                MsgBox("联系人名称不规范： " + Me.sContact, MsgBoxStyle.Information)
                Exit For
            End If
        Next

        Return iOK
    End Function

    ''' <summary>
    ''' Builds "caption:value" lines from the five rows, each started by a line break. This text
    ''' becomes the body of the registration email.
    ''' </summary>
    Private Function GetCompanyInfo() As String
        Dim sInfo As String = ""
        Dim dRow As DataRow
        With dtClient
            For i As Integer = 0 To 4
                dRow = .Rows(i)
                sInfo &= vbCrLf & dRow.Item(0) & ":" & dRow.Item(1)
            Next
        End With
        Return sInfo
    End Function

    Private Sub AddRows2Tbl(ByRef dtData As DataTable, ByVal sItems As String, Optional ByVal sDelim As String = ",")
        Dim aItems() As String
        Dim dRow As DataRow
        Dim dtMy As DataTable
        Dim iCnt0 As Integer

        ' CType of a String to Char keeps only the first character, so only a one-character
        ' delimiter works. Each part becomes a new row with only the Label column set.
        aItems = sItems.Split(CType(sDelim, Char))
        iCnt0 = UBound(aItems)
        dtMy = dtData

        For iCnt As Integer = 0 To iCnt0
            dRow = dtMy.NewRow()
            dRow.Item(0) = aItems(iCnt)
            dtMy.Rows.Add(dRow)
        Next
        dtMy.AcceptChanges()
        dtMy = Nothing

    End Sub

    ''' <summary>
    ''' Returns the number of the first TextBox5–9 that is empty or too short, or 0 when all pass.
    ''' Contact and job title need at least 2 characters, and the company name needs at least 7
    ''' after trimming.
    ''' </summary>
    Private Function CheckInputOK() As Integer
        '检查这5个输入,输入不足的，返回所在位置
        Dim ctrl As Control
        Dim sValue As String
        Dim iLen As Integer
        Dim iPos As Integer

        For ictrl As Integer = 5 To 9
            ctrl = Me.Controls("TextBox" + ictrl.ToString)
            If String.IsNullOrEmpty(ctrl.Text) Then
                Return ictrl
            Else
                sValue = ctrl.Text.Trim
                iLen = sValue.Length

                Select Case ictrl
                    Case 7, 8
                        If iLen < 2 Then Return ictrl

                    Case 9
                        iPos = sValue.IndexOf("@")
                        If iPos < 1 Then Return ictrl
                        If iPos + 2 > iLen Then Return ictrl
                        iPos = sValue.IndexOf(".", iPos + 2)
                        If iPos < 1 Then Return ictrl
                        If iPos > iLen - 3 Then Return ictrl

                    Case 6
                        If iLen < 7 Then Return ictrl

                End Select
            End If
        Next
        Return 0
    End Function

    Private Sub FrmReg_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.iLoaded = 10 Then
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
        If Not dtClient Is Nothing Then
            ' The form values are saved again on every close, including Cancel, so the next Load
            ' restores them.
            If dtClient.Rows.Count >= 1 Then dtClient.WriteXml(Me.sFileXML)
        End If
    End Sub


    Private Function GetTableNum(ByVal sProv As String) As String
        ' The two-character code from the tax ID is matched against the list as a substring. A
        ' code that is not found gives an empty result, and the table names below then become just
        ' XML or AutoInv with no suffix.
        If "11,12,21,31,32,33,34,35,37,42,43,44,51,61".Contains(sProv) Then
            Return sProv
        End If
        Return ""
    End Function

    '检查server端有没有此公司注册信息，没有的话导入
    Private Function Register2Server(ByVal iType As Int16) As Int16
        '返回-1：邮箱无效。0：联网失败。2：已有或新增。
        Dim iSucceed As Int16
        Dim rTable As DataTable
        Dim sqlDA As SqlDataAdapter
        Dim sqlCmd As SqlCommand
        Dim sTable As String
        Dim sSQL As String
        Dim bAll As Boolean
        Dim iNextId As Int32

        ' Characters 2–3 of the 18-character tax ID choose the per-region table, such as XML33.
        sTable = GetTableNum(Me.sMyTaxID.Substring(2, 2))

        ' The email is checked again here before any network work; −1 means the user has already
        ' been told why.
        If Me.sEmail.Length < 5 Then
            MsgBox("一个邮箱而已，都不能提供么？", MsgBoxStyle.Critical)
            Return -1
        ElseIf Not Me.sEmail.Contains("@") Then
            MsgBox("无效的邮件格式。一个邮箱而已，都不能提供么？", MsgBoxStyle.Critical)
            Return -1
        Else
            iSucceed = 0
            sSQL = "SELECT * FROM XML" + sTable + " WHERE Email=@Email"
        End If
        Try
            ' A new connection is opened on every call. A failure stores a message starting with
            ' "Error at step 1: ", which CmdSend_Click looks for.
            Me.conn = New SqlConnection("Server=db.reader-host.example" + ";Database=<database>" +
                                        ";Uid=<user>" + ";Pwd=<password>" + ";")
            Me.conn.Open()
            iSucceed = 1
        Catch ex As Exception
            ModThis.sMsgErr = "Error at step 1: " + ex.Message
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Failed to register")
        End Try
        If iSucceed = 0 Then Return 0
        iSucceed = 0
        rTable = New DataTable()
        sqlDA = Nothing
        sqlCmd = Me.conn.CreateCommand
        Try
            sqlDA = New SqlDataAdapter()
            sqlCmd.CommandText = sSQL
            sqlCmd.Parameters.AddWithValue("@Email", Me.sEmail)
            sqlDA.SelectCommand = sqlCmd
            ' The lookup by email decides the path: no row means a new insert, and a row means the
            ' existing record is compared and updated.
            sqlDA.Fill(rTable)
        Catch ex As Exception
            ModThis.sMsgErr = "Error at step 2: " + ex.Message
            rTable = Nothing
        Finally
            sqlDA.Dispose()
            sqlCmd.Dispose()
        End Try
        If rTable Is Nothing Then
            Me.conn.Close()
            Me.conn = Nothing
            ModThis.sMsgErr = "Error at step 3: 网络连接不通畅，无法完成注册"
            Return 0
        ElseIf (rTable.Rows.Count < 1) Then
            iNextId = 0
            ' New QIDs come from a single counter row. It is read, incremented and written back,
            ' so a stored 41 gives this record QID 42. If either step fails, iNextId stays below 1
            ' and nothing is inserted.
            sSQL = "SELECT UTID FROM s_ID0"
            Dim sqlCmd2 As SqlCommand = Me.conn.CreateCommand
            sqlCmd2.CommandText = sSQL
            Dim objId As Object = Nothing
            Try
                objId = sqlCmd2.ExecuteScalar
            Catch ex As Exception
                ModThis.sMsgErr = "Error at step 4: " + ex.Message
            End Try

            If Not objId Is Nothing Then
                iNextId = CInt(objId.ToString)
                iNextId += 1
                sqlCmd2.CommandText = "UPDATE s_ID0 SET UTID=" + iNextId.ToString
                Try
                    sqlCmd2.ExecuteNonQuery()
                Catch ex As Exception
                    iNextId = 0
                End Try
            End If
            If iNextId < 1 Then
                If Not sqlCmd2 Is Nothing Then sqlCmd2.Dispose()
                Me.conn.Close()
                Me.conn = Nothing
                Return 0
            End If

            ' The company name is cut to 30 characters before it is inserted.
            If Me.sCompanyName.Length > 30 Then
                Me.sCompanyName = Me.sCompanyName.Substring(0, 30)
            End If

            Dim iMark2 As Int16 = 1
            ' The values are QID = the new id, MARK1 = 1, MARK2 = iMailType (10 when the address
            ' came from Outlook), then the parameterised fields, and Modified = today's date as
            ' yyyyMMdd.
            sSQL = "INSERT INTO XML" + sTable + " (QID,MARK1,MARK2,TaxID,CNAME,Email,Contact,JobTit,Modified) " +
                "VALUES (" + iNextId.ToString + "," + iMark2.ToString + "," + Me.iMailType.ToString
            sSQL = sSQL + ",@TaxID,@CName,@Email,@Contact,@JobTit,'" + Format(Today, "yyyyMMdd") + "')"

            Dim sqlT As SqlTransaction
            ' The insert runs in a transaction, so a failure rolls it back. The connection is
            ' closed in Finally on both outcomes.
            sqlT = Me.conn.BeginTransaction
            sqlCmd2.Transaction = sqlT
            Try
                sqlCmd2.CommandText = sSQL
                sqlCmd2.Parameters.AddWithValue("@TaxID", Me.sMyTaxID)
                sqlCmd2.Parameters.AddWithValue("@CName", Me.sCompanyName)
                sqlCmd2.Parameters.AddWithValue("@Email", Me.sEmail)
                sqlCmd2.Parameters.AddWithValue("@Contact", Me.sContact)
                sqlCmd2.Parameters.AddWithValue("@JobTit", Me.sJobTitle)
                sqlCmd2.ExecuteNonQuery()
                sqlT.Commit()
                iSucceed = 1
            Catch ex As Exception
                sqlT.Rollback()
                iSucceed = 0
                ModThis.sMsgErr = "Error at step 5: " + ex.Message
            Finally
                sqlCmd2.Dispose()
                Me.conn.Close()
                Me.conn = Nothing
            End Try

            If iSucceed = 0 Then
                MsgBox("很不巧，服务器有点拥挤，出现错误，请稍候再试。" + vbCrLf + ModThis.sMsgErr, MsgBoxStyle.Critical, "Failed to register")
                Return 0
            Else
                Me.conMyID = iNextId
                Return 2
            End If

        Else
            ' An existing record keeps its QID. Nothing is written when the tax ID, company name
            ' and contact all match the form.
            Me.conMyID = rTable.Rows(0).Item("QID")

            Dim sContact0 As String = rTable.Rows(0).Item("Contact")
            Dim sNewTaxID As String = rTable.Rows(0).Item("TaxID")
            Dim sNewCName As String = rTable.Rows(0).Item("CNAME")
            If Me.sMyTaxID = sNewTaxID Then
                If sNewCName = Me.sCompanyName Then
                    If sContact0 = Me.sContact Then
                        bAll = True
                    End If
                End If
            End If

            If bAll Then
                Try
                    Me.conn.Close()
                Catch ex As Exception
                End Try
                Me.conn = Nothing
                Return 2
            End If

            ' An update rewrites MARK2, contact, tax ID and company name. It leaves email and job
            ' title as they are, and targets the row by the QID found above.
            sSQL = "UPDATE XML" + sTable + " SET MARK2=" + Me.iMailType.ToString + ",Contact = @Contact,TaxID = @TaxID"
            sSQL = sSQL + ",CNAME = @CName WHERE QID = " + Me.conMyID.ToString

            ' The connection is normally still open from the lookup, so it is reopened only if
            ' something closed it.
            If Me.conn.State <> ConnectionState.Open Then
                Try
                    Me.conn.Open()
                    iSucceed = 2
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Critical)
                End Try
                If iSucceed < 2 Then
                    Return 0
                End If
            End If

            Dim sqlCmd2 As SqlCommand = Me.conn.CreateCommand
            Dim sqlT As SqlTransaction
            sqlT = Me.conn.BeginTransaction
            sqlCmd2.Transaction = sqlT
            Try
                sqlCmd2.CommandText = sSQL
                sqlCmd2.Parameters.AddWithValue("@Contact", Me.sContact)
                sqlCmd2.Parameters.AddWithValue("@TaxID", Me.sMyTaxID)
                sqlCmd2.Parameters.AddWithValue("@CName", Me.sCompanyName)
                sqlCmd2.ExecuteNonQuery()
                sqlT.Commit()
                iSucceed = 1
            Catch ex As Exception
                sqlT.Rollback()
                iSucceed = 0
                ModThis.sMsgErr = "Error at step 6: " + ex.Message
            Finally
                sqlCmd2.Dispose()
                Me.conn.Close()
                Me.conn = Nothing
            End Try

            If iSucceed = 0 Then
                Return 0
            End If
        End If

        Return 2

    End Function

    Private Function CheckOutlook(ByVal iMsg As Integer) As Integer
        Dim aProcess() As Process = Process.GetProcessesByName("Outlook")
        Return aProcess.Length
    End Function

    Private Function SendEmail(ByVal txtSubject As String, ByVal sBody As String) As Integer
        Dim objMail As Object
        Dim iRet As Integer

        ' Automatic sending happens only for an Outlook-sourced address (iMailType 10). Returns 1
        ' once Send is called without error, and 0 otherwise.
        If Me.iMailType < 10 Then Return 0

        iRet = 0

        Try
            objMail = GetObject(, "Outlook.Application")
            iRet = 1
        Catch ex As Exception
        End Try
        If objMail Is Nothing Then iRet = 0

        If iRet = 0 Then
            Try
                objMail = CreateObject("Outlook.Application")
                iRet = 1
            Catch ex As Exception
            End Try
            If objMail Is Nothing Then iRet = 0
        End If

        If iRet = 1 AndAlso objMail Is Nothing Then iRet = 0
        If iRet > 0 Then
            Try
                ' CreateItem(0) creates an Outlook mail item; the subject and body come from
                ' CmdSend_Click, and the recipient is fixed.
                With objMail.CreateItem(0)
                    .Subject = txtSubject
                    .Body = sBody
                    .To = "register@reader-mail.example"
                    .Send()
                End With
            Catch ex As Exception
                iRet = 0
            End Try
        End If
        Return iRet

    End Function

    Private Sub Label5_Click(sender As Object, e As EventArgs)
        Process.Start("www.reader-site.example")
    End Sub


    Private Sub Label5_Enter(sender As Object, e As EventArgs)
        Dim thisLabel As Label
        thisLabel = CType(sender, Label)
        thisLabel.Font = New Font(thisLabel.Font, FontStyle.Underline)
    End Sub

    Private Sub Label5_Leave(sender As Object, e As EventArgs)
        Dim thisLabel As Label
        thisLabel = CType(sender, Label)
        thisLabel.Font = New Font(thisLabel.Font, FontStyle.Regular)
    End Sub

    Private Sub CmdSend_MouseHover(sender As Object, e As EventArgs) Handles cmdSend.MouseHover
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs)
        ' Sets the same value the first Activated event sets, which makes Activated skip attaching
        ' handlers.
        Me.iLoaded = 2
    End Sub

    Private Sub tPO_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            Me.TextBox6.Focus()
        End If
    End Sub


    Private Sub RadioUKey_CheckedChanged(sender As Object, e As EventArgs)
        If Me.RadioUKey.Checked Then
            Me.RadioUKey.BackColor = Color.LightSkyBlue
        Else
            Me.RadioUKey.BackColor = SystemColors.Control
        End If
    End Sub

    Private Sub LblUKey_Click(sender As Object, e As EventArgs)
        Me.RadioUKey.Checked = True
    End Sub

    Private Sub LabelSwitch_Click(sender As Object, e As EventArgs) Handles LabelSwitch.Click
        ' Swaps the identity being registered between the invoice buyer and the vendor. The label
        ' text records which side is shown now, and the name is cut to 50 characters as in Load.
        If Me.LabelSwitch.Text.Contains("销售方") Then
            Me.sMyTaxID = ModThis.sVID
            Me.sCompanyName = ModThis.sVendor
            Me.LabelSwitch.Text = "切换为购买方"
        Else
            Me.sMyTaxID = ModThis.sTaxID
            Me.sCompanyName = ModThis.sBuyer
            Me.LabelSwitch.Text = "切换为销售方"
        End If
        Me.TextBox5.Text = Me.sMyTaxID
        If Me.sCompanyName.Length > 50 Then
            Me.sCompanyName = Me.sCompanyName.Substring(0, 50)
        End If
        Me.TextBox6.Text = sCompanyName
    End Sub

    Private Function GetVariantOfDate(Optional ByVal iAddDays As Integer = 0) As String
        Dim sToday0 As String
        Dim sKey As String
        Dim v1 As Integer
        Dim v2 As Integer
        Dim sT As String

        ' Each of the 8 date digits becomes one character: its code plus 55 plus the matching key
        ' digit. The result changes every day, and iAddDays lets callers build the strings for
        ' earlier days.
        sToday0 = Format(Today.AddDays(iAddDays), "yyyyMMdd")
        sKey = "76801727"
        v1 = 0 : v2 = 0
        sT = ""
        For i As Integer = 0 To 7
            v1 = CInt(sKey.Substring(i, 1))
            v2 = Asc(sToday0.Substring(i))
            v2 += (55 + v1)
            sT += Chr(v2)
        Next

        Return sT
    End Function

    Private Function GetVariantOfTaxID()
        Dim sID As String

        ' The first part comes from the tax ID starting at index 10, at most 7 characters. Each
        ' character code is shifted by one of three offsets according to its band (below 58, above
        ' 79, or in between) plus a key digit. An "m" is then added, followed by characters 2–9
        ' shifted the same way with a second key.
        sID = Me.sMyTaxID.Substring(10)
        Dim sKey As String = "7681288"
        Dim v1 As Integer = 0
        Dim v2 As Integer = 0
        Dim sT As String = ""

        For i As Integer = 0 To sID.Length - 1
            If i > 6 Then Exit For

            v1 = CInt(sKey.Substring(i, 1))
            v2 = Asc(sID.Substring(i))
            If v2 < 58 Then
                v2 += (55 + v1)
            ElseIf v2 > 79 Then
                v2 += (22 + v1)
            Else
                v2 += (32 + v1)
            End If
            sT += Chr(v2)
        Next


        sT = sT + "m"
        sID = Me.sMyTaxID.Substring(2, 8)
        sKey = "64978359"

        For i As Integer = 0 To 7
            v1 = CInt(sKey.Substring(i, 1))
            v2 = Asc(sID.Substring(i))
            If v2 < 58 Then
                v2 += (55 + v1)
            ElseIf v2 > 79 Then
                v2 += (22 + v1)
            Else
                v2 += (32 + v1)
            End If
            sT += Chr(v2)
        Next


        Return sT
    End Function

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
        MsgBox("欢迎联系我们获取企业版，免于在线注册。" + vbCrLf + vbCrLf +
                                   "单个企业100元起，最多1千元。不限制人数",
                   MsgBoxStyle.Information)

    End Sub

    Private Sub TextBoxAuth_Click(sender As Object, e As EventArgs) Handles TextBox11.Click
        Dim sClipboard As String

        If My.Computer.Clipboard.ContainsText Then
            sClipboard = My.Computer.Clipboard.GetText
            If sClipboard.Contains("Authmark553399-key-abc") Then
                Me.TextBox11.Text = sClipboard
                If ModThis.iRegStatus < 2 Then
                    ModThis.iRegStatus = 2
                End If
                My.Computer.FileSystem.WriteAllText(ModThis.sPath4PNG + "\taxc.ofd", Me.sMyTaxID + " " + Me.sCompanyName, False)
                MsgBox("恭喜，已验证通过，可以开始产品体验之旅了！", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)

                DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()

            End If
        End If

    End Sub

    Private Function GetFixedMac() As String
        Dim sRet As String
        Dim iType As Int16 = 0
        Dim iMac As Int16 = 0
        Dim iPos As Int32

        sRet = GetCommandOutput("ipconfig/all")
        If sRet.StartsWith("Err:") Then
            Return ""
        End If
        If Not sRet.Contains("Ethernet") Then
            If Not sRet.Contains("以太网适配器") Then Return ""
        End If

        Dim sMac As String = ""
        Dim line As String
        Dim reader As StringReader
        reader = New StringReader(sRet)
        Do
            line = reader.ReadLine
            ' Reaching the end of the output without a Physical Address line in an Ethernet
            ' section returns the empty sMac.
            If line Is Nothing Then Return sMac

            ' Section headers set iType: Ethernet headers turn it on and wireless headers turn it
            ' off, in both English and Chinese output. Address lines are taken only while it is
            ' on.
            If line.Contains("Ethernet") Then
                iType = 1
            ElseIf line.Contains("以太网适配器") Then
                iType = 1
            ElseIf line.Contains("无线局域") Then
                iType = 0
            ElseIf line.Contains("Wireless") Then
                iType = 0
            End If

            If iType = 1 Then
                If line.Contains("物理地址") Then
                    iMac = 1
                ElseIf line.Contains("Physical Address") Then
                    iMac = 1
                Else
                    iMac = 0
                End If
                If iMac > 0 Then
                    iPos = line.IndexOf(":")
                    If iPos > 0 Then Exit Do
                End If
            End If
        Loop

        ' The text after the first colon is the address. For example, "AA-BB-CC-DD-EE-FF" becomes
        ' "AABBCCDDEEFF", and colon separators are removed the same way.
        sMac = line.Substring(iPos + 1).Trim
        If sMac.Contains("-") Then
            sMac = sMac.Replace("-", "")
        Else
            sMac = sMac.Replace(":", "")
        End If

        Return sMac
    End Function

    Private Function Verify4CompanyVersionAuthCode(ByVal iMsg As Int32) As Int16
        Dim sV As String
        Dim iFound As Int32
        Dim sLast As String

        ' The code must contain either the buyer's or the vendor's tax ID from the current
        ' invoice. The side found sets sMyTaxID and sCompanyName, and both the tax-ID check and
        ' the taxc.ofd record use them.
        If Me.sCopy.Contains(ModThis.sTaxID) Then
            sMyTaxID = ModThis.sTaxID
            sCompanyName = ModThis.sBuyer
        ElseIf Me.sCopy.Contains(ModThis.sVID) Then
            Me.sMyTaxID = ModThis.sVID
            Me.sCompanyName = ModThis.sVendor
        Else
            If iMsg > 0 Then
                MsgBox("这不是适用的企业版授权码，与当前发票不一致。请联系我们获取正版授权", MsgBoxStyle.Information)
            End If
            Return 0
        End If

        sV = GetVariantOfTaxID()
        If Not Me.sCopy.Contains(sV) Then
            If iMsg > 0 Then
                MsgBox("这不是当前企业的授权码。请联系我们获取正版授权", MsgBoxStyle.Information)
            End If
            Return 0
        End If

        iFound = 0
        ' Builds the date strings for today and the five days before it. A code therefore passes
        ' on six calendar days, counting the day it was made.
        For i As Integer = 0 To 5
            sV = GetVariantOfDate(-i)
            If Me.sCopy.Contains(sV) Then
                iFound = 1
                Exit For
            End If
        Next

        If iFound = 0 Then
            If iMsg > 0 Then
                MsgBox("授权码已经过期，或者超出了适用范围。请联系我们获取正版授权", MsgBoxStyle.Information)
            End If
            Return 0
        End If

        If ModThis.iRegStatus < 2 Then
            ModThis.iRegStatus = 2
        End If

        '----------------------已经证书受权verified----------------------------------------------------
        sLast = ""
        If My.Computer.FileSystem.FileExists(ModThis.sPath4PNG + "\taxc.ofd") Then
            sLast = My.Computer.FileSystem.ReadAllText(ModThis.sPath4PNG + "\taxc.ofd")
        End If
        ' Adds this company to taxc.ofd only if its tax ID is not already in the file, so repeated
        ' checks do not add the same entry twice.
        If Not sLast.Contains(Me.sMyTaxID) Then
            My.Computer.FileSystem.WriteAllText(ModThis.sPath4PNG + "\taxc.ofd", Me.sMyTaxID + " " + Me.sCompanyName, True)
        End If
        If iMsg > 0 Then
            MsgBox("恭喜，已验证通过，可以开始产品体验之旅了！", MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
        End If
        ModThis.iRegStatus = 2
        ' The setting is saved only when the buyer side was verified.
        If Me.sMyTaxID = ModThis.sTaxID Then ModThis.SaveQFSettings("Reader2026", "2", 0)

        Return 2
    End Function

    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click
        Dim iRet As Int16
        If Not My.Computer.Clipboard.ContainsText Then
            MsgBox("欢迎联系我们获取企业版，免于在线注册。单个企业100元起，最多1千元",
                       MsgBoxStyle.Information)
            Exit Sub
        End If

        Me.sCopy = My.Computer.Clipboard.GetText
        If Not Me.sCopy.Contains("Authmark553399") Then
            MsgBox("欢迎联系我们获取企业版，免于在线注册。单个企业100元起，最多1千元",
                       MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Passing 1 shows every failure reason. The dialog closes with OK only on a result of 2.
        iRet = Me.Verify4CompanyVersionAuthCode(1)
        If iRet < 1 Then Exit Sub
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub

    Private Sub TextBox11_Validated(sender As Object, e As EventArgs) Handles TextBox11.Validated
        Dim iRet As Int16
        Dim sCopy0 As String
        If String.IsNullOrEmpty(Me.TextBox11.Text) Then
            Exit Sub
        End If
        sCopy0 = Me.TextBox11.Text.Trim
        Me.sCopy = sCopy0

        ' Before online registration only a company-version code is accepted here. After phase 2,
        ' any text with the personal marker registers the user and overwrites taxc.ofd with the
        ' current company.
        If Me.iPhase < 2 Then
            If Not Me.sCopy.Contains("comAuthmark5533") Then
                MsgBox("未能在线注册，需要企业版的特别授权码", MsgBoxStyle.Information, "XML格式数电发票阅读器")
                Exit Sub
            Else
                iRet = Me.Verify4CompanyVersionAuthCode(0)
                If iRet < 1 Then Exit Sub

            End If
        Else

            If Not Me.sCopy.Contains("Authmark553399-key-abc") Then
                MsgBox("没有包含正确的授权码", MsgBoxStyle.Information, "XML格式数电发票阅读器")
                Exit Sub
            End If

            If ModThis.iRegStatus < 2 Then
                ModThis.iRegStatus = 2
            End If

            My.Computer.FileSystem.WriteAllText(ModThis.sPath4PNG + "\taxc.ofd", Me.sMyTaxID + " " + Me.sCompanyName, False)
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    '取得命令行输出
    Private Function GetCommandOutput(ByVal sCommand As String) As String
        Dim p As Process = New Process()
        Dim psi As ProcessStartInfo = New ProcessStartInfo()

        ' The command runs through cmd /C with no window. Stdout is read after a wait of up to 2
        ' seconds, and a start failure comes back as text starting with "Err:", which GetFixedMac
        ' checks for.
        psi.FileName = "cmd.exe"
        psi.Arguments = "/C " + sCommand
        psi.UseShellExecute = False
        psi.RedirectStandardInput = False
        psi.RedirectStandardOutput = True
        psi.CreateNoWindow = True
        p.StartInfo = psi

        Dim sOutput As String = ""
        Try
            p.Start()
            p.WaitForExit(2000)
            sOutput = p.StandardOutput.ReadToEnd
        Catch ex As Exception
            sOutput = "Err:" + ex.Message
        End Try

        Return sOutput
    End Function

    Private Sub TextBox5_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                Me.GotoNextControl(Me.iCtrlSeq + 1)
            Case Keys.Down
                ' Down moves two boxes from 7 or 8 (7 goes to 9, 8 goes to 10) and one box
                ' elsewhere. Up moves two boxes from anything above 7 (9 goes to 7) and one box
                ' otherwise. GotoNextControl limits the result.
                If Me.iCtrlSeq = 7 Or Me.iCtrlSeq = 8 Then
                    Me.GotoNextControl(Me.iCtrlSeq + 2)
                Else
                    Me.GotoNextControl(Me.iCtrlSeq + 1)
                End If
            Case Keys.Up
                If Me.iCtrlSeq > 7 Then
                    Me.GotoNextControl(Me.iCtrlSeq - 2)
                Else
                    Me.GotoNextControl(Me.iCtrlSeq - 1)
                End If
        End Select
    End Sub

    Private Function GetRandomWords(ByVal iLen As Int32, ByVal iType As Int16) As String
        Dim iMin As Integer = Now.Minute
        Dim iSec As Integer = Now.Second
        Dim sStr As String
        ' The current minute and second digits are joined, so 5:07 gives "57". Shorter results are
        ' padded with a fixed suffix before cutting to iLen. iLen must not be longer than the
        ' padded text, or Substring throws.
        sStr = iMin.ToString + iSec.ToString
        If sStr.Length < iLen Then
            sStr = sStr + "QuickERP"
            Return sStr.Substring(0, iLen)
        Else
            Return sStr.Substring(0, iLen)
        End If

    End Function

    Private Function VariantOfNums(ByVal sInput As String) As String
        Dim iLen As Int32 = sInput.Length
        ' Uses only the last 10 characters, each shifted up by 20 in character code, so "0" (48)
        ' becomes "D" (68). Inputs shorter than 10 give "".
        If iLen < 10 Then
            Return ""
        End If
        Dim iStart As Int32 = iLen - 10
        Dim sOutput As String = ""
        Dim iCode As Integer
        With sInput
            For i = iStart To iLen - 1
                iCode = Asc(.Substring(i, 1))
                sOutput = sOutput + Chr(iCode + 20)
            Next
        End With
        Return sOutput
    End Function

    Function VerifyMyAccount(ByVal sMac As String) As String
        Dim iRet As Int16 = 0
        Dim sTable As String
        Dim sCommand As String
        Dim sConn As String

        sTable = GetTableNum(Me.sMyTaxID.Substring(2, 2))

        ' The query returns one string, Mac + "-" + MARK2 + "-" + [To], for the row matching the
        ' tax ID.
        sCommand = "SELECT Mac+ '-' +convert(nvarchar(2), MARK2) + '-' +[To] FROM AutoInv" + sTable + " WHERE TaxID=@TaxID"
        sConn = "Server=db.reader-host.example" + ";Database=<database>" +
                                        ";Uid=<user>" + ";Pwd=<password>" + ";"

        Dim conn As SqlConnection = New SqlConnection(sConn)
        Dim iTry As Int32
        ' Tries to open the connection up to five times, pausing 100 ms after each failure, before
        ' reporting a connection error.
        For iTry = 1 To 5
            Try
                conn.Open()
                iRet = 1
                Exit For
            Catch ex As Exception
            End Try
            If iRet = 0 Then Threading.Thread.Sleep(100)
        Next

        If iRet = 0 Then
            MsgBox("网络连接不通畅，无法查询用户注册信息", MsgBoxStyle.Critical)
            Return "Err: Connection Failed"
        End If

        Dim sqlCmd As SqlCommand
        Dim obj As Object
        Dim sRet As String

        sqlCmd = conn.CreateCommand()
        sRet = ""
        Try
            sqlCmd.CommandText = sCommand
            sqlCmd.Parameters.AddWithValue("@TaxID", Me.sMyTaxID)
            obj = sqlCmd.ExecuteScalar()
            If obj Is Nothing Then
                sRet = ""
            Else
                sRet = obj.ToString
            End If

        Catch ex As Exception
            iRet = 0

        Finally
            sqlCmd.Dispose()
            conn.Close()
            conn = Nothing
        End Try
        If iRet = 0 Then
            MsgBox("网络连接不通畅，无法查询用户注册信息", MsgBoxStyle.Critical)
            Return "Err: Connection Failed"
        End If

        If String.IsNullOrEmpty(sRet) Then
            MsgBox("Error:尚未注册的公司税号 " + Me.sMyTaxID, MsgBoxStyle.Critical)
            Return "Err:"
        End If

        ' Any result shorter than 20 characters is treated as an error text and returned with an
        ' "Err:" prefix. Callers test that prefix.
        If sRet.Length < 20 Then
            MsgBox("Error:" + sRet, MsgBoxStyle.Critical)
            Return "Err:" + sRet
        End If

        If Not String.IsNullOrEmpty(sMac) Then
            ' When a MAC is supplied, the stored record must start with it, which ties the
            ' registration to this computer.
            If Not sRet.StartsWith(sMac) Then
                MsgBox("不是当前电脑进行的注册登记? " + vbCrLf + vbCrLf + "请确认要获取证书的公司税号：" + Me.sMyTaxID, MsgBoxStyle.Critical)
                Return "Err: Not the same computer"
            End If
        End If

        Dim iPos As Integer
        iPos = sRet.IndexOf("-")
        If iPos < 1 Then Return "Err:" + sRet

        ' Returns everything after the first dash, so "AABBCCDDEEFF-10-<rest>" gives "10-<rest>".
        Return sRet.Substring(iPos + 1)
    End Function

    ''' <summary>
    ''' Returns 2 when the clipboard holds a code that is valid for the current phase, and 0
    ''' otherwise. In phase 2 the personal marker alone is enough. Before that, the text must pass
    ''' the company-version check, which is run with its messages turned off.
    ''' </summary>
    Private Function CheckClipboard() As Int16
        If Not My.Computer.Clipboard.ContainsText Then Return 0

        Me.sCopy = My.Computer.Clipboard.GetText
        If String.IsNullOrEmpty(Me.sCopy) Then Return 0

        If Me.iPhase = 2 Then
            If Not Me.sCopy.Contains("Authmark553399-key-abc") Then Return 0

            Me.TextBox11.Text = Me.sCopy
            If ModThis.iRegStatus < 2 Then
                ModThis.iRegStatus = 2
            End If

            My.Computer.FileSystem.WriteAllText(ModThis.sPath4PNG + "\taxc.ofd", Me.sMyTaxID + " " + Me.sCompanyName, False)
        Else
            If Not Me.sCopy.Contains("comAuthmark5533") Then Return 0
            ' False converts to 0, so Verify4CompanyVersionAuthCode runs without showing any
            ' message boxes.
            If Me.Verify4CompanyVersionAuthCode(False) < 1 Then Return 0
        End If
        Return 2
    End Function

End Class
