' Loads one passenger-transport electronic invoice from the path given through Q_FileAddress,
' pulls its fields out, and shows them as an HTML invoice page in WebBrowser1. On Load,
' Process4File picks a parser. An .ofd file goes to AnalyzeFile4OFD, which reads page text objects
' and a custom-tag field map out of the OFD zip package. Any other file is read as text, unpacked
' by ReadFromZip when it is not plain XML, and parsed by Analyze4XML. Both parsers fill this
' form's fields and shared module-level variables (invoice number, date, amounts, parties, route),
' and CompileHTML then builds the page from those values. When iConvert2html is 2 the HTML goes to
' the clipboard instead, and iLoaded is set to -1 so that the Activated handler closes the form.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Text
Imports System.Net
Imports ZXing
Imports System.Drawing.Imaging

Public Class FrmTransport
    Inherits Form

    ''' <summary>
    ''' sFileFrom is the source path set through Q_FileAddress. iLoaded is 0 while loading or after
    ''' a failure, 1 after a successful render, and -1 when the form must close itself on
    ''' activation.
    ''' </summary>
    Dim sFileFrom As String = "", iLoaded As Int16 = 0
    ''' <summary>
    ''' sPage0 holds the raw XML being parsed: either the whole XML invoice or the Content.xml of
    ''' the OFD first page. sCustomTag holds the OFD CustomTag.xml text, which maps field names to
    ''' text-object IDs.
    ''' </summary>
    Dim sPage0 As String = "", sCustomTag As String = ""
    ''' <summary>
    ''' Holds one row per usable OFD text object. Rows are added as (running count, FldName, ID1,
    ''' text, Boundary, InnerX), so later code reads the field name at index 1, the object ID at
    ''' index 2 and the shown text at index 3.
    ''' </summary>
    Dim dtEntry As DataTable
    Dim iVAT As Int16 = 0

    ''' <summary>
    ''' Holds the comma-separated payload that Analyze4XML encodes into a generated QR image.
    ''' </summary>
    Dim sGraphCode As String = ""
    ''' <summary>
    ''' imgQR is either generated for XML invoices or taken from a square PNG in the OFD package.
    ''' Its PNG bytes are stored as base64 in sQR64 and embedded by CompileHTML as a data URI.
    ''' </summary>
    Dim imgQR As Image
    Dim sQR64 As String = ""
    Dim iQD As Integer = 0
    Dim sDB As String = ""
    Dim iJob As Int16 = 0
    ''' <summary>
    ''' Holds the PNG found in the OFD package whose width/height ratio lies between 1.3 and 1.7.
    ''' </summary>
    Dim imgStamp As Image
    ''' <summary>
    ''' iWithQR becomes 1 when the OFD package yields a near-square PNG, and only then is imgQR
    ''' converted to base64 at the end of AnalyzeFile4OFD.
    ''' </summary>
    Dim iWithQR As Int16 = 0, iWithSign As Int16 = 0
    ''' <summary>
    ''' Parsed party and traveler values. On the XML path sPassID is masked before display; on the
    ''' OFD path it is stored exactly as printed.
    ''' </summary>
    Dim sBuyer As String, sPassenger As String, sPassID As String, sComment As String = "", sBureau As String = ""
    Dim sVendor As String = "", sVID As String = ""
    ''' <summary>
    ''' Hold departure and destination. CompileHTML fills the travel row only when station0 is
    ''' longer than 2 characters, and Analyze4XML uses the same threshold before reading the
    ''' traveler.
    ''' </summary>
    Dim station0 As String = "", station1 As String = ""
    ''' <summary>
    ''' sTaxRate becomes percent text on the XML path (for example "0.09" becomes "9%") and holds
    ''' the raw TaxScheme text on the OFD path.
    ''' </summary>
    Dim sTaxRate As String = "", sTravelDate As String = "", sVehicle As String = ""

    ''' <summary>
    ''' Builds the verification string "inv-veri:;number;date;total". The dashes are stripped from
    ''' the issue date, and the commas are stripped from the total directly in the shared sTotal, so
    ''' a value such as "1,090.00" stays "1090.00" afterwards.
    ''' </summary>
    Private Sub ButtonVerify_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim strDate As String = sKPRQ.Replace("-", "")
        If sTotal.Contains(",") Then sTotal = sTotal.Replace(",", "")
        Dim str As String = "inv-veri:;" + sInvNo + ";" + strDate + ";" + sTotal
        ' The same string is placed on the clipboard and then handed to StartTaxBrowser.
        My.Computer.Clipboard.SetText(str)

        StartTaxBrowser(str)

    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because the Load handler reads sFileFrom straight away
    ''' through Process4File.
    ''' </summary>
    Public WriteOnly Property Q_FileAddress As String
        Set(value As String)
            sFileFrom = value
        End Set
    End Property

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        WebBrowser1.ShowPrintPreviewDialog()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        WebBrowser1.ShowPageSetupDialog()
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Browser shortcuts, the context menu and drag-drop are locked only in normal viewing mode. In
    ''' clipboard-export mode (iConvert2html = 2) the page is never shown, so they are left alone.
    ''' </summary>
    Private Sub FrmTransport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        iLoaded = 0
        If iConvert2html < 2 Then
            With WebBrowser1
                .WebBrowserShortcutsEnabled = False
                .IsWebBrowserContextMenuEnabled = False
                .AllowWebBrowserDrop = False
            End With
        End If
        ' iLoaded is overwritten only on success. This way the -1 set inside CompileHTML in export
        ' mode survives Load and is seen by the Activated handler.
        If Process4File() <> 0 Then
            iLoaded = 1
        End If
    End Sub

    Private Sub FrmTransport_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' A negative iLoaded means the HTML was exported to the clipboard during Load, so the form
        ' closes as soon as it is first activated.
        If iLoaded < 0 Then Me.Close()
    End Sub

    Private Sub FrmTransport_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim i As Integer = Me.Height

        ' Panel1 follows the form height only above 600 pixels. For example, a form 800 high gives
        ' a panel 700 high, and at 600 or less the panel keeps its current height.
        If i > 600 Then Panel1.Height = i - 100
    End Sub

    ''' <summary>
    ''' Returns 1 only when a parser and CompileHTML both report success. Any parser result below 1,
    ''' or a CompileHTML result of 0 (including export mode), makes it return 0.
    ''' </summary>
    Private Function Process4File() As Int16
        ' The extension test ignores case, so ".OFD" also takes the OFD path.
        If sFileFrom.EndsWith(".ofd", StringComparison.OrdinalIgnoreCase) Then
            If AnalyzeFile4OFD() < 1 Then
                Return 0
            End If
        Else
            ' The whole file is first read as text. It is treated as XML directly when it starts
            ' with an XML declaration or has an .xml extension; otherwise it is reopened as a zip
            ' archive to find the XML inside.
            sPage0 = My.Computer.FileSystem.ReadAllText(sFileFrom)
            If Not sPage0.StartsWith("<?xml version=") AndAlso Not sFileFrom.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Then
                If ReadFromZip() < 1 Then
                    Return 0
                End If
            End If
            If Analyze4XML() < 1 Then
                Return 0
            End If
        End If

        If CompileHTML() < 1 Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Returns -1 for an empty path or when no XML text was obtained, 0 when the file cannot be
    ''' opened as a zip, and 1 when sPage0 has been filled. iTypeVer goes from 0 to 1 only if
    ''' ZipFile.OpenRead succeeds, and that flag is what decides the 0 result.
    ''' </summary>
    Private Function ReadFromZip() As Integer
        Dim sEntryName As String

        iTypeVer = 0
        If String.IsNullOrEmpty(sFileFrom) Then
            MsgBox("文件名为空", vbCritical)
            Return -1
        End If

        Dim archive As ZipArchive = Nothing
        Try
            archive = ZipFile.OpenRead(sFileFrom)
            iTypeVer = 1
        Catch ex As Exception
        End Try
        If iTypeVer = 0 Then
            MsgBox("文件格式不规范，无法正常读取" & vbCrLf & vbCrLf & sFileFrom, vbCritical)
            Return 0
        End If

        sPage0 = ""
        ' Every branch leaves the loop, so only the first entry of the archive is examined. If its
        ' name does not end in ".xml" or ".XML", sPage0 stays empty and the method returns -1.
        For Each item As ZipArchiveEntry In archive.Entries

            sEntryName = item.FullName
            If sEntryName.EndsWith(".xml") Then
                ' The reader detects encoding from a byte-order mark, so UTF-8 and UTF-16 entries
                ' with a BOM both decode correctly.
                sPage0 = New StreamReader(item.Open(), True).ReadToEnd()
                Exit For
            ElseIf sEntryName.EndsWith(".XML") Then
                sPage0 = New StreamReader(item.Open(), True).ReadToEnd()
                Exit For
            Else
                Exit For
            End If
        Next

        ' The archive is released before the emptiness check, so it is closed on both the success
        ' and failure paths that reach this line.
        archive.Dispose()

        If String.IsNullOrEmpty(sPage0) Then
            MsgBox("并非有效的XML格式数电票文件: Error Type 1" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Returns 0 when the text lacks an XML declaration, -1 when GeneralOrSpecialVAT/LabelName
    ''' cannot be read, and 1 after filling the fields. Required elements such as InvoiceNumber,
    ''' BuyerName, SellerName and the BasicInformation amounts are read without guards, so a missing
    ''' one raises an exception instead of returning a code.
    ''' </summary>
    Private Function Analyze4XML() As Integer

        If Not sPage0.StartsWith("<?xml") Then
            Return 0
        End If

        Dim xmlinvdoc As New XmlDocument()
        ' Assigning InnerXml parses the text. Malformed XML throws here before any field is read.
        xmlinvdoc.InnerXml = sPage0    '强制写入以返回code=". 加<?xml../>=, UTF8可通过代码，无需写入charset

        Dim iCheckPnt As Int32 = 1, xmlSinglenode As XmlNode
        Dim sInvTypeTmp As String = ""

        xmlSinglenode = xmlinvdoc.SelectSingleNode("EInvoice/Header/InherentLabel/GeneralOrSpecialVAT")
        Try
            ' A null node from SelectSingleNode or a missing LabelName child both land in the
            ' Catch, and that is how a non-conforming document is detected.
            sInvTypeTmp = xmlSinglenode("LabelName").InnerText
        Catch ex As Exception
            iCheckPnt = 0
        End Try
        If iCheckPnt = 0 Then
            MsgBox("不是规范的XML格式数电票文件，无法查看", vbInformation)
            Return -1
        End If

        sInvType = "电子发票（" & sInvTypeTmp & ")"
        iCheckPnt = 2
        Dim xmlnodeTaxInfo As XmlNode = xmlinvdoc.SelectSingleNode("EInvoice/TaxSupervisionInfo")
        sInvNo = xmlnodeTaxInfo("InvoiceNumber").InnerText
        sKPRQ = xmlnodeTaxInfo("IssueTime").InnerText
        ' Keeps only the first 10 characters of IssueTime, which are the date part when a time is
        ' appended.
        If sKPRQ.Length > 10 Then sKPRQ = sKPRQ.Substring(0, 10)
        iCheckPnt = 3
        Dim xmlnodeBuyer As XmlNode = xmlinvdoc.SelectSingleNode("EInvoice/EInvoiceData/BuyerInformation")
        Try
            ' The buyer ID is optional; an invoice without BuyerIdNum shows an empty ID.
            sTaxID = xmlnodeBuyer("BuyerIdNum").InnerText
        Catch ex As Exception
            sTaxID = ""
        End Try
        sBuyer = xmlnodeBuyer("BuyerName").InnerText

        Dim xmlnodeSeller As XmlNode = xmlinvdoc.SelectSingleNode("EInvoice/EInvoiceData/SellerInformation")
        Try
            sVID = xmlnodeSeller("SellerIdNum").InnerText
        Catch ex As Exception
            sVID = ""
        End Try
        ' Derives the two-digit region code used to pick the stamp image. For seller IDs longer
        ' than 15 characters it takes characters 3-4 of the seller ID; otherwise it takes
        ' characters 3-4 of the invoice number. For example, an invoice number starting "1234"
        ' gives "34", while "1289" gives "89"; because 8 is above 6, a seller ID longer than 8
        ' then supplies its own characters 3-4 instead.
        If sVID.Length > 15 Then
            sRegID = sVID.Substring(2, 2)
        Else
            sRegID = sInvNo.Substring(2, 2)
            ' CInt on the first character assumes the invoice number has a digit at position 3.
            If CInt(sRegID.Substring(0, 1)) > 6 AndAlso sVID.Length > 8 Then sRegID = sVID.Substring(2, 2)
        End If

        sVendor = xmlnodeSeller("SellerName").InnerText
        sBureau = xmlnodeTaxInfo("TaxBureauName").InnerText

        '** 区域编码化整 **
        Select Case sRegID
            ' Some two-digit codes are refined to a four-digit code when the bureau name contains
            ' a specific city name. The refined code becomes the stamp file name in CompileHTML.
            Case "21"
                If sBureau.Contains("大连") Then sRegID = "2102"
            Case "33"
                If sBureau.Contains("宁波") Then sRegID = "3302"
            Case "35"
                If sBureau.Contains("厦门") Then sRegID = "3502"
            Case "37"
                If sBureau.Contains("青岛") Then sRegID = "3702"
            Case "44"
                If sBureau.Contains("深圳") Then sRegID = "4403"
        End Select

        Dim xmlnodeBasic As XmlNode = xmlinvdoc.SelectSingleNode("EInvoice/EInvoiceData/BasicInformation"), dbAmt As Double = 0, dbTax As Double = 0
        '计算金额是否准确？
        sAmt = xmlnodeBasic("TotalAmWithoutTax").InnerText        '不含税金额
        ' Non-numeric amount or tax text leaves the matching number at 0. These numbers feed only
        ' the QR payload; the page shows the original text.
        If IsNumeric(sAmt) Then dbAmt = CDbl(sAmt)
        sTotTax = xmlnodeBasic("TotalTaxAm").InnerText            '合并税额
        If IsNumeric(sTotTax) Then dbTax = CDbl(sTotTax)
        ' The total and its Chinese-words form are kept as the document's own text, with no
        ' recomputation or consistency check on this path.
        sTotal = xmlnodeBasic("TotalTax-includedAmount").InnerText         '价税合计
        sCapital = xmlnodeBasic("TotalTax-includedAmountInChinese").InnerText '价税合计（大写）
        sKPR = xmlnodeBasic("Drawer").InnerText '开票人

        '税率0.09
        Dim xmlnodeTmpList As XmlNodeList = xmlinvdoc.SelectNodes("EInvoice/EInvoiceData/IssuItemInformation")

        ' Only the first item whose name contains the passenger-transport category sets the tax
        ' rate. Decimal rates become percent text: "0.09" starts with "0.0" and becomes "9%", and
        ' "0.13" becomes "13%". A rate in any other form is kept unchanged.
        For Each xmlnodeSubtmp As XmlNode In xmlnodeTmpList
            If xmlnodeSubtmp.SelectSingleNode("ItemName").InnerText.Contains("*运输服务*客运") Then
                sTaxRate = xmlnodeSubtmp.SelectSingleNode("TaxRate").InnerText
                If sTaxRate.StartsWith("0.0") Then
                    sTaxRate = sTaxRate.Substring(3) & "%"
                ElseIf sTaxRate.StartsWith("0.") Then
                    sTaxRate = sTaxRate.Substring(2) & "%"
                End If
                Exit For
            End If
        Next

        ' The passenger-transport section is optional. Inside the Try, a missing child stops the
        ' remaining assignments, and the values already read are kept.
        Dim xmlnodeTrans As XmlNode = xmlinvdoc.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation/PassengerTransportation")
        station0 = ""
        If Not xmlnodeTrans Is Nothing Then
            Try
                station0 = xmlnodeTrans.SelectSingleNode("Departure").InnerText
                station1 = xmlnodeTrans.SelectSingleNode("Destination").InnerText
                sTravelDate = xmlnodeTrans.SelectSingleNode("TravelDate").InnerText
                sVehicle = xmlnodeTrans.SelectSingleNode("VehicleType").InnerText
            Catch ex As Exception
            End Try
            ' Traveler name and ID are read only when a departure longer than 2 characters was
            ' found, which matches the condition CompileHTML uses to fill the travel row.
            If station0.Length > 2 Then
                Try
                    sPassenger = xmlnodeTrans.SelectSingleNode("Traveler").InnerText
                    Dim sTmp As String = xmlnodeTrans.SelectSingleNode("ValidIDNumber").InnerText
                    ' Masks the ID. With more than 14 characters it keeps the first 6, inserts 8
                    ' stars and keeps everything from index 14, so an 18-character ID shows its
                    ' first 6 and last 4. With 7 to 14 characters it keeps the first character,
                    ' four stars and everything from index 5, so a 9-character ID shows 1 + 4
                    ' characters. Six or fewer characters are shown as they are.
                    If sTmp.Length > 14 Then
                        sPassID = sTmp.Substring(0, 6) & "********" & sTmp.Substring(14)
                    ElseIf sTmp.Length > 6 Then
                        sPassID = sTmp.Substring(0, 1) & "****" & sTmp.Substring(5)
                    Else
                        sPassID = sTmp
                    End If
                Catch ex As Exception
                    sPassenger = ""
                    sPassID = ""
                End Try
            End If
        End If

        sNote = ""  '备注内容
        ' The QR payload joins the invoice number, amount plus tax formatted to two decimals, and
        ' the date without dashes. For example, amount 100 and tax 9 give "109.00".
        sGraphCode = "01,32,," & sInvNo & "," & Format(dbAmt + dbTax, "0.00") & "," & sKPRQ.Replace("-", "") & ",,7DE0"
        ' The ZXing writer produces a 100x100 QR image with no quiet-zone margin, and UTF-8
        ' encoding so Chinese text in the payload can be encoded.
        Dim qrWriter As New BarcodeWriter()
        qrWriter.Format = BarcodeFormat.QR_CODE
        With qrWriter.Options
            .Height = 100
            .Width = 100
            .Margin = 0
            .Hints.Add(EncodeHintType.CHARACTER_SET, "UTF-8") '处理汉字
        End With
        Dim iMark As Int16 = 0
        ' A failure to encode leaves iMark at 0, and sQR64 then keeps whatever value it had.
        Try
            imgQR = qrWriter.Write(sGraphCode)
            iMark = 1
        Catch ex As Exception

        End Try
        If iMark = 1 Then
            ' Copies the image into a new Bitmap and saves it as PNG, so the page can embed it as
            ' a base64 data URI.
            Dim ms = New MemoryStream()
            Dim tmpImg = New Bitmap(imgQR)
            tmpImg.Save(ms, ImageFormat.Png)
            Dim bytes = ms.ToArray()
            sQR64 = Convert.ToBase64String(bytes)
        End If

        Me.Text = "bravaLix电子发票阅读器（XML格式）"
        Return 1

    End Function

    ''' <summary>
    ''' Reads an OFD zip package in four stages. It collects the first page's Content.xml, the
    ''' CustomTag.xml field map and the PNG images; it lists the page's text objects in dtEntry; it
    ''' labels each object with the field name the custom tag assigns to its ID; and it looks each
    ''' field up by name. Returns -1 or 0 on a structural problem (the value depends on where it
    ''' fails) and 1 after filling the shared fields.
    ''' </summary>
    Private Function AnalyzeFile4OFD() As Integer
        '获取内容
        '自定义标签：.\Doc_0\Tags\CustomTag.xml，发票代码，号码，日期，含责任人

        Dim sEntryName As String, iCheckPnt As Integer
        Dim ItemNode As XmlNode

        iTypeVer = 0
        If String.IsNullOrEmpty(sFileFrom) Then
            MsgBox("OFD文件名为空", vbCritical)
            Return -1
        End If

        Dim archive As ZipArchive = Nothing
        Try
            archive = ZipFile.OpenRead(sFileFrom)
            iTypeVer = 1
        Catch ex As Exception

        End Try
        If iTypeVer = 0 Then
            MsgBox("OFD文件格式不规范或者有变化，无法打开文件", vbCritical)
            Return 0
        End If

        ' An archive with exactly one entry is not scanned at all, so nothing is read from it and
        ' the empty-page check below rejects it.
        Dim iSum As Integer = archive.Entries.Count

        Dim iCnt As Integer = 0
        If iSum <> 1 Then
            For Each item As ZipArchiveEntry In archive.Entries
                sEntryName = item.FullName

                ' PNGs are told apart by aspect ratio. A ratio between 1.3 and 1.7 (for example
                ' 150x100 = 1.5) is taken as the stamp, and one between 0.9 and 1.1 (for example
                ' 100x100) as the QR code. Only the QR case counts toward iCnt; other ratios are
                ' ignored.
                If sEntryName.EndsWith(".png") Then
                    Dim img As Image = New Bitmap(Image.FromStream(item.Open()))
                    Dim fScale As Double = img.Width / img.Height
                    If fScale > 1.3 And fScale < 1.7 Then
                        imgStamp = img
                    ElseIf fScale > 0.9 And fScale < 1.1 Then
                        imgQR = img
                        iWithQR = 1
                        iCnt += 1
                    End If
                    ' iCnt counts the QR image, the page-0 content and the custom tag. Scanning
                    ' stops once more than two have been counted, so finding all three ends the
                    ' loop early.
                    If iCnt > 2 Then Exit For

                ElseIf sEntryName.EndsWith("/Content.xml") Then

                    ' Only the Content.xml under Pages/Page_0/ is kept; contents of other pages
                    ' are ignored.
                    If sEntryName.Contains("Pages/Page_0/") Then
                        sPage0 = New StreamReader(item.Open(), True).ReadToEnd()
                        iCnt += 1
                        If iCnt > 2 Then
                            Exit For
                        End If

                    End If

                ElseIf sEntryName.EndsWith("Doc_0/Tags/CustomTag.xml") Then
                    sCustomTag = New StreamReader(item.Open(), True).ReadToEnd()
                    iCnt += 1
                    If iCnt > 2 Then
                        Exit For
                    End If
                End If
            Next
        End If

        archive.Dispose()

        If String.IsNullOrEmpty(sPage0) Then
            MsgBox("并非有效的电子发票文件: Error Type 1" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If

        ' iTypeVer becomes 2 when exactly two of the three counted parts were found; otherwise it
        ' stays 1 from the successful open.
        If iCnt = 2 Then iTypeVer = 2
        ' The buyer tax ID is cleared first, because the OFD lookup below sets it only when a
        ' BuyerTaxID field exists.
        sTaxID = "" '重置

        Dim xmlPagedoc As New XmlDocument()
        xmlPagedoc.InnerXml = sPage0    '强制写入以返回code=". 加<?xml../>=, UTF8可通过代码，无需写入charset

        ' XPath needs a bound prefix to match the namespaced OFD elements, so "ofd" is mapped to
        ' the fixed namespace URI. A page using a different URI yields no TextObject matches and
        ' is rejected by the count check.
        Dim xmlNmsp As New XmlNamespaceManager(xmlPagedoc.NameTable)
        '标准化：开头修正为 http://www.ofdspec.org/2016"
        Dim ns As String = "http://www.ofdspec.org/2016"
        xmlNmsp.AddNamespace("ofd", ns)

        iCheckPnt = 0
        Dim TextObjectNodeList As XmlNodeList = xmlPagedoc.SelectNodes("ofd:Page/ofd:Content/ofd:Layer/ofd:TextObject", xmlNmsp)
        If TextObjectNodeList Is Nothing Then
            MsgBox("文件格式不符规范，Content页面没有发现TextObject。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        ElseIf TextObjectNodeList.Count < 10 Then
            MsgBox("文件格式不符规范，TextObject过少。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If

        dtEntry = MakeMyTable("eInv", -1, "FldName,ID1,ShowText,Boundary,InnerX", "@#@@.", False, True, ",")

        Dim xmlnodetmp As XmlNode, iAttrID As Integer = 0

        iCheckPnt = 0
        Dim sBdary4X As String = "", sShowText As String = ""
        ' Each TextObject provides its ID, its TextCode text and its Boundary. If any of the three
        ' is missing, iAttrID becomes 0 and the object is skipped.
        For Each xmlnodetmp In TextObjectNodeList
            Try
                iAttrID = xmlnodetmp.Attributes("ID").Value
                sShowText = xmlnodetmp.SelectSingleNode("ofd:TextCode", xmlNmsp).InnerText
                sBdary4X = xmlnodetmp.Attributes("Boundary").Value.Trim
            Catch ex As Exception
                iAttrID = 0
            End Try

            ' Empty texts, and texts that are only printed labels (ending in the label suffixes or
            ' the yen sign), are dropped so that field lookups return data values.
            If iAttrID <> 0 AndAlso sShowText.Length >= 1 AndAlso Not sShowText.EndsWith("标识：") AndAlso Not sShowText.EndsWith("状态：") AndAlso Not sShowText.EndsWith("¥") Then
                iCheckPnt += 1
                dtEntry.Rows.Add(iCheckPnt, "", iAttrID, sShowText, sBdary4X, 0)
            End If
        Next

        dtEntry.AcceptChanges()
        iCheckPnt = dtEntry.Rows.Count
        ' Fewer than 5 kept text objects returns 0 without a message.
        If iCheckPnt < 5 Then Return 0

        '************* 电子发票的文本对象定位 ****************
        Dim iPos1 As Int32 = 0, iPos2 As Int32 = 0
        Dim strPrefix As String = ""

        ' Extracts the custom tag's root element name from between "<ofd:" and " xmlns:ofd=". For
        ' example, "<ofd:Tags xmlns:ofd=..." gives "Tags". The root must not start at index 0 and
        ' the declaration must follow it, so a missing CustomTag.xml (empty sCustomTag) ends here
        ' with -1.
        iPos1 = sCustomTag.IndexOf("<ofd:")
        If iPos1 > 0 Then iPos2 = sCustomTag.IndexOf(" xmlns:ofd=", iPos1 + 5)
        If (iPos1 < 1) Or (iPos2 < 1) Then
            MsgBox("文件格式有变，无法正常读取", vbCritical)
            Return -1
        End If
        strPrefix = sCustomTag.Substring(iPos1 + 5, iPos2 - iPos1 - 5).Trim

        Dim xmlCustomtagdoc As New XmlDocument()
        ' Removing every "ofd:" prefix lets the tag document be queried with plain element names,
        ' starting from the root name found above.
        xmlCustomtagdoc.InnerXml = sCustomTag.Replace("ofd:", "")
        Dim xmlTmpnodeList As XmlNodeList = xmlCustomtagdoc.SelectSingleNode(strPrefix).ChildNodes

        iCheckPnt = xmlTmpnodeList.Count
        If iCheckPnt < 1 Then Return -1
        Dim SingleNode As XmlNode
        sInvNo = ""
        sRegID = ""

        Dim dtEntry2 As DataTable
        ' dtEntry2 pairs field names with text-object IDs. Each row is (top-level element
        ' position, field name, numeric ID), and one field can own several IDs.
        dtEntry2 = MakeMyTable("eInv", -1, "FldName,ID1", "@#", False, True, ",")

        Dim iLoop As Integer
        ' VB evaluates the For bound once, so reusing iCheckPnt for the child count inside the
        ' loop does not change how many elements are visited.
        For iLoop = 0 To iCheckPnt - 1
            SingleNode = xmlTmpnodeList.Item(iLoop)

            '元素清单
            iCheckPnt = SingleNode.ChildNodes.Count
            If iCheckPnt = 0 Then Continue For

            ' With a single child, a numeric ID is stored under the element's name. The exception
            ' is Seller or Buyer wrapping a nested element, where the nested element's name is
            ' stored instead.
            If iCheckPnt = 1 Then
                Dim sgText = SingleNode.FirstChild.InnerText
                If IsNumeric(sgText) Then
                    If SingleNode.Name.EndsWith("er") Then
                        Select Case SingleNode.Name
                            Case "Seller", "Buyer"
                                If SingleNode.FirstChild.HasChildNodes Then
                                    dtEntry2.Rows.Add(iLoop + 1, SingleNode.FirstChild.Name, CInt(sgText))
                                Else
                                    dtEntry2.Rows.Add(iLoop + 1, SingleNode.Name, CInt(sgText))
                                End If
                            Case Else
                                dtEntry2.Rows.Add(iLoop + 1, SingleNode.Name, CInt(sgText))
                        End Select
                    Else
                        dtEntry2.Rows.Add(iLoop + 1, SingleNode.Name, CInt(sgText))
                    End If
                End If

            ElseIf SingleNode.Name.EndsWith("Amount") Then '看看金额

                Dim sgText = SingleNode.LastChild.InnerText
                If IsNumeric(sgText) Then
                    dtEntry2.Rows.Add(iLoop + 1, SingleNode.Name, CInt(sgText))
                End If

            ElseIf SingleNode.Name.EndsWith("er") Then
                For Each ItemNode In SingleNode.ChildNodes
                    Try
                        Dim sgText = ItemNode.LastChild.InnerText
                        If IsNumeric(sgText) Then
                            dtEntry2.Rows.Add(iLoop + 1, ItemNode.Name, CInt(sgText))
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                For Each ItemNode In SingleNode.ChildNodes
                    Try
                        Dim sgText = ItemNode.FirstChild.InnerText
                        If IsNumeric(sgText) Then
                            dtEntry2.Rows.Add(iLoop + 1, SingleNode.Name, CInt(sgText))
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
        Next


        sCapital = ""
        Dim dvEntry2 As DataView = dtEntry2.DefaultView
        Dim eTmprow As DataRow
        iCheckPnt = dtEntry.Rows.Count
        ' Labels each text object with its field name by matching IDs. When one ID appears under
        ' several names, only the first row in dtEntry2's order is used.
        For iLoop = 0 To iCheckPnt - 1
            eTmprow = dtEntry.Rows(iLoop)
            dvEntry2.RowFilter = "ID1=" & eTmprow("ID1").ToString
            If dvEntry2.Count > 0 Then eTmprow(1) = dvEntry2(0)(1)
        Next
        dtEntry.AcceptChanges()

        ' From here dvEntry2 is a view over dtEntry. Each RowFilter selects one field name, and
        ' column 3 of a match is the printed text.
        dvEntry2 = dtEntry.DefaultView
        ' One-row summary table that collects buyer, seller, amounts and cost category alongside
        ' the shared fields.
        Dim dtEntryList As DataTable = MakeMyTable("List1", 2, "FPDM,InvNo,KPRQ,VCODE,Buyer,CostCAT,Amt,Tax,Amount,VNAME,VTAXID,Mark,VAT,Created", "@@D@@@...@@##D", False, True, ",")

        Dim eDrList1 As DataRow = dtEntryList.NewRow
        With eDrList1
            .BeginEdit()
            .Item(0) = 1
            .Item(2) = ""
            .EndEdit()
        End With : dtEntryList.Rows.Add(eDrList1) : dtEntryList.AcceptChanges()

        eDrList1 = dtEntryList.Rows(0)

        dvEntry2.RowFilter = "FldName='InvoiceNo'"            '发票号码
        ' The invoice number and issue date have no count check, so a document without them raises
        ' an exception when the empty view is indexed.
        sInvNo = dvEntry2(0)(3)

        dvEntry2.RowFilter = "FldName='IssueDate'"            '开票日期
        sKPRQ = dvEntry2(0)(3)

        dvEntry2.RowFilter = "FldName='BuyerName'" '购方名称
        If dvEntry2.Count > 0 Then
            sBuyer = dvEntry2(0)(3)
            eDrList1("Buyer") = sBuyer
        End If

        dvEntry2.RowFilter = "FldName='BuyerTaxID'" '购方纳税人号码
        If dvEntry2.Count > 0 Then sTaxID = dvEntry2(0)(3)

        dvEntry2.RowFilter = "FldName='SellerName'"            '销方名称
        If dvEntry2.Count > 0 Then
            sVendor = dvEntry2(0)(3)
            eDrList1("VNAME") = sVendor
        End If

        dvEntry2.RowFilter = "FldName='SellerTaxID'"        '销方纳税人号码
        If dvEntry2.Count > 0 Then
            sVID = dvEntry2(0)(3)
            eDrList1("VTAXID") = sVID
            GetTaxRegion(sVID)
        End If

        '计算金额是否准确？
        Dim dbAmt As Double = 0, dbTax As Double = 0, dbTot As Double = 0

        dvEntry2.RowFilter = "FldName='TaxExclusiveTotalAmount'" '不含税金额
        ' The tax-exclusive amount is also required; the CDbl below fails if it is not numeric.
        sAmt = dvEntry2(0)(3)

        dvEntry2.RowFilter = "FldName='TaxTotalAmount'"        '合并税额
        If dvEntry2.Count > 0 Then
            sTotTax = dvEntry2(0)(3)
        Else
            sTotTax = "0"
        End If

        ' A single total match is the numeric total. With several matches, the numeric one becomes
        ' sTotal and the other is taken as the amount in words if sCapital is still empty. For
        ' example, rows ("109.00", words) and (words, "109.00") give the same result.
        dvEntry2.RowFilter = "FldName='TaxInclusiveTotalAmount'"        '价税合计（小写）
        Select Case dvEntry2.Count
            Case 1
                sTotal = dvEntry2(0)(3)
            Case Is > 1
                sTotal = dvEntry2(0)(3)
                If IsNumeric(sTotal) Then
                    If String.IsNullOrEmpty(sCapital) Then sCapital = dvEntry2(1)(3)
                Else
                    If String.IsNullOrEmpty(sCapital) Then sCapital = sTotal
                    sTotal = dvEntry2(1)(3)

                End If
        End Select

        ' Text without the character 圆 is not an amount in words, so it is discarded.
        If sCapital.Contains("圆") = False Then sCapital = ""

        ' A missing tax, or one printed with asterisks, counts as 0.
        If String.IsNullOrEmpty(sTotTax) Then
            dbTax = 0
        ElseIf sTotTax.Contains("*") Then
            dbTax = 0
        Else
            dbTax = CDbl(sTotTax)
        End If

        dbAmt = CDbl(sAmt)
        ' An empty or non-numeric total is recomputed from amount plus tax and reformatted with
        ' thousands separators. For example, 1000 + 90 becomes "1,090.00".
        If String.IsNullOrEmpty(sTotal) Then
            dbTot = dbAmt + dbTax
            sTotal = Format(dbTot, "#,##0.00")
        ElseIf IsNumeric(sTotal) Then
            dbTot = CDbl(sTotal)
        Else
            dbTot = dbAmt + dbTax
            sTotal = Format(dbTot, "#,##0.00")
        End If

        ' The amounts must agree to within 0.01. Amount 100.00 with tax 9.00 passes against a
        ' total of 109.00 and fails against 109.05, which returns -1.
        If Math.Abs(dbTot - dbAmt - dbTax) > 0.01 Then
            MsgBox("文件格式不符规范，错误的金额合计。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If

        eDrList1("Amt") = dbAmt
        eDrList1("Tax") = dbTax
        eDrList1("Amount") = dbTot

        dvEntry2.RowFilter = "FldName='Note'" '备注

        sNote = ""
        ' Note text split across several objects is joined with spaces in ID order, and "_x000D_"
        ' markers become line breaks.
        iCheckPnt = dvEntry2.Count
        If iCheckPnt > 0 Then
            If iCheckPnt > 1 Then dvEntry2.Sort = "ID1"

            For iLoop = 0 To iCheckPnt - 1
                If iLoop = 0 Then
                    If Not IsDBNull(dvEntry2(iLoop)(3)) Then sNote = dvEntry2(iLoop)(3)
                ElseIf Not IsDBNull(dvEntry2(iLoop)(3)) Then
                    sNote &= " " & dvEntry2(iLoop)(3)
                End If
            Next
            If sNote.Contains("_x000D_") Then sNote = sNote.Replace("_x000D_", vbCrLf)


            If Not String.IsNullOrEmpty(sNote) Then
                ' When the note contains either marker phrase, everything before the first "[" is
                ' cut. Without a "[", the text after the first ";" is kept instead, so "abc;def"
                ' becomes "def".
                iCheckPnt = sNote.IndexOf("Powered by")
                If iCheckPnt < 0 Then iCheckPnt = sNote.IndexOf("阅读器下载")
                If iCheckPnt >= 0 Then

                    iPos1 = sNote.IndexOf("[")
                    If iPos1 > 0 Then
                        sNote = sNote.Substring(iPos1)
                    Else
                        iPos1 = sNote.IndexOf(";")
                        If iPos1 > 0 Then sNote = sNote.Substring(iPos1 + 1).Trim
                    End If
                End If
            End If
        End If

        dvEntry2.RowFilter = "FldName='InvoiceClerk'" '开票人
        If dvEntry2.Count > 0 Then sKPR = dvEntry2(0)(3)

        ' The Item sort by ID1 set here stays on the view for the later Departure and Destination
        ' filters as well.
        dvEntry2.RowFilter = "FldName = 'Item'"
        dvEntry2.Sort = "ID1"
        iCheckPnt = dvEntry2.Count
        If iCheckPnt < 1 Then
            MsgBox("格式不符设定规范，请反馈错误", vbCritical)
            Return 0
        End If

        Dim iID1 As Integer = dvEntry2(0)(2)
        Dim sItemName As String = "", sItemCode As String = ""

        Dim sText As String = dvEntry2(0)(3)
        Dim iLen As Integer = sText.Length

        ' Splits the item text at asterisks. "*A*B" gives code A and name B, text without
        ' asterisks is used whole as the code, and a single asterisk gives the text after it. The
        ' name and code are set only when at least two characters follow the second asterisk, so
        ' "*A*B" with a one-character B leaves both empty.
        iPos1 = sText.IndexOf("*")
        If iPos1 < 0 Then '无*
            sItemCode = sText

        Else '有*
            iPos2 = sText.IndexOf("*", iPos1 + 2)
            If iPos2 > 0 Then '第二个*
                If (iPos2 + 2) < iLen Then
                    sItemName = sText.Substring(iPos2 + 1)
                    sItemCode = sText.Substring(iPos1 + 1, iPos2 - iPos1 - 1)
                End If
            Else '没有第二个*
                sItemCode = sText.Substring(iPos1 + 1)
            End If
        End If

        ' CostCAT becomes "code\name" unless the name is empty or already contained in the code.
        If String.IsNullOrEmpty(sItemName) Then
            eDrList1("CostCAT") = sItemCode
        ElseIf sItemCode.Contains(sItemName) Then
            eDrList1("CostCAT") = sItemCode
        Else
            eDrList1("CostCAT") = sItemCode & "\" & sItemName
        End If

        dtEntryList.AcceptChanges()

        '税率0.09
        dvEntry2.RowFilter = "FldName = 'TaxScheme'"
        If dvEntry2.Count > 0 Then
            sTaxRate = dvEntry2(0)(3)
        End If

        Dim iLen1 As Integer
        '发票行项目内容
        dvEntry2.RowFilter = "FldName = 'Departure'"
        iCheckPnt = dvEntry2.Count
        If iCheckPnt > 0 Then
            If iCheckPnt > 1 Then dvEntry2.Sort = "ID1"

            station0 = dvEntry2(0)(3)
            For iLoop = 1 To iCheckPnt - 1
                station0 &= dvEntry2(iLoop)(3)
            Next
            dvEntry2.RowFilter = "FldName = 'Destination'"
            ' Assumes at least one Destination object exists whenever a departure does; indexing
            ' an empty view would raise an exception.
            station1 = dvEntry2(0)(3)
            iLen1 = dvEntry2.Count

            ' When several Destination objects exist, the x coordinate (the first number in
            ' Boundary) of each is compared with the first piece. A piece more than 5 units to the
            ' right is taken as the vehicle type; the rest are appended to the destination. For
            ' example, Boundary "120.5 30 40 5" gives 120.5, and a piece at 130 (9.5 further
            ' right) becomes sVehicle.
            If iLen1 > 1 Then
                Dim dblTmp As Double
                For iLoop = 0 To iLen1 - 1
                    Dim sTmp As String = dvEntry2(iLoop).Item("Boundary")
                    iPos1 = sTmp.IndexOf(" ", 1)
                    If iPos1 > 1 Then
                        dvEntry2(iLoop).Item("InnerX") = CDbl(sTmp.Substring(0, iPos1))
                    Else
                        dvEntry2(iLoop).Item("InnerX") = 0
                    End If
                Next
                dblTmp = 0
                dblTmp = dvEntry2(0).Item("InnerX")

                For iLoop = 1 To iLen1 - 1
                    If CDbl(dvEntry2(iLoop).Item("InnerX")) - dblTmp > 5 Then
                        sVehicle = dvEntry2(iLoop)(3)
                    Else
                        station1 &= dvEntry2(iLoop)(3)
                    End If
                Next
            End If
        End If


        ' Missing passenger name or ID fields fall back to "-" and "*". An ID that is present is
        ' used as printed, without the masking done on the XML path.
        dvEntry2.RowFilter = "FldName = 'NameOfPassenger'"
        If dvEntry2.Count > 0 Then
            sPassenger = dvEntry2(0)(3)
        Else
            sPassenger = "-"
        End If

        dvEntry2.RowFilter = "FldName = 'PassengerIdentificationNumber'"
        If dvEntry2.Count > 0 Then
            sPassID = dvEntry2(0)(3)
        Else
            sPassID = "*"
        End If

        dvEntry2.RowFilter = "FldName = 'TravelDate'"
        If dvEntry2.Count > 0 Then
            sTravelDate = dvEntry2(0)(3)
        End If

        ' Only a QR image found in the package is converted; otherwise sQR64 keeps its previous
        ' value.
        If iWithQR > 0 Then
            Dim ms = New MemoryStream()
            Dim tmpImg = New Bitmap(imgQR)
            tmpImg.Save(ms, ImageFormat.Png)
            Dim bytes = ms.ToArray()
            sQR64 = Convert.ToBase64String(bytes)
        End If

        Me.Text = "bravaLix电子发票阅读器（ofd版式文件）"
        Return 1

    End Function

    ''' <summary>
    ''' Builds the whole invoice page as one HTML string, with every parsed text value passed
    ''' through WebUtility.HtmlEncode. Returns 1 after loading it into WebBrowser1, or 0 in export
    ''' mode after putting it on the clipboard.
    ''' </summary>
    Private Function CompileHTML() As Int16

        Dim pageContent As New StringBuilder()

        ' The page title is the invoice number when there is no file path, and the file path
        ' otherwise.
        If String.IsNullOrEmpty(sFileFrom) Then
            pageContent.Append("<html><head><title>电子发票 旅客运输服务 " & WebUtility.HtmlEncode(sInvNo) & "</title>")
        Else
            pageContent.Append("<html><head><title>" & WebUtility.HtmlEncode(sFileFrom) & "</title>")
        End If
        pageContent.AppendLine()

        pageContent.Append("<style type=""text/css""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("p {color:#800000;}")
        pageContent.AppendLine()
        pageContent.Append("p.right {color:#800000;text-align:right;}")
        pageContent.AppendLine()
        pageContent.Append("p.fill {color:#3B3131;text-align:left;}")
        pageContent.AppendLine()
        pageContent.Append(".sp1 {color:#3B3131;font-size:14px;text-align:center;}")
        pageContent.AppendLine()
        pageContent.Append("td {font-size:14px;}")
        pageContent.AppendLine()
        pageContent.Append("td#tot2 {border-right: 1px solid #800000;text-align:center;color:#800000;}")
        pageContent.AppendLine()
        pageContent.Append("table.sys {margin: 0 auto;border: 1px solid #800000;border-collapse: collapse; }")
        pageContent.AppendLine()
        pageContent.Append("table.content {margin: 0 auto;border: 1px solid #800000;border-collapse: collapse;border-style:none solid;}")
        pageContent.AppendLine()
        pageContent.Append("table td.sys {color:#800000;}")
        pageContent.AppendLine()
        pageContent.Append("table td.sysolid {color:#800000;border: 1px solid #800000;}")
        pageContent.AppendLine()
        pageContent.Append("table td.smiddle {color:#800000;text-align:center;}")
        pageContent.AppendLine()
        pageContent.Append("table td.smiddle2 {color:#800000;text-align:center;;border-bottom: 1px solid #800000;}")
        pageContent.AppendLine()
        pageContent.Append("table td.sright {color:#800000;text-align:right;}")
        pageContent.AppendLine()
        pageContent.Append("table td.fill {color:#3B3131;text-align:left;}")
        pageContent.AppendLine()
        pageContent.Append("table td.fmiddle0 {color:#3B3131;text-align:center;}")
        pageContent.AppendLine()
        pageContent.Append("table td.fmiddle {color:#3B3131;text-align:center;vertical-align: top;}")
        pageContent.AppendLine()
        pageContent.Append("table td.number {color:#3B3131;text-align:right;}")
        pageContent.AppendLine()
        pageContent.Append("table td.rednum {color:red;text-align:right;}")
        pageContent.AppendLine()
        pageContent.Append("table td.stot {color:#800000;border-bottom: 1px solid #800000;text-align:center;}")
        pageContent.AppendLine()
        pageContent.Append("table td.totfill {color:#000000;border-bottom: 1px solid #800000;text-align:right;}")
        pageContent.AppendLine()
        pageContent.Append("table td#totsum {color:#000000;text-align:left;}")
        pageContent.AppendLine()
        pageContent.Append(".typetitle {color:#800000;padding:5px 0px 6px 0px; text-align:center; font-size:26px;}")
        ' Export mode draws the title underline with an ::after pseudo-element and a single
        ' border; the browser view uses a double bottom border instead.
        If iConvert2html = 2 Then
            pageContent.Append(".textwithlineA::after {content: """";margin-top: 12px;display: block;width: 100%;border-bottom:  2px solid #800000;}")
            pageContent.Append(".textbottom {border-bottom:1px solid #800000;}")
        Else
            pageContent.Append(".textbottom {border-bottom:3px double #800000;}")
        End If
        pageContent.Append("</style></head>")
        pageContent.AppendLine()
        pageContent.Append("<body><div style=""width:1000px;margin:10 auto"">")

        pageContent.Append("<div style=""width:980px; height:100px;""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<table border=""0""")
        pageContent.Append(" cellpadding=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" style=""width:1000px;""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr height=""100""")
        pageContent.Append(" class=""sys""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<td width=""1%""")
        pageContent.Append("><td width=""12%""")
        pageContent.Append("><image width=""90""")
        pageContent.Append(" height=""90""")
        ' The QR code is embedded inline from sQR64. If no QR was produced, the data URI is empty.
        pageContent.Append(" src=""data:image/png;base64," & sQR64 & """")
        pageContent.Append(" vertical-align: top;></td>")
        pageContent.AppendLine()
        pageContent.Append("<td width=""16%""")
        pageContent.Append(" class=""fmiddle0""")
        pageContent.Append(">旅客运输服务</td>")
        pageContent.AppendLine()
        pageContent.Append("<td width=""3%""</td>")
        pageContent.Append("<td width=""36%""")
        pageContent.Append(" style=""position:relative""")

        '读取区域印章文件，不存在时下载到本地再读入
        Dim stampfile4seller As String = sPath4PNG & "\" & sRegID & ".png"
        If Not My.Computer.FileSystem.FileExists(stampfile4seller) Then
            Try
                My.Computer.Network.DownloadFile("https://stamps.example/" & sRegID & ".png", stampfile4seller)
                System.Threading.Thread.Sleep(300)
            Catch ex As Exception
            End Try
        End If

        If My.Computer.FileSystem.FileExists(stampfile4seller) Then
            Dim ms = New MemoryStream()
            ' The Bitmap is disposed right after copying, because a Bitmap loaded from a file
            ' keeps that file locked until disposed.
            Dim tmpImg = New Bitmap(stampfile4seller)
            tmpImg.Save(ms, ImageFormat.Png)
            tmpImg.Dispose()
            Dim bytes = ms.ToArray()
            Dim stampstr As String = Convert.ToBase64String(bytes)
            ' The stamp is absolutely positioned over the title cell. The ">" that closes the
            ' cell's opening tag is written here or in the Else branch, so both paths produce the
            ' same tag structure.
            pageContent.Append("><image src=""data:image/png;base64," & stampstr & """")
            pageContent.Append(" style=""position:absolute;top:10px;left:103;""")
            pageContent.Append(" width=""143""")
            pageContent.Append(" height=""95"">")
        Else
            pageContent.Append(">")
        End If

        '标题
        If iConvert2html = 2 Then
            pageContent.Append("<h2 class=""typetitle textbottom textwithlineA""")
        Else
            pageContent.Append("<h2 class=""typetitle textbottom""")
        End If

        ' An empty invoice type falls back to the ordinary-invoice title.
        If String.IsNullOrEmpty(sInvType) Then sInvType = "电子发票（普通发票）"
        pageContent.Append(">" & WebUtility.HtmlEncode(sInvType) & "</h2></td>")
        pageContent.AppendLine()
        pageContent.Append("<td width=""4%""</td>")
        pageContent.Append("<td width=""10%""")
        pageContent.Append("><p class=""right""")
        pageContent.Append(">发票号码：</p><p class=""right""")
        pageContent.Append(">开票日期：</p></td>")
        pageContent.AppendLine()
        pageContent.Append("<td width=""18%""")
        pageContent.Append("> <p class=""fill""")
        pageContent.Append(" >" & WebUtility.HtmlEncode(sInvNo) & "</p><p class=""fill""")
        pageContent.Append(" >" & WebUtility.HtmlEncode(sKPRQ) & "</p></td></tr></table></div>")
        pageContent.AppendLine()

        pageContent.Append("<p></p>")
        pageContent.AppendLine()
        pageContent.Append("<div style=""width: 1000px; height: 400px;""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<table class=""sys""")
        pageContent.Append(" style=""width:100%""")
        pageContent.Append(" border=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" cellpadding=""3""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr>")
        pageContent.AppendLine()
        pageContent.Append("<td rowspan=""4""")
        pageContent.Append(" class=""sysolid""")
        pageContent.Append(" width=""20""")
        pageContent.Append(">购<br>买<br>方<br>信<br>息</td><td>&emsp;</td>")
        pageContent.AppendLine()
        pageContent.Append("<td rowspan=""4""")
        pageContent.Append(" class=""sysolid""")
        pageContent.Append(" width=""20""")
        pageContent.Append(">销<br>售<br>方<br>信<br>息</td><td>&emsp;</td></tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr><td class=""sys""")
        pageContent.Append(" width=""480""")
        pageContent.Append(">名称：<span style=""color:#3B3131;""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sBuyer) & "</span></td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sys""")
        pageContent.Append(" width=""480""")
        pageContent.Append(">名称：<span style=""color:#3B3131;""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sVendor) & "</span></td></tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr><td nowrap class=""sys""")
        pageContent.Append(">统一社会信用代码/纳税人识别号：<span style=""color:#3B3131;""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sTaxID) & "</span></td>")
        pageContent.AppendLine()
        pageContent.Append("<td nowrap class=""sys""")
        pageContent.Append(">统一社会信用代码/纳税人识别号：<span style=""color:#3B3131;""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sVID) & "</span></td></tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr><td>&emsp;</td><td></td></tr></table>")
        pageContent.AppendLine()
        pageContent.Append("<table class=""content""")
        pageContent.Append(" style=""width:100%""")
        pageContent.Append(" border=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" cellpadding=""3""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr id=""tab_head_zp""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle""")
        pageContent.Append(" width=""39%""")
        pageContent.Append(">项目名称</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(" width=""10%""")
        pageContent.Append(">单&nbsp;&nbsp;价</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(" width=""8%""")
        pageContent.Append(">数&nbsp;&nbsp;量</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(" width=""13%""")
        pageContent.Append(">金&nbsp;&nbsp;额</td> ")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(" width=""18%""")
        pageContent.Append(">税率/征收率</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(" width=""12%""")
        pageContent.Append(">税&nbsp;&nbsp;额</td>")
        pageContent.AppendLine()
        pageContent.Append("</tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr height=""20""")
        pageContent.Append("><td class=""fmiddle""")
        ' The item row always shows the fixed passenger-transport item with quantity 1, so the
        ' unit price and the amount both display sAmt.
        pageContent.Append(">*运输服务*客运服务费</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""number""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sAmt) & "</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""number""")
        pageContent.Append(">1</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""number""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sAmt) & "</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""number""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sTaxRate) & "</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""number""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sTotTax) & "</td></tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr height=""60""")
        pageContent.Append("> <td colspan=""6""")
        pageContent.Append("> </td></tr> ")
        pageContent.AppendLine()
        pageContent.Append("<tr><td class=""stot""")
        pageContent.Append(">合&nbsp;&nbsp;&nbsp;&nbsp;     计</td><td class=""stot""")
        pageContent.Append(" colspan=""2""")
        pageContent.Append(">&nbsp;</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""totfill""")
        pageContent.Append(">¥ " & WebUtility.HtmlEncode(sAmt) & "</td><td colspan=""2""")
        pageContent.Append(" class=""totfill""")
        pageContent.Append(">¥ " & WebUtility.HtmlEncode(sTotTax) & "</td>")
        pageContent.AppendLine()
        pageContent.Append("</tr>")
        pageContent.AppendLine()
        pageContent.Append("</table>")
        pageContent.AppendLine()
        pageContent.Append("<table class=""content""")
        pageContent.Append(" style=""width:100%""")
        pageContent.Append(" border=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" cellpadding=""3""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr id=""tab_head_zp""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""8%""")
        pageContent.Append(">出行人</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""16%""")
        pageContent.Append(">有效身份证件号</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""12%""")
        pageContent.Append(">出行日期</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""22%""")
        pageContent.Append(">出发地</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""22%""")
        pageContent.Append(">到达地</td> ")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""8%""")
        pageContent.Append(">等&nbsp;&nbsp;级</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""smiddle2""")
        pageContent.Append(" width=""12%""")
        pageContent.Append(">交通工具类型</td>")
        pageContent.AppendLine()
        pageContent.Append("</tr>")
        pageContent.AppendLine()
        pageContent.Append("<tr height=""20""")
        ' The traveler row is filled only when a departure longer than 2 characters was parsed;
        ' otherwise seven empty cells keep the table shape. The class column is always left blank.
        If station0.Length > 2 Then
            pageContent.Append("><td class=""fmiddle""")
            pageContent.Append(">" & WebUtility.HtmlEncode(sPassenger) & "</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append(">" & WebUtility.HtmlEncode(sPassID) & "</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append("> " & WebUtility.HtmlEncode(sTravelDate) & "</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append(">" & WebUtility.HtmlEncode(station0) & "</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append(">" & WebUtility.HtmlEncode(station1) & "</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append(">&nbsp;</td>")
            pageContent.AppendLine()
            pageContent.Append("<td class=""fmiddle""")
            pageContent.Append(">" & WebUtility.HtmlEncode(sVehicle) & "</td></tr>")
        Else
            pageContent.Append("><td></td>")
            pageContent.Append("<td></td><td></td><td></td><td></td><td></td><td></td>")
            pageContent.Append("</tr>")
        End If
        pageContent.AppendLine()
        pageContent.Append("<tr height=""58""")
        pageContent.Append("> <td colspan=""7""")
        pageContent.Append(" class=""smiddle2""")
        pageContent.Append("> </td></tr> ")
        pageContent.AppendLine()
        pageContent.Append("<tr>")
        pageContent.AppendLine()
        pageContent.Append("<td id=""tot2""")
        pageContent.Append(" class=""smiddle""")
        pageContent.Append(" colspan=""2""")
        pageContent.Append(">价税合计（大写）</td>")
        pageContent.AppendLine()
        pageContent.Append("<td colspan=""2""")
        pageContent.Append(" class=""fill""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sCapital) & "</td>" & vbTab)
        pageContent.AppendLine()
        pageContent.Append("<td class=""sright""")
        pageContent.Append(">（小写）</td>")
        pageContent.AppendLine()
        pageContent.Append("<td colspan=""2""")
        pageContent.Append(" id=""totsum""")
        pageContent.Append(">¥ " & WebUtility.HtmlEncode(sTotal) & "</td></tr></table>")
        pageContent.AppendLine()
        pageContent.Append("<div style=""width: 1000px; height: 60px;""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<table class=""sys""")
        pageContent.Append(" style=""width:100%""")
        pageContent.Append(" border=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" cellpadding=""3""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr style=""height: 60px""")
        pageContent.Append("><td class=""sysolid""")
        pageContent.Append(" width=""20""")
        pageContent.Append("><p>备<br>注</p></td> ")
        pageContent.AppendLine()
        pageContent.Append("<td class=""fill""")
        pageContent.Append(" valign=""top""")
        pageContent.Append(">&nbsp;" & WebUtility.HtmlEncode(sNote) & "</td></tr></table>")
        pageContent.AppendLine()
        pageContent.Append("<table style=""width:100%""")
        pageContent.Append(" border=""0""")
        pageContent.Append(" cellspacing=""0""")
        pageContent.Append(" cellpadding=""3""")
        pageContent.Append(">")
        pageContent.AppendLine()
        pageContent.Append("<tr style=""height: 30px""")
        pageContent.Append("><td width=""20""")
        pageContent.Append("></td><td class=""sys""")
        pageContent.Append(" width=""70""")
        pageContent.Append(">开票人：</td>")
        pageContent.AppendLine()
        pageContent.Append("<td class=""fill""")
        pageContent.Append(" width=""500""")
        pageContent.Append(">" & WebUtility.HtmlEncode(sKPR) & "</td><td></td><td class=""sright""")
        pageContent.Append(">数电票技术支持: bravalix.cn</td></tr></table>")
        pageContent.AppendLine()
        pageContent.Append("</div></div>")
        pageContent.AppendLine()
        pageContent.Append("</div></body></html>")
        ' In export mode the clipboard gets "html4Inv " plus the invoice number, a colon and the
        ' HTML. Setting iLoaded to -1 and returning 0 makes Process4File report failure, so Load
        ' keeps -1 and the Activated handler closes the form.
        If iConvert2html = 2 Then
            My.Computer.Clipboard.SetText("html4Inv " & sInvNo & ":" & pageContent.ToString)
            iLoaded = -1
            Return 0
        Else
            WebBrowser1.DocumentText = pageContent.ToString
            Return 1
        End If
    End Function

End Class
