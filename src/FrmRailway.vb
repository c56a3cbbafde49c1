' Shows a railway e-ticket invoice as an HTML page inside the form's WebBrowser control. On load,
' Process4File reads the file whose path was set through Q_FileAddress. Files ending in .ofd take
' a separate branch; every other file's text is parsed by Analyze4XML. Analyze4XML copies the tax,
' buyer, amount and ticket values into form fields and draws the QR code with ZXing. CompileHTML
' then reads only those fields to build the page, so it must run after a successful parse.
' Process4File stops at the first step that returns less than 1.
Imports System.Drawing.Printing
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization

Imports ZXing


Public Class FrmRailway
    ''' <summary>
    ''' Becomes 1 only when Process4File reports that the file was parsed and rendered; each Load
    ''' resets it to 0 first.
    ''' </summary>
    Dim iLoaded As Int16 = 0
    ''' <summary>
    ''' Path of the file to show. Load reads it at once, so the caller must set it through
    ''' Q_FileAddress before the form is shown.
    ''' </summary>
    Dim sFileFrom As String = ""
    ''' <summary>
    ''' Raw text of the file; Analyze4XML parses the XML from this string, not from the path.
    ''' </summary>
    Dim sPage0 As String = ""
    Dim dtEntry As DataTable
    Dim iVAT As Int16 = 0
    Dim sBureau As String = ""
    ''' <summary>
    ''' QR payload built by Analyze4XML; CompileHTML also writes it into the QR box's title
    ''' attribute as hover text.
    ''' </summary>
    Dim sGraphCode As String = "" '发票代号
    Dim iQD As Int32 = 0 '区分是否清单发票
    Dim sDB As String = ""
    Dim iJob As Int16 = 0
    Dim imgStamp As Image
    Dim iWithQR As Int16 = 0
    Dim iWithSign As Int16 = 0
    ''' <summary>
    ''' Base64 PNG of the QR code, embedded in the page as a data URI; it keeps its earlier value
    ''' when drawing the code fails.
    ''' </summary>
    Dim sQR64 As String = ""
    ''' <summary>
    ''' Ticket and buyer values carried from Analyze4XML to CompileHTML; each is set to "" when its
    ''' element is absent, since GetText returns that.
    ''' </summary>
    Dim sBuyer As String = "", station0 As String = "", sPhonics0 As String = "", station1 As String = "", sPhonics1 As String = ""
    Dim sTrain As String = "", sTravelDate As String = "", sDepTime As String = "", sSeatLevel As String = "", sCarriage As String = ""
    Dim sSeat As String = "", sFare As String = "", sTicketNo As String = "", sPassID As String = "", sPassenger As String = "", sBusiness As String = ""

    ''' <summary>
    ''' Write-only entry point for the caller; it only stores the path, and parsing happens later in
    ''' Load.
    ''' </summary>
    Public WriteOnly Property Q_FileAddress As String
        Set(value As String)
            sFileFrom = value
        End Set
    End Property

    ''' <summary>
    ''' Locks down the browser control before any page is loaded: no keyboard shortcuts, no
    ''' right-click menu, and no dropped files, which would navigate the control away from the
    ''' generated page.
    ''' </summary>
    Private Sub FrmRailway_Load(sender As Object, e As EventArgs) Handles Me.Load
        iLoaded = 0
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.AllowWebBrowserDrop = False

        ' Any non-zero result counts as success; Process4File returns only 0 or 1.
        If Process4File() <> 0 Then
            iLoaded = 1
        End If

    End Sub

    ''' <summary>
    ''' Chooses the parser by file extension, then renders the page; the parser results 0 and -1 are
    ''' both folded into 0.
    ''' </summary>
    Private Function Process4File() As Int16

        Dim iR As Int16 = 0
        If sFileFrom.EndsWith(".ofd", StringComparison.OrdinalIgnoreCase) Then
            'OFD文件解析
            iR = AnalyzeFile4OFD()
            If iR < 1 Then
                '找不到模板或者解析不了的
                Return 0
            End If

        Else
            ' Reads the whole file into one string that Analyze4XML parses from sPage0.
            sPage0 = My.Computer.FileSystem.ReadAllText(sFileFrom)
            ' Every branch below falls through to Analyze4XML, so any file that does not end in
            ' .ofd is parsed as XML, whatever its header or extension.
            If sPage0.StartsWith("<?xml version=") Then

            ElseIf sFileFrom.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then

            Else

            End If

            ' Result -1 means the label could not be read and 0 that the file is not a railway
            ' ticket; both have already shown a message box, so this returns 0 without another
            ' one.
            iR = Analyze4XML()
            If iR < 1 Then
                '找不到模板或者解析不了的
                Return 0
            End If
        End If


        ' The page is built after parsing so it shows the parsed fields. Returning 0 here leaves
        ' iLoaded at 0.
        If CompileHTML() < 1 Then
            Return 0
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Fills the invoice fields and the ticket from sPage0. A missing ticket field leaves its value
    ''' empty. Returns -1 when LabelName is missing, 0 for another kind of invoice, and 1 otherwise.
    ''' </summary>
    Private Function Analyze4XML() As Integer
        ' Parses the file text into a DOM that every XPath lookup below reads from.
        Dim xmlDoc1 As New XmlDocument()
        xmlDoc1.InnerXml = sPage0
        Dim sType As String = ""
        ' The chain on the next line throws if either the path or the LabelName child is absent,
        ' so the Try turns any missing part into the -1 result.
        Try
            sType = xmlDoc1.SelectSingleNode("EInvoice/Header/InherentLabel/GeneralOrSpecialVAT").Item("LabelName").InnerText
        Catch ex As Exception
            MsgBox("不是规范的铁路电子客票，无法查看", MsgBoxStyle.Information)
            Return -1
        End Try
        ' Paths are absolute from the document element, so the root must be named EInvoice for any
        ' lookup to match.
        Dim oTicket As XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation/RailwayE-Ticket")
        ' Both checks are needed: the label must contain the characters for railway, and the
        ' ticket section must exist.
        If Not sType.Contains("铁路") Or oTicket Is Nothing Then
            MsgBox("不是规范的铁路电子客票，无法查看", MsgBoxStyle.Information)
            Return 0
        End If
        ' A missing section yields Nothing, and GetText turns every lookup on it into "", so the
        ' field reads below do not throw.
        Dim myTaxInfo As XmlNode = xmlDoc1.SelectSingleNode("EInvoice/TaxSupervisionInfo")
        sInvNo = GetText(myTaxInfo, "InvoiceNumber")
        sKPRQ = GetText(myTaxInfo, "IssueTime")
        ' Keeps at most the first 10 characters; a value of 10 characters or fewer is left
        ' unchanged.
        If sKPRQ.Length > 10 Then sKPRQ = sKPRQ.Substring(0, 10)
        ' The seal is the region's, by the two digits at positions 2-3 of the invoice number.
        If sInvNo.Length > 3 Then sRegID = sInvNo.Substring(2, 2)
        Dim myBuyer As XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/BuyerInformation")
        sBuyer = GetText(myBuyer, "BuyerName")
        sTaxID = GetText(myBuyer, "BuyerIdNum")
        ' The three amounts are stored as text exactly as they appear in the file; only the QR
        ' step converts any of them to a number.
        Dim myBasic As XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/BasicInformation")
        sAmt = GetText(myBasic, "TotalAmWithoutTax")
        sTotTax = GetText(myBasic, "TotalTaxAm")
        sTotal = GetText(myBasic, "TotalTax-includedAmount")

        ' Ticket values go straight into the fields that CompileHTML reads, without any check or
        ' conversion.
        station0 = GetText(oTicket, "DepartureStation")
        sPhonics0 = GetText(oTicket, "PhonicsOfDepartureStation")
        station1 = GetText(oTicket, "DestinationStation")
        sPhonics1 = GetText(oTicket, "PhonicsOfDestinationStation")
        sTrain = GetText(oTicket, "TrainNumber")
        sTravelDate = GetText(oTicket, "TravelDate")
        sDepTime = GetText(oTicket, "DepartureTime")
        sSeatLevel = GetText(oTicket, "SeatLevel")
        sCarriage = GetText(oTicket, "Carriage")
        sSeat = GetText(oTicket, "Seat")
        sFare = GetText(oTicket, "Fare")
        sTicketNo = GetText(oTicket, "ElectronicTicketNum")
        sPassID = GetText(oTicket, "IDNumber")
        sPassenger = GetText(oTicket, "Name")
        sBusiness = GetText(oTicket, "TypeOfBusiness")

        ' The QR text carries the invoice number, the amount without tax plus the tax, and the issue
        ' date without dashes, for example "01,51,,<number>,87.00,20241108,,391B".
        Dim fAmount As Double = 0
        ' IsNumeric guards each CDbl call, so a missing or non-numeric part counts as 0. With
        ' amounts 80.00 and 7.20, fAmount is 87.2, which Format writes as 87.20.
        If IsNumeric(sAmt) Then fAmount = CDbl(sAmt)
        If IsNumeric(sTotTax) Then fAmount += CDbl(sTotTax)
        ' The pieces around the number, amount and date are literal and the same for every ticket.
        sGraphCode = "01,51,," & sInvNo & "," & Format(fAmount, "0.00") & "," & sKPRQ.Replace("-", "") & ",,391B"
        Dim myWriter As New BarcodeWriter
        myWriter.Format = BarcodeFormat.QR_CODE
        ' The 140-pixel image with no margin fits inside the 144-pixel QR box on the page, whose
        ' white background supplies the blank border around the code.
        myWriter.Options.Height = 140
        myWriter.Options.Width = 140
        myWriter.Options.Margin = 0
        ' Tells ZXing to encode the payload text as UTF-8.
        myWriter.Options.Hints.Add(EncodeHintType.CHARACTER_SET, "UTF-8")
        ' Any error while drawing is swallowed, which leaves sQR64 as it was; parsing still
        ' returns 1.
        Try
            Dim mstream As New System.IO.MemoryStream()
            ' Write renders the payload to a bitmap, which is saved as PNG into memory so it can
            ' be embedded without writing a file.
            myWriter.Write(sGraphCode).Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            sQR64 = Convert.ToBase64String(mstream.ToArray())
        Catch ex As Exception
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' The text of the child element, or "" when it is missing.
    ''' </summary>
    Private Function GetText(ByVal oNode As XmlNode, ByVal sName As String) As String
        ' oNode may be Nothing because callers pass SelectSingleNode results unchecked; Item finds
        ' only the first direct child element with that name.
        If oNode Is Nothing OrElse oNode.Item(sName) Is Nothing Then Return ""
        Return oNode.Item(sName).InnerText
    End Function

    ''' <summary>
    ''' Prepares any value for element text: Convert.ToString turns Nothing into an empty string,
    ''' and HtmlEncode escapes characters such as &lt; and &amp; so a field value cannot alter the
    ''' markup.
    ''' </summary>
    Private Function HtmlText(ByVal v As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(v))
    End Function

    Private Function AnalyzeFile4OFD() As Integer

    End Function

    ''' <summary>
    ''' Builds the whole page as one string: inline CSS first, then fixed-size blocks for the
    ''' header, number and date, stations, travel details, fare with passenger and QR code, ticket
    ''' number, and buyer footer. It returns 1 unless something throws.
    ''' </summary>
    Private Function CompileHTML() As Int16

        Dim sb As StringBuilder
        sb = New StringBuilder
        If String.IsNullOrEmpty(sFileFrom) Then
            sb.Append("<html><head><title>电子发票（铁路电子客票）" & ModThis.sInvNo & "</title>")
        Else
            sb.Append("<html><head><title>" & sFileFrom & "</title>")
        End If
        sb.AppendLine()

        sb.Append("<style type=""text/css""" & ">")
        ' Draws the arrow between the stations from two borders of an empty box, slanted by skewX.
        sb.Append(".arrow{width:106px;height:6.5px;border-right:4px solid #666;border-bottom:2px solid #666;border-radius:.1px;-ms-transform:skewX(60deg);-ms-transform:skewX(60deg);-ms-transform:skewX(60deg)}")
        sb.AppendLine()
        ' Every block is sized for a fixed 980-pixel ticket, so the layout does not reflow with
        ' the window.
        sb.Append(".rTicket{width:980px;font-size:15px;font-weight:400;color:#333}")
        sb.AppendLine()
        sb.Append(".rTicket .ml40{padding-left:32px}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main{height:596px}")
        sb.AppendLine()
        ' The background lies under the main block at z-index -999 and matches its 596-pixel
        ' height, so the light fill covers exactly the main area.
        sb.Append(".rTicket .main__bg{position:absolute;z-index:-999;width:980px;height:596px;background:#d8f1f5}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .header{height:80px;font-size:14px;line-height:80px;color:#333;text-align:center}")
        sb.AppendLine()
        ' The title is enlarged by scaling, not by font size: 14 pixels scaled by 2.28 shows at
        ' about 32 pixels, while the 80-pixel line height stays as set.
        sb.Append(".rTicket .invoice-main .header>span{display:inline-block;-ms-transform:scale(2.28);-ms-transform:scale(2.28);transform:scale(2.28)}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .invoiceNum-date{height:36px;font-size:14px}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .locationft{height:109px;padding-top:32px;color:#333}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .locationft__left{display:inline-block;width:376px;height:100%;padding-left:50px;line-height:42px;text-align:center}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .locationft__center{position:relative;top:-40px;display:inline-block;width:116px}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .locationft__right{display:inline-block;width:376px;height:100%;padding-right:50px;line-height:42px;text-align:center}")
        sb.AppendLine()
        ' Station names use the same 2.28 scale, and the inner span is scaled by .5 within it, so
        ' the station suffix shows at about 14 × 2.28 × .5 ≈ 16 pixels against about 32 for the
        ' name.
        sb.Append(".rTicket .invoice-main .locationft .station{position:relative;left:20px;display:inline-block;font-size:14px;color:#333;-ms-transform:scale(2.28);-ms-transform:scale(2.28);transform:scale(2.28)}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .locationft .station>span{position:relative;top:3px;display:inline-block;font-size:14px;-ms-transform:scale(.5);-ms-transform:scale(.5);transform:scale(.5)}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .infoh{height:72px;line-height:72px}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .infoh>.price{font-size:20px;font-weight:400;line-height:22px;color:#333}")
        sb.AppendLine()
        ' The :before box adds a 24-pixel indent at the start of each detail cell marked prew.
        sb.Append(".rTicket .invoice-main .prew:before{display:inline-block;width:24px;content:""""" & "}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-main .red-text{font-size:18px;font-weight:700;color:#f53c28}")
        sb.AppendLine()
        ' The QR box is 144 by 144 pixels inside a 2-pixel border, four pixels wider than the
        ' 140-pixel QR image, with a white fill behind it.
        sb.Append(".rTicket .invoice-main .ewm{width:144px;height:144px;margin:32px 54px;background-color:#fff;border:2px solid #a1dce9}")
        sb.AppendLine()
        sb.Append(".rTicket .borderFooter__bg{position:absolute;z-index:-999;width:980px;height:120px;background:#a1dce9}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-footer{color:#333}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-footer .footerinfo{position:relative;height:52px;line-height:52px}")
        sb.AppendLine()
        sb.Append(".rTicket .invoice-footer .footerinfo .rightinfo{position:absolute;right:32px;text-align:right}")
        sb.AppendLine()
        ' The tip strip is 32 pixels narrower than its parent, matching the 32-pixel left padding
        ' of ml40, and uses border-box so its dashed border stays within 52 pixels.
        sb.Append(".rTicket .invoice-footer .tipsinfo{width:calc(100% - 32px);height:52px;overflow-x:hidden;overflow-y:auto;line-height:48px;text-align:center;border:2px dashed #333;-webkit-box-sizing:border-box;box-sizing:border-box}")
        sb.AppendLine()
        sb.Append(".right{text-align:right}")
        sb.AppendLine()
        sb.Append(".center{text-align:center}")
        sb.AppendLine()
        sb.Append(".t-col{position:relative;max-width:100%;min-height:1px;-webkit-box-sizing:border-box;box-sizing:border-box}")
        sb.AppendLine()
        ' Column widths are twelfths of the row: t-col-3 is 25%, t-col-4 a third, t-col-5 five
        ' twelfths, t-col-6 half and t-col-9 three quarters.
        sb.Append(".t-col-3{display:block;-webkit-box-flex:0;-ms-flex:0 0 25%;flex:0 0 25%;max-width:25%}")
        sb.AppendLine()
        sb.Append(".t-col-4{display:block;-webkit-box-flex:0;-ms-flex:0 0 33.33333333%;flex:0 0 33.33333333%;max-width:33.33333333%}")
        sb.AppendLine()
        sb.Append(".t-col-5{display:block;-webkit-box-flex:0;-ms-flex:0 0 41.66666667%;flex:0 0 41.66666667%;max-width:41.66666667%}")
        sb.AppendLine()
        sb.Append(".t-col-6{display:block;-webkit-box-flex:0;-ms-flex:0 0 50%;flex:0 0 50%;max-width:50%}")
        sb.AppendLine()
        sb.Append(".t-col-9{display:block;-webkit-box-flex:0;-ms-flex:0 0 75%;flex:0 0 75%;max-width:75%}")
        sb.AppendLine()
        ' Rows are wrapping flex containers, so columns whose widths add up to 100% sit on one
        ' line.
        sb.Append(".t-row{font:var(--td-font-body-medium);color:var(--td-text-color-primary);-webkit-box-sizing:border-box;box-sizing:border-box;margin:0;padding:0;list-style:none;display:-webkit-box;display:-ms-flexbox;display:flex;-webkit-box-orient:horizontal;-webkit-box-direction:normal;-ms-flex-flow:row wrap;flex-flow:row wrap}")
        sb.AppendLine()
        sb.Append(".t-row--start{-webkit-box-pack:start;-ms-flex-pack:start;justify-content:flex-start}")
        sb.AppendLine()
        sb.Append(".t-row--center{-webkit-box-pack:center;-ms-flex-pack:center;justify-content:center}")
        sb.AppendLine()
        sb.Append(".t-row--end{-webkit-box-pack:end;-ms-flex-pack:end;justify-content:flex-end}")
        sb.AppendLine()
        sb.Append(".t-row--align-top{-webkit-box-align:start;-ms-flex-align:start;align-items:flex-start}")
        sb.AppendLine()
        sb.Append(".t-row--align-middle{-webkit-box-align:center;-ms-flex-align:center;align-items:center}")
        sb.AppendLine()
        sb.Append(".t-row--align-bottom{-webkit-box-align:end;-ms-flex-align:end;align-items:flex-end}")
        sb.AppendLine()
        sb.Append("</style></head>")
        sb.AppendLine()

        sb.Append("<body>")
        sb.AppendLine()

        sb.Append("<div class=""rTicket""" & ">")
        sb.AppendLine()

        '背景块
        sb.Append("<div class=""main__bg""" & "></div>")
        sb.AppendLine()

        sb.Append("<div class=""invoice-main""" & ">") '总框架
        sb.AppendLine()

        sb.Append("<div class=""header""" & "><span>电子发票（铁路电子客票）</span></div>")
        '第一区块
        sb.AppendLine()

        ' The region's seal, as the other readers show it, from sPath4PNG.
        Dim sPic As String = sPath4PNG & "\" & sRegID & ".png"
        ' When the region has no seal file, the page is built without a seal; sRegID comes from
        ' the invoice number in Analyze4XML.
        If My.Computer.FileSystem.FileExists(sPic) Then
            Dim mstream As New System.IO.MemoryStream()
            ' The bitmap is re-encoded into memory and disposed at once, which releases the file
            ' that GDI+ holds open while a Bitmap made from a path is alive.
            Dim bmap As New Bitmap(sPic)
            bmap.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            bmap.Dispose()
            ' Left 401 centres the 178-pixel seal on the 980-pixel ticket, since (980 − 178) / 2 =
            ' 401; top 8 places it over the header.
            sb.Append("<img src=""data:image/png;base64," & Convert.ToBase64String(mstream.ToArray) & """" & " style=""position:absolute;top:8px;left:401;""" & " width=""178""" & " height=""119""" & ">")
            sb.AppendLine()
        End If


        ' Each row has -8-pixel side margins that offset the 8-pixel padding of its columns, so
        ' the outer columns line up with the row edges.
        sb.Append("<div class=""invoiceNum-date ml40 t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '发票号码及开票日期
        sb.AppendLine()

        sb.Append("<div class=""t-col t-col-6""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">")
        sb.AppendLine()

        ' Every field value passes through HtmlText before it is placed in the page.
        sb.Append("<div data-v-0afb48da=""""" & "> 发票号码：" & "<span>" & HtmlText(sInvNo) & "</span></div></div>")
        sb.AppendLine()

        sb.Append("<div class=""t-col t-col-6""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">")
        sb.AppendLine()

        sb.Append("<div style=""margin-right: 40px; text-align: right;""" & "> 开票日期：" & "<span>" & HtmlText(sKPRQ) & "</span></div></div>")
        sb.AppendLine()
        sb.Append("</div>")   '发票号码及开票日期结束
        sb.AppendLine()

        '第二区块
        sb.Append("<div class=""locationft""" & ">") '地点行
        sb.AppendLine()

        sb.Append("<div class=""locationft__left""" & ">") '左地点
        sb.AppendLine()

        sb.Append("<div class=""station""" & ">" & HtmlText(station0) & "<span>站</span></div>")
        sb.AppendLine()

        sb.Append("<div data-v-0afb48da=""""" & ">" & HtmlText(sPhonics0) & "</div></div>")
        sb.AppendLine()

        sb.Append("<div class=""locationft__center""" & ">") '箭头
        sb.AppendLine()

        ' The train number sits above the arrow, in the centre column between the two stations.
        sb.Append("<p style=""padding-bottom: 16px; padding-left: 36px;""" & ">" & HtmlText(sTrain) & "</p>")
        sb.AppendLine()

        sb.Append("<p class=""arrow""" & "></p></div>")
        sb.AppendLine()

        sb.Append("<div class=""locationft__right""" & ">") '右地点
        sb.AppendLine()

        sb.Append("<div class=""station""" & ">" & HtmlText(station1) & "<span>站</span></div>")
        sb.AppendLine()

        sb.Append("<div>" & HtmlText(sPhonics1) & "</div></div>")
        sb.AppendLine()

        sb.Append("</div>") '地点行结束
        sb.AppendLine()

        '第三区块
        sb.Append("<div class=""ml40 t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '信息行
        sb.AppendLine()

        ' Four t-col-3 cells of 25% each fill the row: date, departure time, carriage with seat,
        ' and seat class.
        sb.Append("<div class=""infoh t-col t-col-3""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">" & HtmlText(sTravelDate) & " </div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-3""" & " style=""padding-left: 8px; padding-right: 8px;""" & "><span>" & HtmlText(sDepTime) & "开</span></div>")
        sb.AppendLine()

        ' Carriage and seat are joined with their unit characters, so carriage 05 and seat 12A
        ' show as 05车12A号.
        sb.Append("<div class=""infoh prew t-col t-col-3""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">" & HtmlText(sCarriage) & "车" & HtmlText(sSeat) & "号</div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-3""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">" & HtmlText(sSeatLevel) & "</div></div>")
        sb.AppendLine()

        '第四区块
        sb.Append("<div class=""ml40 t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '票价半行块
        sb.AppendLine()

        ' The left three quarters hold the fare, a blank row, and the passenger ID and name, each
        ' as three t-col-4 cells; the remaining quarter holds the QR code.
        sb.Append("<div class=""t-col t-col-9""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">") '票价+身份证+姓名块
        sb.AppendLine()

        sb.Append("<div class=""t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '上部票价半行
        sb.AppendLine()

        sb.Append("<div class=""infoh t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">票价：<span class=""price""" & ">￥" & HtmlText(sFare) & "</span></div>")
        sb.AppendLine()

        ' Empty cells keep the three-column grid, so the fare stays in the first third.
        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("</div>") '上部票价半行结束
        sb.AppendLine()

        ' The blank row pushes the passenger line down beside the tall QR column.
        sb.Append("<div class=""t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '中部空行
        sb.AppendLine()

        sb.Append("<div class=""infoh t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("</div>") '中部空行结束
        sb.AppendLine()

        sb.Append("<div class=""t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '底部身份证+姓名行
        sb.AppendLine()

        sb.Append("<div class=""infoh t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">" & HtmlText(sPassID) & "</div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">" & HtmlText(sPassenger) & "</div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh prew t-col t-col-4""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div>")
        sb.AppendLine()

        sb.Append("</div>") '底部身份证+姓名行结束
        sb.AppendLine()

        sb.Append("</div>") '票价+身份证+姓名块结束
        sb.AppendLine()

        ' The fixed height leaves room for the QR box: 144 pixels plus a 2-pixel border on each
        ' side plus 32-pixel margins top and bottom makes 212, within 216.
        sb.Append("<div class=""t-col t-col-3""" & " style=""padding-left: 8px; padding-right: 8px; height: 216px;""" & ">") '二维码块
        sb.AppendLine()

        ' sGraphCode is written into the title attribute unencoded, so hovering over the box shows
        ' the QR payload.
        sb.Append("<div class=""ewm""" & " title=""" & sGraphCode & """" & ">") '二维码
        sb.AppendLine()

        sb.Append("<canvas width=""140""" & " height=""140""" & " style=""display: none;""" & "></canvas>") '二维码
        sb.AppendLine()

        ' The QR image is a data URI built from sQR64, so the page needs no image file.
        sb.Append("<img alt=""Scan me!""" & " src=""data:image/png;base64," & sQR64 & """" & " style=""display: block;""" & "></div>") '二维码
        sb.AppendLine()

        sb.Append("</div>") '二维码块结束
        sb.AppendLine()

        sb.Append("</div>") '票价半行块结束
        sb.AppendLine()
        sb.Append("</div><!---->") '主框架
        sb.AppendLine()

        '第五块
        sb.Append("<div class=""ml40 t-row t-row--start t-row--align-top""" & " style=""margin-left: -8px; margin-right: -8px;""" & ">") '体内二行
        sb.AppendLine()

        ' The ticket number and the business type share a row, and the business type is shown in
        ' bold red.
        sb.Append("<div class=""infoh t-col t-col-5""" & " style=""padding-left: 8px; padding-right: 8px;""" & ">电子客票号：" & HtmlText(sTicketNo) & "</div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh red-text t-col t-col-2""" & " style=""padding-left: 8px; padding-right: 8px;""" & "><span>" & HtmlText(sBusiness) & "</span></div>")
        sb.AppendLine()

        sb.Append("<div class=""infoh t-col t-col-5""" & " style=""padding-left: 8px; padding-right: 8px;""" & "></div></div>")
        sb.AppendLine()

        sb.Append("</div>") '合同区域结束
        sb.AppendLine()

        '第六块
        '背景块
        sb.Append("<div class=""borderFooter__bg""" & "></div>")
        sb.AppendLine()

        sb.Append("<div class=""invoice-footer ml40""" & ">") '底部区
        sb.AppendLine()

        sb.Append("<div class=""footerinfo""" & ">") '第一行信息行
        sb.AppendLine()

        ' The buyer name sits at the left, and the absolutely placed rightinfo span pulls the tax
        ' ID to the right edge, 32 pixels in.
        sb.Append("<span data-v-0afb48da=""""" & ">购买方名称：" & HtmlText(sBuyer) & "</span>")
        sb.AppendLine()

        sb.Append("<span class=""rightinfo""" & ">统一社会信用代码：" & HtmlText(sTaxID) & "</span></div>")
        sb.AppendLine()

        ' A fixed line of text; no value from the file goes into it.
        sb.Append("<div class=""tipsinfo""" & "> 买票请到12306 发货请到95306 中国铁路祝您旅途愉快 </div>")
        sb.AppendLine()

        sb.Append("</div>") '铁路票据结束
        sb.AppendLine()

        sb.Append("</div></div>") '总集结束

        sb.AppendLine()
        sb.Append("</body></html>")

        ' Assigning DocumentText loads the page straight from the string, so nothing is written to
        ' disk; the control renders it after this call returns.
        Me.WebBrowser1.DocumentText = sb.ToString()

        Return 1
    End Function


End Class
