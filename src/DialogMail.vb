''' <summary>
''' A dialog that shows a prepared mail for the user to copy by hand. The caller sets Q_MailBody and
''' optionally iJob before showing it, and the Load handler moves the stored body into RichBody and
''' may overwrite TextBox1. Labels 4, 5 and 6 underline on hover like links. Clicking a label, or
''' the field it pairs with, copies the trimmed text of tColTo, TextBox1 or RichBody to the
''' clipboard. OK closes the dialog with DialogResult.OK.
''' </summary>
Public Class DialogMail
    Dim sBody As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Write-only. The value waits in sBody and reaches RichBody only in DialogMail_Load, so it
    ''' must be set before the form loads.
    ''' </summary>
    Public WriteOnly Property Q_MailBody() As String
        Set(ByVal value As String)
            Me.sBody = value
        End Set
    End Property
    ''' <summary>
    ''' Any value above zero makes Load replace TextBox1's text with a fixed notice. Zero or below
    ''' leaves TextBox1 unchanged.
    ''' </summary>
    Public iJob As Integer = 0
    Private Sub DialogMail_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With Label4
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With
        With Label5
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With
        With Label6
            AddHandler .MouseEnter, AddressOf Label_MouseEnter
            AddHandler .MouseLeave, AddressOf Label_MouseLeave
        End With

        RichBody.Text = sBody

        If iJob > 0 Then
            TextBox1.Text = "不能在线注册，需要企业版的XML阅读器"
        End If

    End Sub

    Private Sub Label_MouseEnter(sender As Object, e As EventArgs)
        Dim thisLabel As Label = DirectCast(sender, Label)

        ' The new font keeps the label's family and size but has only the Underline style.
        ' MouseLeave then sets Regular, so any bold or italic from the designer is lost after the
        ' first hover.
        thisLabel.Font = New System.Drawing.Font(thisLabel.Font, FontStyle.Underline)
    End Sub

    Private Sub Label_MouseLeave(sender As Object, e As EventArgs)
        Dim thisLabel As Label = DirectCast(sender, Label)

        thisLabel.Font = New System.Drawing.Font(thisLabel.Font, FontStyle.Regular)
    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs) Handles Label4.Click
        My.Computer.Clipboard.SetText(tColTo.Text.Trim)
    End Sub

    Private Sub Label5_Click(sender As Object, e As EventArgs) Handles Label5.Click
        My.Computer.Clipboard.SetText(TextBox1.Text.Trim)
    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click
        My.Computer.Clipboard.SetText(RichBody.Text.Trim)
    End Sub

    ''' <summary>
    ''' Clicking the field itself copies the same text that Label4 copies.
    ''' </summary>
    Private Sub tColTo_Click(sender As Object, e As EventArgs) Handles tColTo.Click
        My.Computer.Clipboard.SetText(tColTo.Text.Trim)

    End Sub

    Private Sub TextBox1_Click(sender As Object, e As EventArgs) Handles TextBox1.Click
        My.Computer.Clipboard.SetText(TextBox1.Text.Trim)
    End Sub

    Private Sub RichBody_Click(sender As Object, e As EventArgs) Handles RichBody.Click
        My.Computer.Clipboard.SetText(RichBody.Text.Trim)
    End Sub
End Class
