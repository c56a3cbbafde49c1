' Shows a caller-supplied DataTable of invoice rows in a read-only grid and turns the picked row
' into a relative file path. The caller must set Q_Table4List before the form loads, because Load
' builds the grid's view from that table. Q_Title sets the window caption. OK, or a double-click
' on a data row, reads KPRQ, InvNo and VCODE from the current row, stores the path for
' Q_ChosenFile and closes with DialogResult OK.
Imports System.Data
Imports System.Data.OleDb

Public Class DlgList
    Private iSetGrid As Int16 = 0
    Private dtList As DataTable
    Private dvShow As DataView
    ''' <summary>
    ''' Holds the built path; it keeps its initial value when the dialog is cancelled, so callers
    ''' should check DialogResult first.
    ''' </summary>
    Private sChosen As String = ""
    Public WriteOnly Property Q_Table4List() As DataTable
        Set(value As DataTable)
            ' Required before the form loads: DlgList_Load and OK_Button_Click both dereference
            ' dtList.
            dtList = value
        End Set
    End Property

    Public ReadOnly Property Q_ChosenFile() As String
        Get
            Return sChosen
        End Get
    End Property

    Public WriteOnly Property Q_Title As String
        Set(value As String)
            Me.Text = value
        End Set
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        '获得文件名
        Dim rqKP As Date, sInvNo As String, sVcode As String
        ' With no current row, the first table row is used instead; an empty table closes the
        ' dialog as Cancel.
        If DataGridView1.CurrentRow Is Nothing Then
            If dtList.Rows.Count > 0 Then
                Dim dr As DataRow = dtList.Rows(0)
                ' CDate and CStr throw on DBNull, so these three columns must be filled.
                rqKP = CDate(dr.Item("KPRQ"))
                sInvNo = CStr(dr.Item("InvNo"))
                sVcode = CStr(dr.Item("VCODE"))
                ' The path is the year of KPRQ, then "\dz_", InvNo, "." and VCODE; for example,
                ' InvNo "00123" and VCODE "pdf" give "<year>\dz_00123.pdf".
                sChosen = rqKP.Year.ToString & "\dz_" & sInvNo & "." & sVcode
            Else
                DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Return
            End If
        Else
            With DataGridView1.CurrentRow
                rqKP = CDate(.Cells("KPRQ").Value)
                sInvNo = CStr(.Cells("InvNo").Value)
                sVcode = CStr(.Cells("VCODE").Value)
            End With
            sChosen = rqKP.Year.ToString & "\dz_" & sInvNo & "." & sVcode
        End If
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DlgList_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Binding to DefaultView keeps any sort or filter already set on the table.
        dvShow = dtList.DefaultView
        Call SetGridView()
    End Sub

    Private Sub SetGridView()
        With DataGridView1
            .RowHeadersVisible = False
            .MultiSelect = True
            ' Copying selected rows puts the header text on the clipboard as well.
            .ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .ReadOnly = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AllowUserToResizeRows = False
            .AllowUserToAddRows = False
            .AllowUserToResizeColumns = True
            .DataSource = dvShow
            .AllowUserToDeleteRows = False

            Dim styNOR As New DataGridViewCellStyle()
            styNOR.ForeColor = Color.Black
            styNOR.Alignment = DataGridViewContentAlignment.MiddleRight
            ' Thousands separators and two decimals, so 1234.5 displays as 1,234.50.
            styNOR.Format = "#,##0.00"
            Dim styTXT As New DataGridViewCellStyle()
            styTXT.ForeColor = Color.Black
            styTXT.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Applied to column 3 only, which shows the date without the time part.
            styTXT.Format = "yyyy-MM-dd"

            With DataGridView1
                ' Columns are addressed by position, so the table's column order must match: index
                ' 3 must be a date and indexes 7 to 9 amounts.
                .Columns(0).Visible = False
                .Columns(1).Visible = False
                .Columns(2).HeaderText = "发票号码"
                .Columns(2).Width = 130
                .Columns(3).HeaderText = "开票日期"
                .Columns(3).Width = 80
                .Columns(3).DefaultCellStyle = styTXT
                .Columns(4).Visible = False
                .Columns(5).HeaderText = "购方名称"
                .Columns(5).Width = 120
                .Columns(6).HeaderText = "商品类别"
                .Columns(6).Width = 120
                .Columns(7).DefaultCellStyle = styNOR
                .Columns(7).HeaderText = "不含税金额"
                .Columns(7).Width = 90
                .Columns(8).HeaderText = "税额"
                .Columns(8).Width = 90
                .Columns(8).DefaultCellStyle = styNOR
                .Columns(9).HeaderText = "价税合计"
                .Columns(9).Width = 100
                .Columns(9).DefaultCellStyle = styNOR
                .Columns(10).HeaderText = "销售方名称"
                .Columns(10).Width = 120
                .Columns(11).HeaderText = "销售方税号"
                .Columns(11).Width = 120
                .Columns(12).Visible = False
                .Columns(13).Visible = False
                .Columns(14).HeaderText = "归档时间"
                .Columns(14).Width = 100
            End With
        End With
        ' Set to 1 once the grid layout has been applied.
        iSetGrid = 1
    End Sub

    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' A double-click on a row runs the same selection path as the OK button.
        If e.RowIndex < 0 Then Return
        ' Reuses the OK handler so both ways of choosing build the same path.
        OK_Button.PerformClick()
    End Sub
End Class
