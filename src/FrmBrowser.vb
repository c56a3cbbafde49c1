' Shows an electronic invoice in a WebBrowser. Analyze4XML reads the invoice XML into shared
' invoice fields and the dtLines table, and CompileHTML turns those fields and rows into one HTML
' page with a QR code, an optional seal image, the two parties, item lines, totals and a note.
' Callers set the Q_ properties and the conversion mode iConvert2html before the form loads.
' FrmBrowser_Load chooses the path: above zero it parses and then renders; mode 2 also sends the
' HTML to the clipboard and marks the form to close on activation; with iJob at zero it only shows
' sQR64. Otherwise it renders from fields that are already filled, and the print, preview and
' verify buttons then act on that page and those fields.
Imports System.Drawing.Imaging
Imports System.IO
Imports ZXing

Public Class FrmBrowser
    ''' <summary>
    ''' Set to -1 by the clipboard-only mode in FrmBrowser_Load; FrmBrowser_Activated closes the
    ''' form when it finds a negative value here.
    ''' </summary>
    Dim iLoaded As Int16 = 0
    ''' <summary>
    ''' The value lands in sQR64, which is read in two ways: as base64 PNG data for the QR image
    ''' when CompileHTML runs without conversion, and as XML text or an address to navigate to when
    ''' iJob is 0.
    ''' </summary>
    WriteOnly Property Q_Base64QR() As String
        Set(ByVal value As String)
            sQR64 = value
        End Set
    End Property
    ''' <summary>
    ''' Path of the invoice XML that Analyze4XML reads when it is given no text; when not empty it
    ''' also becomes the HTML page title in place of the invoice number.
    ''' </summary>
    WriteOnly Property Q_FileFrom As String
        Set(value As String)
            sFileFrom = value
        End Set
    End Property

    ''' <summary>
    ''' Zero selects the plain viewer in FrmBrowser_Load, and any other value selects the invoice
    ''' view with print buttons; a positive value also lets Analyze4XML append the XML Remark to the
    ''' note.
    ''' </summary>
    Dim iJob As Int16 = 0
    WriteOnly Property Q_Job As Int16
        Set(value As Int16)
            iJob = value
        End Set
    End Property

    Dim sQR64 As String = ""
    ''' <summary>
    ''' Item rows that CompileHTML prints. Analyze4XML creates the table when it is Nothing and
    ''' otherwise clears and refills it, so a table passed through Q_Lines is emptied by parsing.
    ''' </summary>
    Dim dtLines As DataTable
    WriteOnly Property Q_Lines As DataTable
        Set(value As DataTable)
            dtLines = value
        End Set
    End Property

    ''' <summary>
    ''' 6 selects the lease layout and 20 the construction layout. Analyze4XML overwrites this
    ''' except for air transport invoices.
    ''' </summary>
    WriteOnly Property Q_Special As Int16
        Set(value As Int16)
            iSpecialBiz = value
        End Set
    End Property
    Dim iSpecialBiz As Int16 = 0
    Dim iVAT As Int32 = 0
    Dim sFileFrom As String = ""

    ''' <summary>
    ''' Button1 starts disabled in the invoice view and is enabled only by DocumentCompleted, so the
    ''' print dialog can open only after the page has loaded.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        WebBrowser1.ShowPrintDialog()
    End Sub
    Private Sub LabelSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("https://bravalix.cn")
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Parsing must fill the shared fields and dtLines before CompileHTML reads them. In mode 2 the
    ''' form is not closed here; closing is left to FrmBrowser_Activated through iLoaded.
    ''' </summary>
    Private Sub FrmBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If iConvert2html > 0 Then
            ' A negative result (not an invoice, or a rejected seller) skips rendering, and the
            ' browser stays empty.
            If Me.Analyze4XML() > 0 Then
                Me.CompileHTML()
            End If
            If iConvert2html = 2 Then
                iLoaded = -1
                Exit Sub
            Else
                ' Mode 1 continues in the invoice view. The page is already rendered, and the
                ' iConvert2html = 0 test below keeps CompileHTML from running a second time.
                iJob = 1
            End If
        End If
        If iJob = 0 Then '非全电发票报销入账归档
            Label1.Visible = False
            Button1.Visible = False
            Button2.Visible = False
            Button3.Visible = False
            ' With the button row hidden, the panel moves to the top and takes the form height
            ' less 66 pixels.
            Panel1.Top = 0
            Panel1.Height = Me.Height - 66
            ' Text that starts with an XML declaration is shown as a document (the signature
            ' view). Anything else is treated as an address, placed in the title bar and navigated
            ' to.
            If sQR64.StartsWith("<?xml") Then
                Me.Text = "查看数电发票的数字签名"
                WebBrowser1.DocumentText = sQR64
            Else
                Me.Text = sQR64
                WebBrowser1.Navigate(sQR64)
            End If
        Else
            Button1.Enabled = False
            ' Browser shortcuts and the context menu are turned off; printing and preview stay
            ' available through Button1 and Button2.
            WebBrowser1.WebBrowserShortcutsEnabled = False
            WebBrowser1.IsWebBrowserContextMenuEnabled = False
            If iTypeVer > 2 Then Me.Text = "查看与打印全电发票"
            If iConvert2html = 0 Then
                Me.CompileHTML()
            End If
        End If
        ' Dropping files onto the browser is disabled in both views.
        WebBrowser1.AllowWebBrowserDrop = False
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Encodes sGraphCode, which only Analyze4XML fills, as a 100 by 100 QR code with no margin and
    ''' UTF-8 text, and returns it as base64 PNG. CompileHTML calls it only when iConvert2html is
    ''' above zero, the path where Analyze4XML has already run.
    ''' </summary>
    Protected Function GetQrCodeWithTax() As String
        Dim oWriter As BarcodeWriter = New BarcodeWriter()
        oWriter.Format = BarcodeFormat.QR_CODE
        Dim opt = oWriter.Options
        opt.Height = 100
        opt.Width = 100
        opt.Margin = 0
        opt.Hints.Add(EncodeHintType.CHARACTER_SET, "UTF-8")
        Dim bmMap As Bitmap = oWriter.Write(sGraphCode)

        Dim oMem As New MemoryStream
        Dim sImage As String = sPath4PNG & "\tax20.png"

        ' The overlay image is cached under sPath4PNG and downloaded only when missing. Download
        ' errors are ignored; if the file is still absent afterwards, the plain QR code is
        ' returned instead.
        If My.Computer.FileSystem.FileExists(sImage) = False Then
            Try
                My.Computer.Network.DownloadFile("https://alnozo.oss-cn-hangzhou.aliyuncs.com/tax20.png", sImage)
                System.Threading.Thread.Sleep(300)
            Catch ex As Exception
            End Try
        End If
        If My.Computer.FileSystem.FileExists(sImage) Then
            ' The QR is copied onto a new 100 by 100 canvas, and the overlay is drawn at its
            ' natural size with its top-left corner at (40, 40). Any part wider or taller than 60
            ' pixels is clipped at the canvas edge.
            Dim bmWaterMask As New Bitmap(sImage)
            '将水印图片画到二维码图片上，放置的位置自己控制好
            Using oBitmap As Bitmap = New Bitmap(100, 100)
                Using g As Graphics = Graphics.FromImage(oBitmap)
                    g.Clear(Color.Transparent) '必须
                    g.DrawImage(bmMap, 0, 0)
                    g.CompositingMode = Drawing2D.CompositingMode.SourceOver
                    g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                    Dim X As Integer = 40
                    Dim Y As Integer = 40
                    g.DrawImage(bmWaterMask, X, Y)
                End Using
                oBitmap.Save(oMem, ImageFormat.Png)
            End Using
            bmWaterMask.Dispose()
        Else
            bmMap.Save(oMem, ImageFormat.Png)
        End If
        ' bmMap is disposed only after either branch has written PNG bytes into oMem, from which
        ' the base64 string is built.
        bmMap.Dispose()

        Return Convert.ToBase64String(oMem.ToArray)

    End Function

    ''' <summary>
    ''' Invoice text fields pass through here before entering the markup, so characters such as &lt;
    ''' and &amp; in names or notes are shown literally and do not alter the table structure.
    ''' </summary>
    Private Function HtmlText(ByVal s As String) As String
        Return System.Net.WebUtility.HtmlEncode(s)
    End Function

    ''' <summary>
    ''' Builds the whole page in one StringBuilder from the shared invoice fields, dtLines,
    ''' iSpecialBiz and iConvert2html. It then either puts the page on the clipboard (mode 2,
    ''' returns 0) or loads it into WebBrowser1 (returns 1). It also rewrites sAmt with thousands
    ''' separators along the way.
    ''' </summary>
    Private Function CompileHTML() As Int16
        Dim sMonth As String = "", sDate As String = ""

        ' Pixel font size for filled-in values, shared by several style rules below.
        Dim f4 As Int32 = 16
        Dim oHTML As New Text.StringBuilder

        If String.IsNullOrEmpty(sFileFrom) Then
            oHTML.Append("<html><head><title>电子发票 " & HtmlText(sInvNo) & "</title>")
        Else
            oHTML.Append("<html><head><title>" & HtmlText(sFileFrom) & "</title>")
        End If

        oHTML.AppendLine()
        oHTML.Append("<style type=""text/css""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("p {color:#800000;}")
        oHTML.AppendLine()
        oHTML.Append("p.right {color:#800000;text-align:right;}")
        oHTML.AppendLine()
        oHTML.Append("p.fill {color:#3B3131;text-align:left;}")
        oHTML.AppendLine()

        oHTML.Append(".sp1 {color:#3B3131;font-size:" & f4.ToString & "px;text-align:center;}")
        oHTML.AppendLine()
        oHTML.Append("td#tot2 {border-right: 1px solid #800000;text-align:center;color:#800000;}")
        oHTML.AppendLine()
        oHTML.Append("table.sys {margin: 0 auto;border: 1px solid #800000;border-collapse: collapse; }")
        oHTML.AppendLine()
        oHTML.Append("table.content {margin: 0 auto;border: 1px solid #800000;border-collapse: collapse;border-style:none solid;}")
        oHTML.AppendLine()
        oHTML.Append("table td.sys {color:#800000;}")
        oHTML.AppendLine()
        oHTML.Append("table td.sysolid {color:#800000;border: 1px solid #800000;}")
        oHTML.AppendLine()
        oHTML.Append("table td.smiddle {color:#800000;text-align:center;}")
        oHTML.AppendLine()
        oHTML.Append("table td.sright {color:#800000;text-align:right;}")
        oHTML.Append("table td.xsfont {font-size:14px;text-align:center;}")
        oHTML.AppendLine()
        oHTML.Append("table td.fill {color:#3B3131;font-size:" & f4.ToString & "px;text-align:left;}")
        oHTML.AppendLine()
        oHTML.Append("table td.fmiddle {color:#3B3131;font-size:" & f4.ToString & "px;text-align:center;}")
        oHTML.AppendLine()
        oHTML.Append("table td.number {color:#3B3131;font-size:" & f4.ToString & "px;text-align:right;}")
        oHTML.AppendLine()
        oHTML.Append("table td.rednum {color:red;font-size:" & f4.ToString & "px;text-align:right;}")
        oHTML.AppendLine()
        oHTML.Append("table td.stot {color:#800000;border-bottom: 1px solid #800000;text-align:center;}")
        oHTML.AppendLine()
        oHTML.Append("table td.totfill {color:#000000;border-bottom: 1px solid #800000;text-align:right;}")
        oHTML.AppendLine()
        oHTML.Append("table td#totsum {color:#000000;text-align:left;}")
        oHTML.AppendLine()
        oHTML.Append(".typetitle {color:#800000;padding:5px 0px 6px 0px; text-align:center; font-size:26px;}")

        ' Mode 2 output underlines the title with a 1px border plus a 2px line drawn by ::after;
        ' the on-screen page uses a 3px double border instead.
        If iConvert2html = 2 Then
            oHTML.Append(".textwithlineA::after {content: """";margin-top: 12px;display: block;width: 100%;border-bottom:  2px solid #800000;}")
            oHTML.Append(".textbottom {border-bottom:1px solid #800000;}")
        Else
            oHTML.Append(".textbottom {border-bottom:3px double #800000;}")
        End If

        oHTML.Append("</style></head>")
        oHTML.AppendLine()

        oHTML.Append("<body><div style=""width:1000px;margin:10 auto""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<div style=""width:1000px; height:105px;""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<table border=""0""")
        oHTML.Append(" cellpadding=""0""")
        oHTML.Append(" cellspacing=""0""")
        oHTML.Append(" style=""width:1000px;""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<tr height=""100""")
        oHTML.Append(" class=""sys""")
        oHTML.Append(">")
        oHTML.AppendLine()
        '防止单色打印清晰度方面QR码可能会叠加混淆，1%的左边距可能让打印出的纸张发票多出 0.5厘米
        oHTML.Append("<td width=""1%""")
        oHTML.Append("><td width=""12%""")
        oHTML.Append("><image width=""100""")
        oHTML.Append(" height=""100""")
        ' A parsed invoice gets a QR code generated from sGraphCode; otherwise sQR64 must already
        ' hold base64 PNG data set through Q_Base64QR.
        If iConvert2html > 0 Then
            oHTML.Append(" src=""data:image/png;base64," & GetQrCodeWithTax() & """")
        Else
            oHTML.Append(" src=""data:image/png;base64," & sQR64 & """")
        End If
        oHTML.Append(" vertical-align: top;></td>")
        oHTML.AppendLine()

        oHTML.Append("<td width=""16%""")
        ' iSpecialBiz adds a subtitle beside the QR code: 6 for real estate lease, 20 for
        ' construction. Any other value leaves the cell empty.
        If iSpecialBiz = 6 Then
            oHTML.Append("><br><p>不动产经营租赁服务</p> </td>")
        ElseIf iSpecialBiz = 20 Then
            oHTML.Append("><br><p>建筑服务</p> </td>")
        Else
            oHTML.Append("></td>")
        End If
        oHTML.AppendLine()

        Dim sImage As String = ""
        sImage = sPath4PNG & "\" & sRegID & ".png" '金税准予税务登记证号

        ' The seal image named after sRegID is cached locally. A missing file is downloaded, and a
        ' cached file under 15 KB (15 × 1024 = 15,360 bytes) is deleted and fetched again.
        ' Failures are ignored, leaving either no file or the old one.
        If My.Computer.FileSystem.FileExists(sImage) = False Then
            Try
                My.Computer.Network.DownloadFile("https://alnozo.oss-cn-hangzhou.aliyuncs.com/" & sRegID & ".png", sImage)
                System.Threading.Thread.Sleep(300)
            Catch ex As Exception
            End Try
        Else
            Dim oFile As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(sImage)
            If (oFile.Length / 1024) < 15 Then
                Try
                    My.Computer.FileSystem.DeleteFile(sImage)
                    System.Threading.Thread.Sleep(100)
                    My.Computer.Network.DownloadFile("https://alnozo.oss-cn-hangzhou.aliyuncs.com/" & sRegID & ".png", sImage)
                    System.Threading.Thread.Sleep(200)
                Catch ex As Exception
                End Try
            End If
        End If
        Dim iSuccess As Int16 = 0
        ' The file is decoded and re-encoded as PNG, so any format Bitmap can read ends up in a
        ' PNG data URI. iSuccess stays 0 if decoding throws, and the page then falls back to the
        ' seal-less title cell.
        If My.Computer.FileSystem.FileExists(sImage) Then
            Dim oMem As New MemoryStream
            Try
                Dim oBmp As New Bitmap(sImage)
                oBmp.Save(oMem, ImageFormat.Png)
                oBmp.Dispose()
                iSuccess = 1
            Catch ex As Exception
            End Try
            If iSuccess > 0 Then
                Dim vPic As String = Convert.ToBase64String(oMem.ToArray)
                ' A 3% spacer and a 36% cell replace the single 40% cell used without a seal. The
                ' seal is positioned absolutely over the title, 8 px from the top, or 10 px in
                ' mode 2.
                Dim iTop As Int32 = 8
                If iConvert2html = 2 Then iTop = 10
                oHTML.Append("<td width=""3%""</td><td width=""36%"" style=""position:relative""")
                oHTML.Append("><image src=""data:image/png;base64," & vPic & """")
                oHTML.Append(" style=""position:absolute;top:" & iTop.ToString & "px;left:103;""")
                oHTML.Append(" height=""95"">")
            End If
        End If
        If iSuccess = 0 Then
            oHTML.Append("<td width=""40%""")
            oHTML.Append(">")
        End If

        If iConvert2html = 2 Then
            oHTML.Append("<h2 class=""typetitle textbottom textwithlineA"">" & HtmlText(sInvType) & "</h2></td>")
        Else
            oHTML.Append("<h2 class=""typetitle textbottom"">" & HtmlText(sInvType) & "</h2></td>")
        End If

        oHTML.AppendLine()
        oHTML.Append("<td width=""4%""</td>")
        oHTML.Append("<td width=""10%""")
        oHTML.Append(">")
        oHTML.Append("<p class=""right""")
        oHTML.Append(">发票号码：</p><p class=""right""")
        oHTML.Append(">开票日期：</p></td>")
        oHTML.AppendLine()
        oHTML.Append("<td width=""18%""")
        oHTML.Append(">")
        oHTML.Append(" <p class=""fill""") : oHTML.Append(" >" & HtmlText(sInvNo) & "</p><p class=""fill""")
        ' 20211208 2021-12-08 增加2021年12月8日两种日期格式
        If sKPRQ.Contains("-") Then
            ' A dash at index 4 means a dashed year-month-day form. The second dash is searched
            ' for from index 6, so one- and two-digit months both work, and YYYY-MM-DD becomes
            ' YYYY年MM月DD日. Any other dashed form is printed unchanged.
            Dim iPos As Int32 = sKPRQ.IndexOf("-")
            If iPos = 4 Then
                Dim i As Int32 = sKPRQ.IndexOf("-", iPos + 2)
                If i > 0 Then
                    sMonth = sKPRQ.Substring(iPos + 1, i - iPos - 1)
                    sDate = sKPRQ.Substring(i + 1)
                    oHTML.Append(" >" & HtmlText(sKPRQ.Substring(0, 4)) & "年" & HtmlText(sMonth) & "月" & HtmlText(sDate) & "日</p></td></tr></table></div>")
                Else
                    oHTML.Append(" >" & HtmlText(sKPRQ) & "</p></td></tr></table></div>")
                End If
            Else
                oHTML.Append(" >" & HtmlText(sKPRQ) & "</p></td></tr></table></div>")
            End If
        ElseIf sKPRQ.Length = 8 Then
            ' An eight-character value without dashes is split 4/2/2 into year, month and day; any
            ' other length is printed as it stands.
            sMonth = sKPRQ.Substring(4, 2) : sDate = sKPRQ.Substring(6, 2)
            oHTML.Append(" >" & HtmlText(sKPRQ.Substring(0, 4)) & "年" & HtmlText(sMonth) & "月" & HtmlText(sDate) & "日</p></td></tr></table></div>")
        Else
            oHTML.Append(" >" & HtmlText(sKPRQ) & "</p></td></tr></table></div>")
        End If
        oHTML.AppendLine()

        oHTML.Append("<p></p>")
        oHTML.AppendLine()

        ' buyer and vendor
        oHTML.Append("<div style=""width: 1000px; height: 400px;""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<table class=""sys""")
        oHTML.Append(" style=""width:100%""")
        oHTML.Append(" border=""0""")
        oHTML.Append(" cellspacing=""0""")
        oHTML.Append(" cellpadding=""3""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<tr>")
        oHTML.AppendLine()
        ' Each vertical label cell spans all five rows of the party table, one for the buyer and
        ' one for the seller.
        oHTML.Append("<td rowspan=""5""")
        oHTML.Append(" class=""sysolid xsfont""")
        oHTML.Append(" width=""20""")
        oHTML.Append(">购<br>买<br>方<br>信<br>息</td><td>&emsp;</td>")
        oHTML.AppendLine()
        oHTML.Append("<td rowspan=""5""")
        oHTML.Append(" class=""sysolid xsfont""")
        oHTML.Append(" width=""20""")
        oHTML.Append(">销<br>售<br>方<br>信<br>息</td>")
        oHTML.AppendLine()
        oHTML.Append("<td>&emsp;</td></tr>")
        oHTML.AppendLine()
        oHTML.Append("<tr><td")
        oHTML.Append(" class=""sys""")
        oHTML.Append(" width=""480""")
        oHTML.Append(">名称：<span style=""color:#3B3131;""")
        oHTML.Append(">" & HtmlText(sBuyer) & "</span></td>")
        oHTML.AppendLine()
        oHTML.Append("<td")
        oHTML.Append(" class=""sys""")
        oHTML.Append(" width=""480""")
        oHTML.Append(">名称：<span style=""color:#3B3131;""")
        oHTML.Append(">" & HtmlText(sVendor) & "</span></td></tr>")
        oHTML.AppendLine()

        oHTML.Append("<tr><td>&emsp;</td><td>&emsp;</td></tr>")

        oHTML.Append("<tr><td nowrap class=""sys""")
        oHTML.Append(">统一社会信用代码/纳税人识别号：<span style=""color:#3B3131;""")
        oHTML.Append(">" & HtmlText(sTaxID) & "</span></td>")
        oHTML.AppendLine()

        oHTML.Append("<td nowrap class=""sys""")
        oHTML.Append(">统一社会信用代码/纳税人识别号：<span style=""color:#3B3131;""")
        oHTML.Append(">" & HtmlText(sVID) & "</span></td></tr>")
        oHTML.AppendLine()
        oHTML.Append("<tr>")
        oHTML.AppendLine()
        oHTML.Append("<td>&emsp;</td><td></td></tr></table>")
        oHTML.AppendLine()
        oHTML.Append("<table class=""content""")
        oHTML.Append(" style=""width:100%""")
        oHTML.Append(" border=""0""")
        oHTML.Append(" cellspacing=""0""")
        oHTML.Append(" cellpadding=""3""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<tr id=""tab_head_zp""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<td class=""smiddle""")
        oHTML.Append(" width=""30%""")
        If iSpecialBiz = 6 Then '不动产经营租赁
            oHTML.Append(">项 目 名 称</td>")
        ElseIf iSpecialBiz = 20 Then '建筑
            oHTML.Append(">项 目 名 称</td>")
        Else
            oHTML.Append(">项 目 名 称</td>")
        End If
        oHTML.AppendLine()
        oHTML.Append("<td class=""smiddle""")
        oHTML.Append(" width=""20%""")
        ' The second heading follows the layout: property certificate for 6, construction site for
        ' 20, and model otherwise.
        If iSpecialBiz = 6 Then '不动产经营租赁
            oHTML.Append(">产权证书/证号</td>")
        ElseIf iSpecialBiz = 20 Then '建筑
            oHTML.Append(">建筑服务发生地</td>")
        Else
            oHTML.Append(">规格型号</td>")
        End If
        oHTML.AppendLine()
        oHTML.Append("<td class=""smiddle""")
        ' The construction layout replaces the unit, quantity and price headings with one 22.5%
        ' column. For the same reason, item rows skip the quantity and price cells, and the total
        ' rows use narrower spans when iSpecialBiz is 20, keeping six columns in that layout and
        ' eight otherwise.
        If iSpecialBiz = 20 Then
            oHTML.Append(" width=""22.5%""")
            oHTML.Append(">建筑项目名称</td>")
        Else
            oHTML.Append(" width=""4.5%""")
            oHTML.Append(">单位</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""sright""")
            oHTML.Append(" width=""8%""")
            oHTML.Append(">数量</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""sright""")
            oHTML.Append(" width=""10%""")
            oHTML.Append(">单价</td>")
        End If
        oHTML.AppendLine()
        oHTML.Append("<td class=""sright""")
        oHTML.Append(" width=""12%""")
        oHTML.Append(">金额</td>")
        oHTML.AppendLine()
        oHTML.Append("<td class=""sright""")
        oHTML.Append(" width=""5%""")
        oHTML.Append(">税率</td>")
        oHTML.AppendLine()
        oHTML.Append("<td class=""sright""")
        oHTML.Append(" width=""10.5%""")
        oHTML.Append(">税额</td>")
        oHTML.AppendLine()
        oHTML.Append("</tr>")
        oHTML.AppendLine()

        ' dtLines must already be set, by Q_Lines or by Analyze4XML. Columns 1–8 are printed in
        ' this order: name, spec, unit, quantity, price, amount, rate, tax. Column 0 is not
        ' printed.
        Dim lRows As Int32 = dtLines.Rows.Count
        Dim oRow As DataRow

        ' A single line is centred; with several lines, the names are left-aligned.
        For i As Int32 = 0 To lRows - 1
            oRow = dtLines.Rows(i)
            oHTML.Append("<tr height=""20""")
            If lRows = 1 Then
                oHTML.Append("><td class=""fmiddle""")
            Else
                oHTML.Append("><td class=""fill""")
            End If
            oHTML.Append(">" & HtmlText(oRow.Item(1).ToString) & "</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""fmiddle""")
            oHTML.Append(">" & HtmlText(oRow.Item(2).ToString) & "</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""fmiddle""")
            oHTML.Append(">" & HtmlText(oRow.Item(3).ToString) & "</td>")
            oHTML.AppendLine()
            ' Quantity and price are written only when iSpecialBiz is below 20. A zero in either
            ' leaves the cell blank, and zero is how Analyze4XML records a missing quantity or
            ' price.
            If iSpecialBiz < 20 Then
                oHTML.Append("<td class=""number""")
                If oRow.Item(4) = 0 Then
                    oHTML.Append("></td>")
                Else
                    oHTML.Append(">" & oRow.Item(4).ToString & "</td>")
                End If
                oHTML.AppendLine()
                oHTML.Append("<td class=""number""") : If oRow.Item(5) = 0 Then oHTML.Append("></td>") Else oHTML.Append(">" & HtmlText(oRow.Item(5).ToString) & "</td>")
            End If
            oHTML.AppendLine()
            ' Negative amounts and tax get the rednum class and show in red.
            If oRow.Item(6) < 0 Then
                oHTML.Append("<td class=""rednum""")
            Else
                oHTML.Append("<td class=""number""")
            End If
            oHTML.Append(">" & oRow.Item(6).ToString & "</td>") 'Amount
            oHTML.AppendLine()
            oHTML.Append("<td class=""number""")
            oHTML.Append(">" & HtmlText(oRow.Item(7).ToString) & "</td>") 'Rate
            oHTML.AppendLine()
            If oRow.Item(8) < 0 Then
                oHTML.Append("<td class=""rednum""")
            Else
                oHTML.Append("<td class=""number""")
            End If
            oHTML.Append(">" & oRow.Item(8).ToString & "</td></tr>") 'vat
            oHTML.AppendLine()
        Next
        ' Fewer than five lines adds one blank filler row: 80 px for zero to two lines and 30 px
        ' for three or four. Five or more lines add none.
        If lRows < 5 Then
            Dim iLineHeight As Int32
            If lRows < 3 Then
                iLineHeight = 80
            Else
                iLineHeight = 30
            End If
            oHTML.Append("<tr height=""" & iLineHeight.ToString & """")
            oHTML.Append("> <td colspan=""8""")
            oHTML.Append("> </td></tr> ")
            oHTML.AppendLine()
        End If

        oHTML.Append("<tr><td class=""stot""")
        oHTML.Append(">合计</td><td class=""stot""")
        If iSpecialBiz = 20 Then
            oHTML.Append(" colspan=""2""")
        Else
            oHTML.Append(" colspan=""4""")
        End If
        oHTML.Append(">&nbsp;</td>")
        oHTML.AppendLine()

        oHTML.Append("<td class=""totfill""")
        ' sAmt is reformatted in place, so it must hold a value that CDbl accepts; for example
        ' 1234.5 becomes 1,234.50, and later readers of sAmt see that formatted text.
        sAmt = Format(CDbl(sAmt), "#,##0.00")
        oHTML.Append(">¥ " & sAmt & "</td>") 'Amount
        oHTML.Append("<td colspan=""2"" class=""totfill""")
        ' A tax total containing an asterisk is printed as text. A numeric total is formatted like
        ' sAmt, and any other text is printed after the yuan sign.
        If sTotTax.Contains("*") Then
            oHTML.Append(">" & HtmlText(sTotTax) & "</td>") 'VAT
        ElseIf IsNumeric(sTotTax) Then
            oHTML.Append(">¥ " & Format(CDbl(sTotTax), "#,##0.00") & "</td>") 'VAT
        Else
            oHTML.Append(">¥ " & HtmlText(sTotTax) & "</td>") 'VAT
        End If
        oHTML.AppendLine()
        oHTML.Append("</tr>")
        oHTML.AppendLine()

        oHTML.Append("<tr>")
        oHTML.AppendLine()
        oHTML.Append("<td id=""tot2""")
        oHTML.Append(" class=""smiddle""")
        oHTML.Append(">价税合计（大写）</td>") 'Capital
        oHTML.AppendLine()
        ' The capital-amount cell spans the same width as the blank cell in the total row: 4
        ' columns, or 2 in the construction layout.
        Dim iColSpan As Int32 = 4 : If iSpecialBiz = 20 Then iColSpan = 2
        oHTML.Append("<td colspan=""" & iColSpan.ToString & """ class=""fill""")
        oHTML.Append(">" & HtmlText(sCapital) & "</td>" & vbTab) 'Capital
        oHTML.AppendLine()
        oHTML.Append("<td class=""sright""")
        oHTML.Append(">（小写）</td><td colspan=""2""") 'Total
        oHTML.Append(" id=""totsum""")
        ' A comma means sTotal is already formatted, as Analyze4XML leaves it. ButtonVerify_Click
        ' strips the commas in place, so a rebuild after verifying formats the value here.
        If sTotal.Contains(",") Then
            oHTML.Append(">¥ " & HtmlText(sTotal) & "</td></tr></table>")
        Else
            oHTML.Append(">¥ " & Format(CDbl(sTotal), "#,##0.00") & "</td></tr></table>")
        End If
        oHTML.AppendLine()

        ' Notes shorter than 100 characters get a 60 px block with the label stacked in one
        ' paragraph. Longer notes get 100 px, with the two label characters in separate
        ' paragraphs.
        Dim iNoteRows As Int32 = 100
        If sNote.Length < 100 Then iNoteRows = 60
        oHTML.Append("<div style=""width: 1000px; height: " & iNoteRows.ToString & "px;""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<table class=""sys""")
        oHTML.Append(" style=""width:100%""")
        oHTML.Append(" border=""0""")
        oHTML.Append(" cellspacing=""0""")
        oHTML.Append(" cellpadding=""3""")
        oHTML.Append(">")
        oHTML.AppendLine()
        oHTML.Append("<tr style=""height: " & iNoteRows.ToString & "px""")
        oHTML.Append("><td class=""sysolid""")
        oHTML.Append(" width=""20""")
        If iNoteRows = 100 Then
            oHTML.Append("><p>备</p><p>注</p></td> ")
        Else
            oHTML.Append("><p>备<br>注</p></td> ")
        End If
        oHTML.AppendLine()
        oHTML.Append("<td class=""fill""")
        oHTML.Append(" valign=""top""")
        ' Encoding runs before the line breaks are converted, so the <br> tags added here survive.
        ' Replace makes one pass, so two CRLFs in a row collapse to one <br>, while three become
        ' two.
        Dim sNoteHtml As String = HtmlText(sNote)
        If sNoteHtml.Contains(vbCrLf) Then
            sNoteHtml = sNoteHtml.Replace(vbCrLf, "<br>")
            If sNoteHtml.Contains("<br><br>") Then sNoteHtml = sNoteHtml.Replace("<br><br>", "<br>")
            oHTML.Append(">" & sNoteHtml & "</td></tr></table>")
        Else
            oHTML.Append(">" & sNoteHtml & "</td></tr></table>")
        End If
        oHTML.AppendLine()

        oHTML.Append("<table style=""width:100%""")
        oHTML.Append(" border=""0""")
        oHTML.Append(" cellspacing=""0""")
        oHTML.Append(" cellpadding=""3""")
        oHTML.Append(">")
        oHTML.AppendLine()

        oHTML.Append("<tr style=""height: 30px""")
        oHTML.Append("><td width=""20""") : oHTML.Append("></td><td class=""sys""")
        ' A drawer name longer than eight characters that ends in 公司 is labelled as the issuing
        ' unit rather than as the drawer.
        If sKPR.Length > 8 And sKPR.EndsWith("公司") Then
            oHTML.Append(" width=""80""")
            oHTML.Append(">填开单位：</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""fill""")
            oHTML.Append(" width=""500""")
            oHTML.Append(">" & HtmlText(sKPR) & "</td><td></td><td class=""sright""")
        Else
            oHTML.Append(" width=""70""")
            oHTML.Append(">开票人：</td>")
            oHTML.AppendLine()
            oHTML.Append("<td class=""fill""")
            oHTML.Append(" width=""500""")
            oHTML.Append(">" & HtmlText(sKPR) & "</td><td></td><td class=""sright""")
        End If
        oHTML.Append(">数电票技术支持: nortetec.cn</td></tr></table>")
        oHTML.AppendLine()
        oHTML.Append("</div>")
        oHTML.AppendLine()
        oHTML.Append("</div></div></body></html>")
        oHTML.AppendLine()
        ' Mode 2 puts the page on the clipboard, prefixed with html4Inv, the invoice number and a
        ' colon, and never displays it. FrmBrowser_Load ignores the 0 or 1 that says which
        ' happened.
        If iConvert2html = 2 Then
            My.Computer.Clipboard.SetText("html4Inv " & sInvNo & ":" & oHTML.ToString)
            Return 0
        Else
            WebBrowser1.DocumentText = oHTML.ToString
            Return 1
        End If

    End Function

    Private Sub FrmBrowser_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub ButtonPageSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        WebBrowser1.ShowPageSetupDialog()
    End Sub

    Private Sub Label_MouseEnter(sender As Object, e As EventArgs)
        Dim oLabel As Label = DirectCast(sender, Label)
        oLabel.Font = New Font(oLabel.Font, FontStyle.Underline)
    End Sub

    Private Sub Label_MouseLeave(sender As Object, e As EventArgs)
        Dim oLabel As Label = DirectCast(sender, Label)
        oLabel.Font = New Font(oLabel.Font, FontStyle.Regular)
    End Sub


    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click
    End Sub

    ''' <summary>
    ''' The browser control is disposed as soon as the form starts closing.
    ''' </summary>
    Private Sub FrmBrowser_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        WebBrowser1.Dispose()
    End Sub

    ''' <summary>
    ''' Activated fires after Load, so a form that finished its clipboard-only work closes as soon
    ''' as it is shown.
    ''' </summary>
    Private Sub FrmBrowser_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If iLoaded < 0 Then Me.Close()
    End Sub

    Private Sub ButtonPreview_Click(sender As Object, e As EventArgs) Handles Button2.Click
        WebBrowser1.ShowPrintPreviewDialog()
    End Sub

    ''' <summary>
    ''' Up to 600 pixels of form height the panel keeps its size; above that it follows the form at
    ''' 100 pixels less.
    ''' </summary>
    Private Sub FrmBrowser_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim iHeight As Int32 = Me.Height
        If iHeight > 600 Then
            Panel1.Height = iHeight - 100
        End If
    End Sub

    ''' <summary>
    ''' Needs at least eight characters in sKPRQ. The date loses its dashes, and sTotal loses its
    ''' commas in place, so a total of 1,234.50 is sent as 1234.50. The joined string goes both to
    ''' the clipboard and to StartTaxBrowser.
    ''' </summary>
    Private Sub ButtonVerify_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If sKPRQ.Length < 8 Then
            Exit Sub
        End If
        Dim sInvDate As String = sKPRQ.Replace("-", "")
        If sTotal.Contains(",") Then sTotal = sTotal.Replace(",", "")

        Dim s As String = "inv-veri:;" & sInvNo & ";" & sInvDate & ";" & sTotal
        My.Computer.Clipboard.SetText(s)
        StartTaxBrowser(s)

    End Sub

    ''' <summary>
    ''' Comma-separated QR payload that Analyze4XML builds for GetQrCodeWithTax; it stays empty
    ''' until an XML document has been parsed.
    ''' </summary>
    Dim sGraphCode As String = ""

    ''' <summary>
    ''' Fills the shared invoice fields and dtLines from the XML text given, or else from the XML at
    ''' sFileFrom. Returns -1 when LabelName is missing, -2 for the two seller IDs below, and 1
    ''' otherwise. Other required nodes that are missing throw instead of returning.
    ''' </summary>
    Protected Function Analyze4XML(Optional ByVal sDoc As String = "") As Int32
        Dim iStep As Int32 = 1
        ' Empty text means the file at sFileFrom is read; non-empty sDoc is parsed as given.
        If sDoc = "" Then sDoc = My.Computer.FileSystem.ReadAllText(sFileFrom)
        Dim oXMLDoc As New Xml.XmlDocument()
        ' With no resolver, external DTDs or entities referenced by the document are not fetched
        ' while InnerXml parses it.
        oXMLDoc.XmlResolver = Nothing
        oXMLDoc.InnerXml = sDoc
        iStep = 1
        Dim ohead As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/Header/InherentLabel/GeneralOrSpecialVAT")
        Dim sType As String = ""
        ' If the header path or its LabelName child is missing, this access throws. The exception
        ' is caught here, and the document is reported as not being an invoice.
        Try
            sType = ohead("LabelName").InnerText
        Catch ex As Exception
            iStep = 0
        End Try
        If iStep = 0 Then
            MsgBox("不是规范的电子发票文件，无法查看", vbInformation)
            Return -1
        End If
        If sType.Contains("铁路") Then
            iTypeVer = 11
        ElseIf sType.Contains("航空") Then
            iTypeVer = 12
        End If
        If sType.Contains("专用") Then iVAT = 1
        sInvType = "电子发票（" & sType & ")"
        iTypeVer = 5
        iStep = 2
        Dim oEData As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/TaxSupervisionInfo")
        sInvNo = oEData("InvoiceNumber").InnerText
        ' IssueTime must have at least ten characters; only the first ten are kept as the issue
        ' date.
        sKPRQ = oEData("IssueTime").InnerText.Substring(0, 10)

        iStep = 3
        Dim oBuyer As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/BuyerInformation")
        ' A buyer may have no ID number, which leaves sTaxID empty. The buyer name, seller ID and
        ' seller name are required and throw when absent.
        Try
            sTaxID = oBuyer("BuyerIdNum").InnerText
        Catch ex As Exception
            sTaxID = ""
        End Try
        sBuyer = oBuyer("BuyerName").InnerText
        Dim oSeller As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/SellerInformation")
        sVID = oSeller("SellerIdNum").InnerText.Trim
        sVendor = oSeller("SellerName").InnerText

        ' The suffix test runs first, and the full comparison only on a match. Either of the two
        ' listed IDs ends parsing before any totals or lines are read.
        If sVID.EndsWith("742P") Then
            If sVID = "91310000785635742P" Then
                MsgBox("发票异常，不能正常显示。Error Type 563", vbInformation, "Abnormal company")
                Return -2
            End If
        ElseIf sVID.EndsWith("562C") Then
            If sVID = "91310000763028562C" Then
                MsgBox("发票异常，不能正常显示。Error Type 563", vbInformation, "Abnormal company")
                Return -2
            End If
        End If
        GetTaxRegion(sVID)
        sNote = ""
        iStep = 4

        iStep = 5

        Dim oBasic As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/BasicInformation")
        Dim lAmt As Double = 0, lTax As Double = 0.0
        ' Non-numeric totals count as zero in lAmt and lTax but stay as text in sAmt and sTotTax.
        ' A positive tax is given separators, and sTotal is always the formatted sum, so 1000 and
        ' 130 give 1,130.00.
        sAmt = oBasic("TotalAmWithoutTax").InnerText
        If IsNumeric(sAmt) Then lAmt = CDbl(sAmt)
        sTotTax = oBasic("TotalTaxAm").InnerText
        If IsNumeric(sTotTax) Then lTax = CDbl(sTotTax)
        If lTax > 0 Then sTotTax = Format(lTax, "#,##0.00")
        sTotal = Format(lTax + lAmt, "#,##0.00")
        sCapital = oBasic("TotalTax-includedAmountInChinese").InnerText
        sKPR = oBasic("Drawer").InnerText
        iStep = 6
        ' MakeMyTable is called only when no table exists. An existing table is emptied and its
        ' changes are accepted before the new rows are added.
        If dtLines Is Nothing Then
            dtLines = MakeMyTable("Inv2", -1, "ItemName,Model,MUnit,Qty,Price,Amt,TaxRate,Tax", "@@@...@.", False, True, ",")
        Else
            dtLines.Rows.Clear() : dtLines.AcceptChanges()
        End If

        Dim oItems As Xml.XmlNodeList = oXMLDoc.SelectNodes("EInvoice/EInvoiceData/IssuItemInformation")
        Dim lRows As Int32 = oItems.Count
        ' The XML must hold at least one item, and only the first item's name decides the layout.
        ' Its category is the text between the first two asterisks: *信息技术服务*软件 gives 信息技术服务. At
        ' least two characters must follow the second asterisk, otherwise sItemName stays empty;
        ' with a single asterisk, the rest of the name is taken.
        Dim sItemName As String = "", sItems As String = oItems.Item(0)("ItemName").InnerText, iLen As Int32 = sItems.Length
        Dim iPos As Int32 = sItems.IndexOf("*")
        If iPos < 0 Then
            sItemName = sItems
        Else
            Dim iPos2 As Int32 = sItems.IndexOf("*", iPos + 2)
            If iPos2 > 0 Then
                If iPos2 + 2 < iLen Then
                    sItemName = sItems.Substring(iPos + 1, iPos2 - iPos - 1)
                End If
            Else
                sItemName = sItems.Substring(iPos + 1)
            End If
        End If

        sNote = ""
        ' Construction is checked before air transport. Its note lists the project name and, from
        ' the last child whose element name ends in Number, the 土地增值税项目编号 unless that value is 无.
        If sItemName = "建筑服务" Then
            iSpecialBiz = 20
            Dim oConstr As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation")
            If oConstr.HasChildNodes Then
                Dim oNode As Xml.XmlNode = oConstr.ChildNodes.Item(0)
                If oNode.Name = "ConstructionServices" Then
                    sNote &= vbCrLf & "项目名称:" & oNode("ItemName").InnerText
                    Dim iCount As Int32 = oNode.ChildNodes.Count, s As String = ""
                    For i As Int32 = 0 To iCount - 1
                        If oNode.ChildNodes.Item(i).Name.EndsWith("Number") Then s = oNode.ChildNodes.Item(i).InnerText
                    Next
                    If s = "无" Then s = ""
                    If Not String.IsNullOrEmpty(s) Then sNote = sNote & vbCrLf & " 土地增值税项目编号:" & s
                End If
            End If
        ElseIf sType.Contains("航空运输") Then
            Dim oTrans As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation/ItineraryReceiptOfE-TicketForAirTransportation")
            Dim s As String = "", oSub As Xml.XmlNode
            Try
                s = vbCrLf & oTrans("NameOfPassenger").InnerText
                sNote = s
            Catch ex As Exception
            End Try
            Try
                s = oTrans("DepartureStation").InnerText & "->" & oTrans("FirstDestinationStation").InnerText
                sNote &= "," & s
            Catch ex As Exception
            End Try
            Try
                oSub = oTrans("ItineraryDetailInformation")
                s = oSub("Flight").InnerText & ",Class " & oSub("Class").InnerText & "," & oSub("CarrierDate").InnerText & " " & oSub("DepartureTime").InnerText
                sNote &= "," & s
            Catch ex As Exception
            End Try
        Else
            ' All other invoices reset to the standard layout. The lease layout (6) is chosen only
            ' when the category contains 经营租赁, the first specific child is RealEstateLease, and
            ' that child has a RealEstateAddress.
            iSpecialBiz = 0
            If sItemName.Contains("经营租赁") Then
                Dim oSE As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation")
                If oSE.HasChildNodes Then
                    Dim oNode As Xml.XmlNode = oSE.ChildNodes.Item(0)
                    If oNode.Name = "RealEstateLease" Then
                        Try
                            sNote &= vbCrLf & "不动产地址:" & oNode("RealEstateAddress").InnerText
                            iSpecialBiz = 6
                        Catch ex As Exception
                        End Try
                        If iSpecialBiz = 6 Then
                            Try
                                sNote &= " 租赁期起止:" & oNode("TheLeaseTermBeginsAndEnds").InnerText
                            Catch ex As Exception
                            End Try
                            Dim s As String = ""
                            Try
                                s = oNode("HouseTitleCertificateNumber").InnerText.Trim
                            Catch ex As Exception
                            End Try
                            If s = "无" Then s = ""

                            If Not String.IsNullOrEmpty(s) Then sNote &= " 房屋产权证书:" & s
                        End If
                    End If
                End If
            End If
        End If


        ' Built from the invoice number, the sum of lAmt and lTax to two decimals (1000 and 130
        ' give 1130.00) and the issue date without dashes, between fixed fields kept as they
        ' stand.
        sGraphCode = "01,31,," + sInvNo + "," + Format(lAmt + lTax, "0.00") + "," + sKPRQ.Replace("-", "") + ",,6HON,"

        Dim sRate As String
        Dim oRow As DataRow, sPrice As String = ""
        Dim sUnit As String, sTax As String
        ' Each item becomes one row whose column 0 holds its 1-based position. A missing spec or
        ' unit falls back to empty text, and a missing or non-numeric quantity becomes zero.
        For iRows As Int32 = 0 To lRows - 1
            oRow = dtLines.NewRow : oRow.Item(0) = iRows + 1
            oRow.Item(1) = oItems.Item(iRows)("ItemName").InnerText
            Try
                sUnit = oItems.Item(iRows)("SpecMod").InnerText
            Catch ex As Exception
                sUnit = ""
            End Try
            oRow.Item(2) = sUnit
            Try
                oRow.Item(3) = oItems.Item(iRows)("MeaUnits").InnerText
            Catch ex As Exception
                oRow.Item(3) = ""
            End Try
            ' In the construction layout, quantity and price are not read. sPrice then keeps its
            ' empty starting value, so the price column becomes 0.
            If iSpecialBiz < 20 Then
                Try
                    oRow.Item(4) = CDbl(oItems.Item(iRows)("Quantity").InnerText)
                Catch ex As Exception
                    oRow.Item(4) = 0
                End Try

                Try
                    sPrice = oItems.Item(iRows)("UnPrice").InnerText
                Catch ex As Exception
                    sPrice = ""
                End Try
            End If

            If String.IsNullOrEmpty(sPrice) Then
                oRow.Item(5) = 0
            Else
                ' Prices are cut, not rounded, to two decimals before conversion: 12.34567 becomes
                ' 12.34.
                iPos = sPrice.LastIndexOf(".")
                If iPos > 0 Then
                    iLen = sPrice.Length
                    If iLen - iPos > 3 Then
                        sPrice = sPrice.Substring(0, iPos + 3)
                    End If
                End If
                oRow.Item(5) = CDbl(sPrice)

            End If
            ' Amount is required for every item and must convert with CDbl.
            oRow.Item(6) = CDbl(oItems.Item(iRows)("Amount").InnerText)

            sRate = oItems.Item(iRows)("TaxRate").InnerText
            ' Numeric rates become percent text, so 0.13 gives 13%. 0.005 is handled separately
            ' because CInt rounds half to even, so 0.5 would otherwise become 0%. Non-numeric
            ' rates are kept as text.
            If IsNumeric(sRate) Then
                If CDbl(sRate) = 0.005 Then
                    sRate = "0.5%"
                Else
                    sRate = CInt(CDbl(sRate) * 100).ToString & "%"
                End If
            End If
            oRow.Item(7) = sRate
            sTax = oItems.Item(iRows)("ComTaxAm").InnerText
            ' A non-numeric tax is stored as 0, which CompileHTML prints as 0 rather than leaving
            ' the cell blank.
            If IsNumeric(sTax) Then oRow.Item(8) = CDbl(sTax) Else oRow.Item(8) = 0
            dtLines.Rows.Add(oRow)
        Next
        dtLines.AcceptChanges()
        iStep = 20
        ' The Remark is added only for a positive iJob. FrmBrowser_Load calls this method before
        ' it sets iJob to 1, so the value given through Q_Job decides.
        If iJob > 0 Then
            Dim oChild As Xml.XmlNode = oXMLDoc.SelectSingleNode("EInvoice/EInvoiceData/AdditionalInformation")
            If oChild IsNot Nothing AndAlso oChild.HasChildNodes Then
                Dim s As String = ""
                Try
                    s = oChild("Remark").InnerText
                Catch ex As Exception
                End Try
                If Not String.IsNullOrEmpty(s) Then sNote &= vbCrLf & s
            End If
        End If
        Return 1
    End Function

End Class
