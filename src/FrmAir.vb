' Reads an air-ticket electronic invoice and shows it as an HTML itinerary in the form's
' WebBrowser control. The invoice can be a plain XML file, a zip package holding the XML, or an
' OFD package. Load calls Process4File, which picks AnalyzeFile4OFD or ReadFromZip and Analyze4XML
' by file extension and content, and then calls CompileHTML. The parsers share their results
' through form-level strings (stations, amounts, passenger, sQR64) and module-level ones such as
' sInvNo, sKPRQ and sTotal, plus the dtFlight leg table, and CompileHTML reads only those. When
' iConvert2html is 2, the HTML goes to the clipboard instead of the browser, and iLoaded becomes
' -1 so that Activated closes the form.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports System.IO.Compression

Imports System.Drawing.Imaging
Imports System.Text
Imports System.Threading

Public Class FrmAir
    ''' <summary>
    ''' Path of the invoice file, set through Q_FileAddress. Its extension chooses the parser, and
    ''' CompileHTML uses it as the page title.
    ''' </summary>
    Dim sFileFrom As String = ""
    ''' <summary>
    ''' CompileHTML sets -1 after copying the page to the clipboard, and Activated then closes the
    ''' form.
    ''' </summary>
    Dim iLoaded As Short = 0 '0: not read yet; 1: read and shown as html; -1: close the form
    ''' <summary>
    ''' Raw text of the invoice XML, or of the OFD Page_0 Content.xml. Process4File, ReadFromZip or
    ''' AnalyzeFile4OFD fills it, and the parsers read it.
    ''' </summary>
    Dim sPage0 As String = ""
    ''' <summary>
    ''' Text of the OFD Forms/Form_0/Form.xml. Its FormObjects give the field names that
    ''' AnalyzeFile4OFD attaches to page text by matching Boundary strings.
    ''' </summary>
    Dim sPageForm As String = ""
    ''' <summary>
    ''' One row per kept OFD TextObject, holding its text, Boundary and X position. The FldName
    ''' column starts empty and is filled from the form mapping.
    ''' </summary>
    Dim dtEntry As DataTable
    Dim iVAT As Short = 0
    ''' <summary>
    ''' Comma-separated text that Analyze4XML encodes into the generated QR image.
    ''' </summary>
    Dim sGraphCode As String = ""
    ''' <summary>
    ''' For XML input this image is made by ZXing. For OFD input it is the last near-square PNG
    ''' found in the package.
    ''' </summary>
    Dim imgQR As Image
    ''' <summary>
    ''' Base64 PNG of imgQR, embedded as a data URI by CompileHTML. It stays empty when no QR image
    ''' was made or found, and the image tag then has no data.
    ''' </summary>
    Dim sQR64 As String = ""
    Dim iQD As Integer = 0
    Dim sDB As String = ""
    Dim iJob As Short = 0
    Dim imgStamp As Image
    ''' <summary>
    ''' AnalyzeFile4OFD sets iWithQR to 1 when it finds a square PNG, and only then converts imgQR
    ''' to base64.
    ''' </summary>
    Dim iWithQR As Short = 0, iWithSign As Short = 0
    Dim sBuyer As String
    ''' <summary>
    ''' Passenger, masked ID, endorsement and tax bureau text. Either parser fills them, and
    ''' CompileHTML prints all but the bureau.
    ''' </summary>
    Dim sPassenger As String, sPassID As String, sComment As String = "", sBureau As String = ""
    Dim sIssueStatus As String, sDomestic As String, sDrawer As String
    '
    Dim sExpire As String = ""
    ''' <summary>
    ''' Departure, first and second destination. station2 starts empty because CompileHTML reads its
    ''' Length, and both parsers reset it to "" when it is missing.
    ''' </summary>
    Dim station0 As String, station1 As String, station2 As String = "", sFare As String = ""
    ''' <summary>
    ''' Amounts are kept as the text found in the file. They start empty so that CompileHTML's
    ''' StartsWith checks work when a parser never sets them.
    ''' </summary>
    Dim surCharge As String = "", sTaxRate As String = "", sFund As String = "", sInsurance As String = ""
    Dim sTicketNo As String = "", sOther As String = ""
    ''' <summary>
    ''' One row per flight leg, created fresh in Process4File. CompileHTML sorts it by date and time
    ''' and prints the first two legs.
    ''' </summary>
    Dim dtFlight As DataTable

    ''' <summary>
    ''' Must be set before the form loads, because Load parses the file at once.
    ''' </summary>
    Public WriteOnly Property Q_FileAddress() As String
        Set(value As String)
            sFileFrom = value
        End Set
    End Property

    Private Sub LabelSeller_Click(sender As Object, e As EventArgs) Handles LabelSeller.Click
        ' Copies the seller line, which Analyze4XML fills with name and tax number, so it can be
        ' pasted elsewhere.
        My.Computer.Clipboard.SetText(LabelSeller.Text)
    End Sub

    Private Sub LabelSite_Click(sender As Object, e As EventArgs) Handles LabelSite.Click
        ' Opens the web page in the default browser through the shell.
        Process.Start("https://bravalix.example")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Prints the rendered itinerary through the browser control's own dialog.
        WebBrowser1.ShowPrintDialog()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Shows the browser control's print preview of the rendered itinerary.
        WebBrowser1.ShowPrintPreviewDialog()
    End Sub

    ''' <summary>
    ''' Builds the checking text "inv-veri:;number;date;total", copies it and passes it to
    ''' StartTaxBrowser. The date loses its dashes and the total its thousands separators, so
    ''' "2024-05-01" and "1,090.00" give "20240501" and "1090.00", and a "CNY" prefix is dropped.
    ''' The comma removal stays in sTotal.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim sDate As String = sKPRQ.Replace("-", "")
        If sTotal.Contains(",") Then
            sTotal = sTotal.Replace(",", "")
        End If
        Dim s1 As String = "inv-veri:;" & sInvNo & ";" & sDate & ";" & sTotal.Replace("CNY", "").Trim
        My.Computer.Clipboard.SetText(s1)
        StartTaxBrowser(s1)
    End Sub

    ''' <summary>
    ''' Attaches to a running Word instance through COM, adds a blank document with fixed page setup
    ''' values, then shows and activates Word. The user sees a message and the method stops if no
    ''' Word instance is running.
    ''' </summary>
    Private Sub OpenDoc2Print()
        ' The ID of the first WINWORD process is kept for AppActivate later. It is 0 when none is
        ' running.
        Dim pArray As System.Diagnostics.Process() = Process.GetProcessesByName("WINWORD")
        Dim iArrayLen As Integer = pArray.Length
        Dim iPID As Integer = 0
        If iArrayLen > 0 Then
            iPID = pArray(0).Id
        End If
        Dim oWordOLE As Object
        Try
            ' GetObject with no path binds to an already running Word. It throws when there is
            ' none, and that case is reported and ends the method.
            oWordOLE = GetObject(, "Word.Application")
        Catch ex As Exception
            MsgBox("需要先打开Word文档", vbInformation)
            Exit Sub
        End Try
        If oWordOLE Is Nothing Then
            MsgBox("需要先打开Word文档", vbInformation)
            Exit Sub
        End If

        Dim iDone As Short = 0
        Try
            ' DocumentType 0 adds a blank document. The page setup calls are late-bound, so any
            ' property Word rejects throws and leaves iDone at 0. Word measures margins and sizes
            ' in points.
            With oWordOLE.Documents.Add(DocumentType:=0).PageSetup
                .LineNumbering.Active = False
                .Orientation = 0 '0 1 对应纵向 横向
                .TopMargin = 30
                .BottomMargin = 30
                .LeftMargin = 30
                .RightMargin = 30
                .Gutter = 0
                .HeaderDistance = 30
                .FooterDistance = 30
                .PageWidth = 616.8571428571428
                .PageHeight = 798.2857142857142
            End With
            iDone = 1
        Catch ex As Exception

        End Try

        ' Word is still made visible when the page setup failed, so the user can go on by hand.
        If iDone = 0 Then ' When VBA changes, something really unpredicted
            oWordOLE.Visible = True
            Exit Sub
        End If
        oWordOLE.Visible = True
        Try
            ' Activates Word by the saved process ID, or by window title when no process was
            ' found. Activation failures are ignored.
            If iPID > 0 Then
                AppActivate(iPID)
            Else
                AppActivate("Word")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Parsing and rendering happen in Load, so Q_FileAddress must already be set.
    ''' </summary>
    Private Sub FrmAir_Load(sender As Object, e As EventArgs) Handles Me.Load
        iLoaded = 0
        ' Browser shortcuts, context menu and drag-drop are turned off unless iConvert2html is 2
        ' or more.
        If iConvert2html < 2 Then
            WebBrowser1.WebBrowserShortcutsEnabled = False
            WebBrowser1.IsWebBrowserContextMenuEnabled = False
            WebBrowser1.AllowWebBrowserDrop = False
        End If
        ' In clipboard mode CompileHTML returns 0 and has already set iLoaded to -1. Process4File
        ' therefore returns 0 and the -1 is kept, so Activated closes the form.
        If Process4File() <> 0 Then
            iLoaded = 1
        End If
    End Sub

    Private Sub FrmAir_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If iLoaded >= 0 Then
        End If
    End Sub


    Private Sub FrmAir_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' After a clipboard export the form closes as soon as it is first activated.
        If iLoaded < 0 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 only when a parser succeeded and CompileHTML loaded the page into the browser, and
    ''' 0 otherwise. Parsers report their own errors by message box.
    ''' </summary>
    Private Function Process4File() As Short
        ' A fresh leg table is made on each call. Rows are added with a leg number ahead of the
        ' eight listed fields, and those field names are the keys GetSortedFlights uses.
        dtFlight = MakeMyTable("T1", -1, "Carrier,Flight,Class,CarDate,DepTime,Basis,ExpDate,Allowance", "@", False, True, ",")
        If sFileFrom.EndsWith(".ofd", StringComparison.OrdinalIgnoreCase) = True Then
            ' AnalyzeFile4OFD returns -1 or 0 on failure, and either one stops processing.
            If AnalyzeFile4OFD() < 1 Then
                Return 0
            End If
        Else
            ' For a zip package this text is not an XML declaration, so it is replaced by
            ' ReadFromZip below.
            sPage0 = My.Computer.FileSystem.ReadAllText(sFileFrom)
            ' A file that lacks the XML declaration and does not end in .xml is treated as a zip
            ' package. A .xml file without the declaration goes straight to Analyze4XML, which
            ' returns 0 for it.
            If sPage0.StartsWith("<?xml version=") = False Then
                If sFileFrom.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) = False Then
                    If ReadFromZip() < 1 Then
                        Return 0
                    End If
                End If
            End If
            ' Runs on text that came straight from the file or from the zip package.
            If Analyze4XML() < 1 Then
                Return 0
            End If
        End If

        ' CompileHTML needs at least one dtFlight row, and every successful parser path leaves
        ' one.
        If CompileHTML() < 1 Then
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Returns -1 for an empty path or when no XML text was read, 0 when the file cannot be opened
    ''' as a zip archive, and 1 with sPage0 filled. iTypeVer is the flag that shows the archive
    ''' opened.
    ''' </summary>
    Private Function ReadFromZip() As Integer
        iTypeVer = 0
        If String.IsNullOrEmpty(sFileFrom) Then
            MsgBox("文件名为空", vbCritical)
            Return -1
        End If
        Dim oZip As ZipArchive
        Try
            ' OpenRead throws for a file that is not a zip archive. The exception is swallowed, so
            ' iTypeVer stays 0 and the format message follows.
            oZip = ZipFile.OpenRead(sFileFrom)
            iTypeVer = 1
        Catch ex As Exception
        End Try
        If iTypeVer = 0 Then
            MsgBox("文件格式不规范，无法正常读取" & vbCrLf & vbCrLf & sFileFrom, vbCritical)
            Return 0
        End If
        sPage0 = ""
        ' The first .xml or .XML entry whose text contains the air-ticket label ends the search.
        ' If none contains it, sPage0 is left holding the last XML entry read, for Analyze4XML to
        ' check by its label. Only these two exact-case extensions are read.
        For Each entry In oZip.Entries
            Dim sEName As String = entry.FullName
            If sEName.EndsWith(".xml") Then
                ' With detectEncoding True, the reader follows a byte-order mark when one exists
                ' and otherwise reads UTF-8.
                sPage0 = New System.IO.StreamReader(entry.Open, True).ReadToEnd
            ElseIf sEName.EndsWith(".XML") Then
                sPage0 = New System.IO.StreamReader(entry.Open, True).ReadToEnd
            End If
            If sPage0.Contains("<LabelName>航空运输客票") Then
                Exit For
            End If
            sEName = Nothing
        Next
        ' Each entry's text has been read fully before the archive is closed.
        oZip.Dispose()
        ' Empty only when the archive held no .xml or .XML entry, or those entries were empty.
        If String.IsNullOrEmpty(sPage0) Then
            MsgBox("并非有效的航空运输客票电子行程单: Error Type 1" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If
        Return 1
    End Function
    ''' <summary>
    ''' Returns 0 when the text is not XML or not an air-ticket invoice, when there is no ticket
    ''' node, or when no complete leg is found. Returns -1 when the label node is missing, and 1 on
    ''' success. On success it has filled the shared fields and dtFlight, and built the QR image.
    ''' </summary>
    Private Function Analyze4XML() As Integer
        If Not sPage0.StartsWith("<?xml") Then
            Return 0 ' Not xml file
        End If
        Dim xmlDoc1 As New System.Xml.XmlDocument()
        xmlDoc1.InnerXml = sPage0
        Dim iOK As Integer = 1
        ' The path is relative to the document, so the root element must be EInvoice.
        Dim myLabel As System.Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/Header/InherentLabel/GeneralOrSpecialVAT")

        Dim sType As String = ""
        Try
            ' When the label node is missing, myLabel is Nothing and the access throws. That gives
            ' iOK 0 and a return of -1.
            sType = myLabel.Item("LabelName").InnerText
        Catch ex As Exception
            iOK = 0
        End Try
        If iOK = 0 Then
            MsgBox("不是规范的航空运输客票电子行程单，无法查看", MsgBoxStyle.Information)
            Return -1
        End If
        If sType.Contains("航空运输客票") Then
            iVAT = 7
        Else
            MsgBox("不是规范的航空运输客票电子行程单，无法查看", MsgBoxStyle.Information)
            Return 0
        End If
        ' Becomes the title row of the HTML page.
        sInvType = "电子发票（" & sType & ")"
        iOK = 2
        Dim myTaxInfo As System.Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/TaxSupervisionInfo")
        sInvNo = myTaxInfo.Item("InvoiceNumber").InnerText
        sKPRQ = myTaxInfo.Item("IssueTime").InnerText
        ' Keeps only the date part. "2024-05-01 10:20:30" becomes "2024-05-01", and its dashes are
        ' later removed for the QR text and the checking text.
        If sKPRQ.Length > 10 Then
            sKPRQ = sKPRQ.Substring(0, 10)
        End If
        iOK = 3
        Dim myBuyer As System.Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/BuyerInformation")
        Try
            ' The buyer ID is optional and becomes empty when the node is absent.
            sTaxID = myBuyer.Item("BuyerIdNum").InnerText
        Catch ex As Exception
            sTaxID = ""
        End Try
        sBuyer = myBuyer.Item("BuyerName").InnerText
        ''==============
        Dim sSellerTaxID As String = ""
        Dim mySeller As System.Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/SellerInformation")
        Try
            sSellerTaxID = mySeller.Item("SellerIdNum").InnerText
            ' The label is set only when both the seller ID and name exist. Otherwise it keeps its
            ' designer text.
            LabelSeller.Text = "销售方名称：" & mySeller.Item("SellerName").InnerText & "  ( 税号: " & sSellerTaxID & " )"
        Catch ex As Exception

        End Try

        ' The region code is the third and fourth characters of the invoice number. When the first
        ' of them is above 6, the same two characters of the seller tax ID are used instead, if
        ' that ID is longer than 8. For example, an invoice number "24912..." gives "91"; 9 > 6,
        ' so seller ID "91310..." gives "31".
        sRegID = sInvNo.Substring(2, 2)
        If CInt(sRegID.Substring(0, 1)) > 6 Then
            If sSellerTaxID.Length > 8 Then
                sRegID = sSellerTaxID.Substring(2, 2)
            End If
        End If
        sBureau = myTaxInfo.Item("TaxBureauName").InnerText
        ' For some two-digit codes, a tax bureau name that contains the listed city turns the code
        ' into a four-digit one, such as "21" into "2102". CompileHTML uses sRegID to name the
        ' logo file.
        Select Case sRegID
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
        ''==============
        ' Format 4 amount
        Dim fTotalAmount As Double = 0.0, fTotalTax As Double = 0.0
        Dim myBasic As System.Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/BasicInformation")
        sAmt = myBasic.Item("TotalAmWithoutTax").InnerText
        ' A non-numeric amount leaves its number at 0. These numbers feed only the QR total, while
        ' the text values are displayed.
        If IsNumeric(sAmt) Then
            fTotalAmount = CDbl(sAmt)
        End If
        sTotTax = myBasic.Item("TotalTaxAm").InnerText
        If IsNumeric(sTotTax) Then
            fTotalTax = CDbl(sTotTax)
        End If
        ' This text is kept as it is for the page's total and for Button2's checking text.
        sTotal = myBasic.Item("TotalTax-includedAmount").InnerText
        sDrawer = myBasic.Item("Drawer").InnerText

        Dim myTaxRate As System.Xml.XmlNode
        ' The first item whose name contains 票价 supplies the tax rate. If none does, sTaxRate
        ' stays "", and CompileHTML then prints 9%.
        Dim myTaxRateList As System.Xml.XmlNodeList = xmlDoc1.SelectNodes("EInvoice/EInvoiceData/IssuItemInformation")
        For Each myTaxRate In myTaxRateList
            If myTaxRate.SelectSingleNode("ItemName").InnerText.Contains("票价") Then
                sTaxRate = myTaxRate.SelectSingleNode("TaxRate").InnerText
                Exit For
            End If
        Next

        Dim oTicket As Xml.XmlNode = xmlDoc1.SelectSingleNode("EInvoice/EInvoiceData/SpecificInformation/ItineraryReceiptOfE-TicketForAirTransportation")
        If oTicket Is Nothing Then
            Return 0 ' No Entity, can't be accepted
        ElseIf oTicket.HasChildNodes = False Then
            Return 0
        End If
        Try
            sPassenger = oTicket.SelectSingleNode("NameOfPassenger").InnerText
            Dim sIDNO As String = oTicket.SelectSingleNode("PassengerIdentificationNumber").InnerText
            ' An ID longer than 14 characters keeps its first 6 characters and everything from the
            ' 15th on, so "ABCDEFGHIJKLMNOPQR" becomes "ABCDEF********OPQR". A shorter ID is shown
            ' as its certificate type, a space, then the first character, "****" and the rest from
            ' the 6th character: "P12345678" becomes "P****5678".
            If sIDNO.Length > 14 Then
                sPassID = sIDNO.Substring(0, 6) & "********" & sIDNO.Substring(14)
            Else
                Dim sIDType As String = oTicket.SelectSingleNode("TypeOfPassengerCertificate").InnerText
                ' An ID of fewer than five characters throws here, and the fields below in this
                ' block are not read.
                sPassID = sIDType & " " & sIDNO.Substring(0, 1) & "****" & sIDNO.Substring(5)
            End If
            station0 = oTicket.SelectSingleNode("DepartureStation").InnerText
            station1 = oTicket.SelectSingleNode("FirstDestinationStation").InnerText
            sTicketNo = oTicket.SelectSingleNode("ETicketNumber").InnerText
            sInsurance = oTicket.SelectSingleNode("Insurance").InnerText
            sDomestic = oTicket.SelectSingleNode("MarkingOfDomesticOrInternational").InnerText
            sIssueStatus = oTicket.SelectSingleNode("IssuingStatus").InnerText
        Catch ex As Exception
        End Try
        ' Kept apart from the block above, so a failure there does not stop these amounts from
        ' being read. A missing amount node leaves that amount empty.
        Try
            ' The null-conditional returns Nothing for a missing node, and If turns that into "".
            surCharge = If(oTicket.SelectSingleNode("FuelSurcharge")?.InnerText, "")
            sFund = If(oTicket.SelectSingleNode("CivilAviationDevelopmentFund")?.InnerText, "")
            sFare = If(oTicket.SelectSingleNode("Fare")?.InnerText, "")
        Catch ex As Exception

        End Try
        Try
            ' Endorsements and the second destination are optional, so each is read in its own Try
            ' and left empty when missing.
            sComment = oTicket.SelectSingleNode("Endorsements").InnerText
        Catch ex As Exception
            sComment = ""
        End Try
        Try
            station2 = oTicket.SelectSingleNode("SecondDestinationStation").InnerText
        Catch ex As Exception
            station2 = ""
        End Try

        ' Each ItineraryDetailInformation node is one leg. A leg missing any of the seven required
        ' nodes is skipped by the empty Catch, and only ExpirationDate may be absent.
        Dim myFlightList As System.Xml.XmlNodeList = oTicket.SelectNodes("ItineraryDetailInformation")
        Dim sCarDate As String = "", sExpire As String = "", sAllowance As String = "20K"
        Dim iSN As Integer = 0
        For Each myFlight As Xml.XmlNode In myFlightList
            Try
                sExpire = myFlight.SelectSingleNode("ExpirationDate").InnerText
            Catch ex As Exception
                sExpire = ""
            End Try
            Dim sCarrier As String, sFlight As String, sClass As String, sDepTime As String, sBasis As String

            Try
                sCarrier = myFlight.SelectSingleNode("Carrier").InnerText
                sFlight = myFlight.SelectSingleNode("Flight").InnerText
                sClass = myFlight.SelectSingleNode("Class").InnerText
                sCarDate = myFlight.SelectSingleNode("CarrierDate").InnerText
                sDepTime = myFlight.SelectSingleNode("DepartureTime").InnerText
                sBasis = myFlight.SelectSingleNode("FareBasis").InnerText
                sAllowance = myFlight.SelectSingleNode("FreeBaggageAllowance").InnerText
                iSN = iSN + 1
                ' iSN grows only when a row is added, so leg numbers stay consecutive even when
                ' some legs are skipped.
                dtFlight.Rows.Add(New Object() {iSN, sCarrier, sFlight, sClass, sCarDate, sDepTime, sBasis, sExpire, sAllowance})
            Catch ex As Exception

            End Try
        Next
        ' The page prints the first leg, so a ticket without a complete leg is not shown.
        If dtFlight.Rows.Count < 1 Then
            MsgBox("不是规范的航空运输客票电子行程单，无法查看", MsgBoxStyle.Information)
            Return 0
        End If

        ' The amounts are summed and formatted to two decimals, and the date loses its dashes.
        ' Amount 1000 with tax 90 on 2024-05-01 gives "01,61,,<number>,1090.00,20240501,,10A1".
        sGraphCode = "01,61,," & sInvNo & "," & Format(fTotalAmount + fTotalTax, "0.00") & "," & sKPRQ.Replace("-", "") & ",,10A1"
        ' ZXing draws a 100 by 100 QR code with no margin, encoding the text as UTF-8.
        Dim myWriter As New ZXing.BarcodeWriter
        myWriter.Format = ZXing.BarcodeFormat.QR_CODE
        Dim cooption As ZXing.Common.EncodingOptions = myWriter.Options
        cooption.Height = 100
        cooption.Width = 100
        cooption.Margin = 0
        cooption.Hints.Add(ZXing.EncodeHintType.CHARACTER_SET, "UTF-8")
        Dim iTryQr As Short = 0
        Try
            ' If Write fails, iTryQr stays 0 and sQR64 stays empty.
            imgQR = myWriter.Write(sGraphCode)
            iTryQr = 1
        Catch ex As Exception

        End Try
        If iTryQr = 1 Then
            Dim mstream As New System.IO.MemoryStream()
            ' The image is copied to a Bitmap and saved as PNG in memory, so it can be embedded as
            ' base64 in the page.
            Dim bmap As New Bitmap(imgQR)
            bmap.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            Dim arImage() As Byte = mstream.ToArray()
            sQR64 = Convert.ToBase64String(arImage)
        End If

        Me.Text = "bravaLix电子发票阅读器（XML格式）"
        Return 1
    End Function
    ''' <summary>
    ''' Reads an OFD package, which is a zip archive. It takes images by aspect ratio, the Page_0
    ''' text objects and the Form_0 field map, joins text to field names through equal Boundary
    ''' strings, and then reads each invoice field by name. Returns -1 or 0 on failure and 1 on
    ''' success.
    ''' </summary>
    Private Function AnalyzeFile4OFD() As Integer
        iTypeVer = 0
        If String.IsNullOrEmpty(sFileFrom) Then
            MsgBox("OFD文件名为空", vbCritical)
            Return -1
        End If
        Dim oZip As ZipArchive
        Try
            ' A file that cannot be opened as zip leaves iTypeVer at 0 and is rejected.
            oZip = ZipFile.OpenRead(sFileFrom)
            iTypeVer = 1
        Catch ex As Exception
        End Try
        If iTypeVer = 0 Then
            MsgBox("OFD文件格式不规范或者有变化，无法打开文件", vbCritical)
            Return 0
        End If
        Dim iCounter As Integer = 0
        ' A package with one entry cannot hold page, form and images, so the loop is skipped.
        ' sPage0 then stays empty and the method returns -1.
        If oZip.Entries.Count = 1 Then
            GoTo FOut
        End If

        For Each entry In oZip.Entries
            Dim sEName As String = entry.FullName
            If sEName.EndsWith(".png") Then
                Dim img1 As Image = New Bitmap(Image.FromStream(entry.Open))
                ' The ratio sorts PNGs by width over height. 300x200 gives 1.5, which is kept as
                ' the stamp; 200x200 gives 1.0, which is kept as the QR image and counted. Other
                ' shapes are ignored.
                Dim fScale As Double = img1.Width / img1.Height
                If fScale > 1.3 And fScale < 1.7 Then
                    imgStamp = img1
                ElseIf fScale > 0.9 And fScale < 1.1 Then
                    imgQR = img1
                    iWithQR = 1
                    iCounter += 1
                End If
                ' iCounter counts QR images, a page holding the ticket label and a form holding
                ' DataRef. The scan stops early once the count passes 2.
                If iCounter > 2 Then GoTo FOut
            ElseIf sEName.EndsWith("/Content.xml") Then
                ' Only the first page's content is used. Content.xml files of other pages jump to
                ' NextFile.
                If sEName.Contains("Pages/Page_0/") = False Then GoTo NextFile
                sPage0 = New System.IO.StreamReader(entry.Open, True).ReadToEnd
                ' sPage0 keeps the page text even when the label is absent, and the TextObject
                ' checks below decide whether it is usable.
                If sPage0.Contains("航空运输电子客票") Then
                    iCounter += 1
                End If
                If iCounter > 2 Then GoTo FOut
            ElseIf sEName.EndsWith("/Form.xml") AndAlso sEName.Contains("Forms/Form_0/") Then
                sPageForm = New System.IO.StreamReader(entry.Open, True).ReadToEnd
                If sPageForm.Contains("DataRef=") Then
                    iCounter += 1
                End If
                If iCounter > 2 Then GoTo FOut

            End If
NextFile:
            sEName = Nothing
        Next
FOut:
        oZip.Dispose()
        If String.IsNullOrEmpty(sPage0) Then
            MsgBox("并非有效的航空运输电子客票文件: Error Type 1" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        Else
            ' iTypeVer becomes 2 only when exactly two of the counted items were found. Otherwise
            ' it stays 1 from the open.
            If iCounter = 2 Then
                iTypeVer = 2
            End If
        End If
        sTaxID = "" ' reset to null

        Dim xmlDocPage As New Xml.XmlDocument()
        xmlDocPage.InnerXml = sPage0
        ' The namespace manager binds the prefix "ofd" to the OFD namespace. Without it, the XPath
        ' would not match the namespaced elements.
        Dim nMgr1 As Xml.XmlNamespaceManager = New Xml.XmlNamespaceManager(xmlDocPage.NameTable)
        Dim nMgrn As String = "http://www.ofdspec.org/2016"
        nMgr1.AddNamespace("ofd", nMgrn)
        iCounter = 0
        ' 逐个读取发票信息
        Dim myINs As Xml.XmlNodeList = xmlDocPage.SelectNodes("ofd:Page/ofd:Content/ofd:Layer/ofd:TextObject", nMgr1)
        ' Fewer than 10 text objects is taken as a malformed page.
        If myINs Is Nothing Then
            MsgBox("文件格式不符规范，Content页面没有发现TextObject。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        ElseIf myINs.Count < 10 Then
            MsgBox("文件格式不符规范，TextObject过少。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If

        ''' ============================================
        ''' 遍历所有 myIN in myINs, 将 ID、文本、Boundary、X 填入 dtEntry
        dtEntry = MakeMyTable("eInv", -1, "FldName,ID1,ShowText,Boundary,InnerX", "@#@@.", False, True, ",")
        Dim iCount As Integer = 0, iID As Integer = 0
        Dim sBoundary As String = "", sShowText As String = "", sField As String = ""
        Dim sX As String = ""
        For Each myIN As Xml.XmlNode In myINs

            Try
                ' A missing ID, Boundary, TextCode or X throws, and iID 0 then marks the object as
                ' skipped. The other variables may keep the previous object's values, but they are
                ' not used for it.
                iID = CInt(myIN.Attributes("ID").Value)
                Dim myTextCode As Xml.XmlNode = myIN.SelectSingleNode("ofd:TextCode", nMgr1)
                sShowText = myTextCode.InnerText
                sBoundary = myIN.Attributes("Boundary").Value.Trim
                sX = myTextCode.Attributes("X").Value.Trim
            Catch ex As Exception
                iID = 0
            End Try
            ' Objects with no ID, with empty text, or with captions ending in 标识： or 状态： are not
            ' stored.
            If iID = 0 Then GoTo NextIN
            If sShowText.Length < 1 Then GoTo NextIN
            If sShowText.EndsWith("标识：") Then GoTo NextIN
            If sShowText.EndsWith("状态：") Then GoTo NextIN
            If sShowText.EndsWith("：") Then ' Within the area of Buyer and Seller
            End If

            Dim fInnerX As Double
            Try
                ' X is kept as a number so that pieces of one field can be sorted left to right.
                ' Non-numeric text becomes 0.
                fInnerX = CDbl(sX)

            Catch ex As Exception
                fInnerX = 0
            End Try

            iCount += 1
            dtEntry.Rows.Add(New Object() {iCount, "", iID, sShowText, sBoundary, fInnerX})
NextIN:
        Next
        dtEntry.AcceptChanges()

        ''' 遍历所有 myIn in myINs END
        iCount = dtEntry.Rows.Count
        ' Returns 0 with no message when fewer than 5 text entries were kept.
        If iCount < 5 Then
            Return 0 ' No Entity
        End If
        ''' ============================================

        Dim xmlDocForm As New Xml.XmlDocument()
        ' Without a form the document stays empty, and the FormObject check below rejects it.
        If Not String.IsNullOrEmpty(sPageForm) Then xmlDocForm.InnerXml = sPageForm
        nMgr1 = New Xml.XmlNamespaceManager(xmlDocForm.NameTable)
        nMgrn = "http://www.ofdspec.org/2016"
        nMgr1.AddNamespace("ofd", nMgrn)
        iCounter = 0
        ' Each FormObject pairs a Boundary with a DataRef. The field name is the text after the
        ' last "/fp:", so "…/fp:InvoiceNo" names every entry with exactly that Boundary string
        ' "InvoiceNo".
        Dim myForms As Xml.XmlNodeList = xmlDocForm.SelectNodes("ofd:Form/ofd:FormObject", nMgr1)
        If myForms Is Nothing Then
            MsgBox("文件格式不符规范，Form页面没有发现FormObject。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        ElseIf myForms.Count < 10 Then
            MsgBox("文件格式不符规范，FormObject过少。请反馈此错误" & vbCrLf & sFileFrom, vbCritical)
            Return -1
        End If
        Dim dvForm As DataView = dtEntry.DefaultView
        For Each myForm As Xml.XmlNode In myForms
            Try
                sBoundary = myForm.Attributes("Boundary").Value.Trim
                sField = myForm.Attributes("DataRef").Value.Trim
                Dim iPos As Integer = sField.LastIndexOf("/fp:")
                ' A DataRef without "/fp:", or with it at the very start, names nothing.
                If iPos > 0 Then
                    dvForm.RowFilter = "Boundary='" & sBoundary & "'"
                    iCount = dvForm.Count
                    If iCount = 1 Then
                        ' Item(1) is the FldName column. Every entry sharing the Boundary gets the
                        ' same name.
                        dvForm.Item(0).Item(1) = sField.Substring(iPos + 4)
                    ElseIf iCount > 1 Then
                        For [iF] As Integer = 0 To iCount - 1
                            dvForm.Item([iF]).Item(1) = sField.Substring(iPos + 4)
                        Next
                    End If
                End If
                iCounter = 1
            Catch ex As Exception
                iCounter = 0
            End Try
        Next

        sInvNo = ""
        sRegID = ""
        ' Each field is read by filtering on FldName and taking the ShowText (Item 3) of the first
        ' match. A missing field keeps its earlier value.
        dvForm.RowFilter = "FldName='InvoiceNo'"
        If dvForm.Count > 0 Then
            sInvNo = dvForm.Item(0).Item(3)
        End If
        ' Without an invoice number of at least 10 characters, the file is rejected and returns 0.
        If sInvNo.Length < 10 Then
            MsgBox("不是规范的电子客票文件，未能获取发票号码", MsgBoxStyle.Critical)
            Return 0
        End If

        ' Unlike Analyze4XML, there is no seller-ID fallback or bureau adjustment here.
        sRegID = sInvNo.Substring(2, 2)
        sInvType = "电子发票（航空运输电子客票行程单）"
        dvForm.RowFilter = "FldName='Identifying'"
        If dvForm.Count > 0 Then
            sDomestic = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Invoicingstatus'"
        If dvForm.Count > 0 Then
            sIssueStatus = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='NameOfPassenger'"
        If dvForm.Count > 0 Then
            sPassenger = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='PassengerIdentificationNumber'"
        If dvForm.Count > 0 Then
            sPassID = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Endorsements'"
        If dvForm.Count > 0 Then
            sComment = dvForm.Item(0).Item(3)
        End If
        ' A station name can be split over several text objects. Sorting by InnerX and joining
        ' them puts the pieces back in order, so "AB" at X 10 and "CD" at X 40 give "ABCD".
        dvForm.RowFilter = "FldName='Departure'"
        dvForm.Sort = "InnerX"
        iCount = dvForm.Count
        If iCount > 0 Then
            station0 = dvForm.Item(0).Item(3)
            For iPos As Integer = 1 To iCount - 1
                station0 &= dvForm.Item(iPos).Item(3)
            Next
        End If

        dvForm.RowFilter = "FldName='FirstDestination'"
        dvForm.Sort = "InnerX"
        iCount = dvForm.Count
        If iCount > 0 Then
            station1 = dvForm.Item(0).Item(3)
            For iPos As Integer = 1 To iCount - 1
                station1 &= dvForm.Item(iPos).Item(3)
            Next
        End If

        dvForm.RowFilter = "FldName='SecondDestination'"
        dvForm.Sort = "InnerX"
        iCount = dvForm.Count
        If iCount > 0 Then
            station2 = dvForm.Item(0).Item(3)
            For iPos As Integer = 1 To iCount - 1
                station2 &= dvForm.Item(iPos).Item(3)
            Next
        Else
            station2 = ""
        End If

        dvForm.RowFilter = "FldName='Fare'"
        If dvForm.Count > 0 Then
            sFare = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Fuelsurcharge'"
        If dvForm.Count > 0 Then
            surCharge = dvForm.Item(0).Item(3)
        End If
        ' The rate text may already contain "%". CompileHTML formats either form.
        dvForm.RowFilter = "FldName='Valueaddedtax'"
        If dvForm.Count > 0 Then
            sTaxRate = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Valueaddedtaxamount'"
        If dvForm.Count > 0 Then
            sTotTax = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='CivilAviationDevelopmentFund'"
        If dvForm.Count > 0 Then
            sFund = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Other'"
        If dvForm.Count > 0 Then
            sOther = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Amountto'"
        If dvForm.Count > 0 Then
            sTotal = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='E-TicketNO'"
        If dvForm.Count > 0 Then
            sTicketNo = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Insurance'"
        If dvForm.Count > 0 Then
            sInsurance = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Issuedby'"
        If dvForm.Count > 0 Then
            sDrawer = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='Fillinthedateofissuance'"
        If dvForm.Count > 0 Then
            sKPRQ = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='BuyerName'"
        If dvForm.Count > 0 Then
            sBuyer = dvForm.Item(0).Item(3)
        End If
        dvForm.RowFilter = "FldName='BuyerTaxID'"
        If dvForm.Count > 0 Then
            sTaxID = dvForm.Item(0).Item(3)
        End If
        '  Deal with Freight information
        Dim dtFlight2 As DataTable = MakeMyTable("Info2", -1, "Name2,ShowText,Boundary", "@@@@", False, True, ",")
        Dim sCar As String = "", sFlight As String = "", sClass As String = "", sCarDate As String = "", sDepTime As String = "",
            sBasis As String = "", sExpire As String = "", sAllowance As String = "20K"

        dvForm.RowFilter = "FldName='Carrier'"
        iCount = dvForm.Count
        Dim iCarriers As Integer = iCount
        ' With one Carrier entry, each field's first value goes into a local variable for a single
        ' leg. With more, every entry of every field is staged. With none, iCarriers is 0, so the
        ' staging path runs on an empty table and GetSortedFlights adds a leg that holds only its
        ' number.
        Select Case iCarriers
            Case 1
                sCar = dvForm.Item(0)(3)
            Case Is > 1
                For i As Integer = 0 To iCount - 1
                    Dim row2 As DataRowView = dvForm.Item(i)
                    dtFlight2.Rows.Add(New Object() {row2(0), "Carrier", row2(3), row2(4)})
                    row2 = Nothing
                Next i
        End Select

        dvForm.RowFilter = "FldName='Flight'"
        iCount = dvForm.Count
        ' The branch depends on the number of carriers, not on how many entries this field has, so
        ' every field follows the same path.
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "Flight", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sFlight = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='Class'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "Class", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sClass = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='Date'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "CarDate", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sCarDate = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='Time'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "DepTime", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sDepTime = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='FareBasis'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "Basis", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sBasis = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='NotValidAfter'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "ExpDate", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sExpire = dvForm.Item(0)(3)
        End If

        dvForm.RowFilter = "FldName='Allow'"
        iCount = dvForm.Count
        If iCarriers > 1 Then
            For i As Integer = 0 To iCount - 1
                Dim row2 As DataRowView = dvForm.Item(i)
                dtFlight2.Rows.Add(New Object() {row2(0), "Allowance", row2(3), row2(4)})
                row2 = Nothing
            Next i
        ElseIf iCount > 0 Then
            sAllowance = dvForm.Item(0)(3)
        End If
        ' A single leg is built from the local values. Fields that were not found keep their
        ' defaults, such as "" or "20K" for the allowance.
        If iCarriers = 1 Then
            dtFlight.Rows.Add(New Object() {1, sCar, sFlight, sClass, sCarDate, sDepTime, sBasis, sExpire, sAllowance})
        Else
            dtFlight2.AcceptChanges()
            ' GetSortedFlights adds the legs straight to dtFlight.
            If GetSortedFlights(dtFlight2) < 1 Then
                Return 0
            End If
        End If
        dtFlight.AcceptChanges()
        ' The QR image comes from the package as it is. It is re-encoded as PNG base64 for the
        ' page.
        If iWithQR > 0 Then
            Dim mstream As New System.IO.MemoryStream()
            Dim bmap As New Bitmap(imgQR)
            bmap.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            Dim arImage() As Byte = mstream.ToArray()
            sQR64 = Convert.ToBase64String(arImage)
        End If
        Me.Text = "bravaLix电子发票阅读器（ofd版式文件）"
        Return 1
    End Function

    ''' <summary>
    ''' Splits the staged entries into at most two legs by the vertical position in each entry's
    ''' Boundary. The rows it adds go straight into dtFlight. Always returns 1.
    ''' </summary>
    Private Function GetSortedFlights(ByRef dt2 As DataTable) As Short
        ' PosY holds each entry's rounded y coordinate, and the DataView filters below select on
        ' it.
        Append1Column(dt2, "PosY", "#", "")
        dt2.AcceptChanges()
        Dim iPos1 As Integer, iPos2 As Integer, sBoundary As String = "", sPosY As String, iPosY As Integer
        Dim iMinY As Integer = 0, iMaxY As Integer = 0
        For iRow As Integer = 0 To dt2.Rows.Count - 1
            Dim row2 As DataRow = dt2.Rows(iRow)
            sBoundary = row2("Boundary")
            ' A Boundary is read as space-separated numbers, and the second one is taken as y. For
            ' "12.5 88 30 5", iPos1 is 4 and iPos2 is 7, so sPosY is "88".
            iPos1 = sBoundary.IndexOf(" ")
            If iPos1 < 1 Then
                GoTo NextIT2
            End If
            iPos2 = sBoundary.IndexOf(" ", iPos1 + 2)
            If iPos2 < 1 Then GoTo NextIT2
            sPosY = sBoundary.Substring(iPos1 + 1, iPos2 - iPos1 - 1)
            Try
                ' CInt rounds a decimal y, so "88.4" becomes 88. Text that is not a number gives
                ' 0.
                iPosY = CInt(sPosY.Trim)
            Catch ex As Exception
                iPosY = 0
            End Try
            row2("PosY") = iPosY
            ' Only y values above 30 count toward the minimum and maximum. iMaxY = 0 marks that no
            ' position has been seen yet.
            If iPosY > 30 Then
                If iMaxY = 0 Then
                    iMinY = iPosY
                    iMaxY = iPosY
                Else
                    If iPosY < iMinY Then
                        iMinY = iPosY
                    End If
                    If iPosY > iMaxY Then
                        iMaxY = iPosY
                    End If
                End If
            End If
NextIT2:
        Next

        Dim dv_Flights As DataView = dt2.DefaultView
        ' Leg 1 is every entry whose rounded y equals the smallest position exactly.
        dv_Flights.RowFilter = "PosY=" & iMinY.ToString
        Dim iCnt As Integer = dv_Flights.Count
        Dim row1 As DataRow = dtFlight.NewRow
        row1(0) = 1
        Dim sField As String
        For jP As Integer = 0 To iCnt - 1
            sField = dv_Flights.Item(jP).Item(1)
            ' Item(1) is the dtFlight column name and Item(2) the text. Each Name2 value written
            ' during staging matches one of dtFlight's column names.
            row1(sField) = dv_Flights.Item(jP).Item(2)
        Next
        dtFlight.Rows.Add(row1)
        ' A second leg is added only when the lowest line is more than 5 units below the top one
        ' and has more than three entries. Lines between them are not used.
        If iMaxY > (iMinY + 5) Then
            dv_Flights.RowFilter = "PosY=" & iMaxY.ToString
            iCnt = dv_Flights.Count
            If iCnt > 3 Then
                Dim row2 As DataRow = dtFlight.NewRow
                row2(0) = 2

                For jP As Integer = 0 To iCnt - 1
                    sField = dv_Flights.Item(jP).Item(1)
                    row2(sField) = dv_Flights.Item(jP).Item(2)
                Next
                dtFlight.Rows.Add(row2)

            End If
        End If
        dtFlight.AcceptChanges()
        Return 1
    End Function

    ''' <summary>
    ''' Builds the whole itinerary page as HTML with inline CSS. It has a header with logo, title,
    ''' QR code, status and number, then the passenger and leg table, the amounts, and the buyer
    ''' block. It loads the page into the browser and returns 1, or in clipboard mode copies it and
    ''' returns 0.
    ''' </summary>
    Private Function CompileHTML() As Short
        ' Font size in pixels for the ftext spans that hold field values.
        Dim iSizeF As Integer = 16


        Dim shtm2 As New StringBuilder
        ' The page title is the file path, or the invoice number when there is no path.
        If String.IsNullOrEmpty(sFileFrom) Then
            shtm2.Append("<html><head><title>" & "电子发票 航空运输" & HtmlText(sInvNo) & "</title>")
        Else
            shtm2.Append("<html><head><title>" & HtmlText(sFileFrom) & "</title>")
        End If
        shtm2.AppendLine()
        shtm2.Append("<style type=""text/css""" & ">")
        shtm2.AppendLine()
        shtm2.Append("p {color:#800000;}")
        shtm2.AppendLine()
        shtm2.Append("p.right {color:#800000;text-align:right;}")
        shtm2.AppendLine()
        shtm2.Append("span.ftext {color:#3B3131;font-size:" & iSizeF.ToString & "px;}")
        shtm2.AppendLine()
        shtm2.Append("table.sys {margin: 0 auto;border: 2px solid #3B3131;border-collapse: collapse;border-style:solid none; }")
        shtm2.AppendLine()
        shtm2.Append("table.content {margin: 0 auto;border: 2px solid #3B3131;border-collapse: collapse;border-style:none solid none solid;}")
        shtm2.AppendLine()
        shtm2.Append("table.bottom {margin: 0 auto;border: 2px solid #3B3131;border-collapse: collapse; }")
        shtm2.AppendLine()
        shtm2.Append("table td.title {color:#9C4A09;font-size:24px;text-align:center;vertical-align: middle;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sysolid {color:#9C4A09;border: 2px solid #3B3131;vertical-align: top;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sysolid1 {color:#9C4A09;border: 2px #3B3131;border-style: none solid none none;vertical-align: top;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sysolid3 {color:#9C4A09;border: 2px #3B3131;border-style: solid solid solid none;vertical-align: top;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sys0 {color:#9C4A09;border: none;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sys1 {color:#9C4A09;font-size:14px;border: 2px #3B3131;border-style: none solid none none;vertical-align: middle;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sys2 {color:#9C4A09;border: 2px #3B3131;border-style: solid none;}")
        shtm2.AppendLine()
        shtm2.Append("table td.sys3 {color:#9C4A09;border: 2px #3B3131;border-style: solid none solid solid;}")
        shtm2.AppendLine()
        shtm2.Append("table td.top0 {color:#9C4A09;vertical-align: top;}")
        shtm2.AppendLine()
        shtm2.Append("table td.smiddle {color:#9C4A09;font-size:14px;text-align:center;border: 2px #3B3131;border-style: none solid solid none;}")
        shtm2.AppendLine()
        shtm2.Append("table td.fright {text-align:right;}")
        shtm2.AppendLine()
        shtm2.Append("table td.fmiddle {color:#3B3131;font-size:14px;text-align:center;border: 2px #3B3131;border-style: none solid none none;vertical-align: middle;}")
        shtm2.AppendLine()
        shtm2.Append("table td.fdate {color:#3B3131;font-size:12px;text-align:center;border: 2px #3B3131;border-style: none solid none none;vertical-align: middle;}")
        shtm2.AppendLine()
        shtm2.Append("table td.fblank1 {color:#3B3131;border: 2px #3B3131;border-style: none solid none none;}")
        shtm2.Append("table td.fill {color:#3B3131;border: none;}")
        shtm2.Append("table td.number {color:#3B3131;font-size:16px;text-align:right;border: 2px #3B3131;border-style: none solid none none;}")
        shtm2.AppendLine()
        shtm2.Append("table td.num0 {color:#3B3131;font-size:16px;text-align:right;border-style: none;}")
        shtm2.AppendLine()
        shtm2.Append("</style></head>")
        shtm2.AppendLine()
        shtm2.Append("<body>")
        shtm2.AppendLine()
        ' Clipboard output gets a taller header and different logo offsets from the on-screen
        ' page.
        If iConvert2html = 2 Then
            shtm2.Append("<div style=""width:1000px; height: 166px;"">")
        Else
            shtm2.Append("<div style=""width:1000px; height: 150px;"">")
        End If
        shtm2.AppendLine()
        shtm2.Append("<table border=""0""")
        shtm2.Append(" cellpadding=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" style=""width:1000px;""")
        shtm2.Append(">")
        shtm2.AppendLine()
        ' ===   logo pic
        Dim sPic As String = sPath4PNG & "\" & sRegID & ".png"
        If Not My.Computer.FileSystem.FileExists(sPic) Then
            Try
                My.Computer.Network.DownloadFile("https://invoice-logos.example/" & sRegID & ".png", sPic)
                Thread.Sleep(300)
            Catch ex As Exception
            End Try
        End If
        If My.Computer.FileSystem.FileExists(sPic) = True Then
            Dim mstream As New System.IO.MemoryStream()
            ' The file is loaded, re-saved to memory and disposed, so the cached file is not held
            ' open while the form is shown.
            Dim bmap As New Bitmap(sPic)
            bmap.Save(mstream, System.Drawing.Imaging.ImageFormat.Png)
            bmap.Dispose()
            Dim sLogo64 As String = Convert.ToBase64String(mstream.ToArray)

            If iConvert2html = 2 Then
                shtm2.Append("<tr height=""20"">")
            Else
                shtm2.Append("<tr height=""2"">")
            End If
            shtm2.Append("<td>&nbsp;</td><td colspan=""3"">")
            ' The logo is placed absolutely, at left 430 and top 6 on screen, or left 30 and top 0
            ' for clipboard output.
            Dim iMove1 As Integer = 430, iMove2 As Integer = 6
            If iConvert2html = 2 Then
                iMove1 = 30
                iMove2 = 0
            End If
            shtm2.Append("<image src=""data:image/png;base64," & sLogo64 & """ style=""position:absolute;top:" & iMove2.ToString & "px;left:" & iMove1.ToString & "px;"" width=""136"">")
            shtm2.AppendLine()
            shtm2.Append("</td></tr>")
        End If
        shtm2.Append("<tr height=""52"">")
        shtm2.Append("<td colspan=""4""")
        shtm2.Append(" class=""title""")
        shtm2.Append(">" & HtmlText(sInvType))
        shtm2.Append("</td></tr>")
        shtm2.AppendLine()
        ' == line 2-9
        shtm2.Append("<tr height=""90""" & "><td class=""top0""")
        shtm2.Append(" width=""40%""")
        shtm2.Append(">&nbsp;国内国际标识：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sDomestic) & "</span></td>")
        shtm2.Append("<td width=""23%"">")
        shtm2.Append("</td>")
        shtm2.AppendLine()
        shtm2.AppendLine()
        shtm2.Append("<td width=""10%""")
        shtm2.Append("><image width=""90""")
        shtm2.Append(" height=""90""")
        ' When sQR64 is empty, the data URI carries no image data.
        shtm2.Append(" src=""data:image/png;base64," & sQR64 & """")
        shtm2.Append(" vertical-align: top;></td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys0""")
        shtm2.Append(" width=""27%"">")
        shtm2.Append("<table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""1""")
        shtm2.Append(">")
        shtm2.AppendLine()

        shtm2.Append("<tr height=""30""" & "><td class=""top0""")
        shtm2.Append(">开票状态：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sIssueStatus) & "</span></td></tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""30""" & "><td>&nbsp;</td></tr>")
        shtm2.Append("<tr height=""30""" & "><td class=""sys0""")
        shtm2.Append(">发票号码：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sInvNo) & "</span></td></tr>")
        shtm2.AppendLine()

        shtm2.Append("</table>")
        shtm2.AppendLine()
        shtm2.Append("</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr></table></div>")
        shtm2.AppendLine()
        shtm2.Append("<p></p>")
        shtm2.AppendLine()
        shtm2.Append("<div style=""width: 1000px; height: 400px;""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<table class=""content""")
        shtm2.Append(" style=""width:1000px""")
        shtm2.Append(" border=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""0""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""60""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""6""")
        shtm2.Append(" class=""sysolid3""" & ">")
        shtm2.AppendLine()
        ' Line 12 旅客姓名
        shtm2.Append("<table style=""width:100%""")
        shtm2.Append(" border=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""0""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""30""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys1""")
        shtm2.Append(" width=""208px;""")
        shtm2.Append(">&nbsp;旅客姓名</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys0""" & ">&nbsp;有效身份证件号码</td></tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""30""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fblank1""" & ">&nbsp;" & HtmlText(sPassenger) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fill""" & ">&nbsp;" & HtmlText(sPassID) & "</td></tr>")
        shtm2.AppendLine()
        shtm2.Append("</table></td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""4""" & " class=""sys2""" & ">")
        shtm2.AppendLine()
        ' Line 3
        shtm2.Append("<table style=""width:100%""")
        shtm2.Append(" border=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""1""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""30""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys0""" & ">&nbsp;签注</td></tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""30""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fill""" & ">&nbsp;" & HtmlText(sComment) & "</td></tr>")
        shtm2.AppendLine()
        shtm2.Append("</table></td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        ' Line 4, 5,6
        shtm2.Append("<tr height=""45""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""181px;""> </td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""71px""")
        shtm2.Append(">承运人</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""82px""")
        shtm2.Append(">航班号</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""66px""")
        shtm2.Append("> 座位等级</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""86px""")
        shtm2.Append(">日期</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""78px""")
        shtm2.Append(">时间</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""227px""")
        shtm2.Append(">客票级别/客票类别 </td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""69px""")
        shtm2.Append(">生效日期</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""70px""")
        shtm2.Append(">截止日期</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""smiddle""")
        shtm2.Append(" width=""70px""")
        shtm2.Append(">免费行李</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys1""" & ">自：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(station0) & "</span></td>")
        shtm2.AppendLine()
        Dim dv_Flights As DataView = dtFlight.DefaultView
        ' The sort compares text, so legs come out in date order only when all legs use the same
        ' date and time format.
        dv_Flights.Sort = "CarDate,DepTime"
        ' Both parsers leave at least one dtFlight row before this runs, so Item(0) exists.
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("Carrier")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("Flight")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("Class")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fdate""" & ">" & HtmlText(dv_Flights.Item(0)("CarDate")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("DepTime")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("Basis")) & "</td>")
        shtm2.AppendLine()
        ' The validity-start column is always left blank, and ExpDate fills the column after it.
        shtm2.Append("<td class=""fmiddle""" & "> </td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""")
        ' ExpDate is DBNull when a staged leg had no NotValidAfter entry, and "" when an XML leg
        ' lacked ExpirationDate. Both give an empty cell.
        If IsDBNull(dv_Flights.Item(0)("ExpDate")) Then
            shtm2.Append("></td>")
        Else
            If String.IsNullOrEmpty(dv_Flights.Item(0)("ExpDate")) Then
                shtm2.Append("></td>")
            Else
                shtm2.Append(">" & HtmlText(dv_Flights.Item(0)("ExpDate")) & "</td>")
            End If
        End If

        shtm2.AppendLine()
        shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(0)("Allowance")) & "</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td class=""sys1""")
        shtm2.Append(">至：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(station1) & "</span></td>")
        shtm2.AppendLine()
        ' The second leg is printed on the first destination's row. Without it, that row gets nine
        ' empty cells to keep the grid aligned.
        If dtFlight.Rows.Count > 1 Then
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("Carrier")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("Flight")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("Class")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fdate""" & ">" & HtmlText(dv_Flights.Item(1)("CarDate")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("DepTime")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("Basis")) & "</td>")
            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & "> </td>")
            shtm2.AppendLine()

            shtm2.Append("<td class=""fmiddle""")
            If IsDBNull(dv_Flights.Item(1)("ExpDate")) Then
                shtm2.Append("></td>")
            Else
                If String.IsNullOrEmpty(dv_Flights.Item(1)("ExpDate")) Then
                    shtm2.Append("></td>")
                Else
                    shtm2.Append(">" & HtmlText(dv_Flights.Item(1)("ExpDate")) & "</td>")
                End If
            End If

            shtm2.AppendLine()
            shtm2.Append("<td class=""fmiddle""" & ">" & HtmlText(dv_Flights.Item(1)("Allowance")) & "</td>")
            shtm2.AppendLine()
        Else
            For iCell As Integer = 1 To 9
                shtm2.Append("<td class=""fblank1""></td>")
                shtm2.AppendLine()
            Next
        End If
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td class=""sys1""")
        ' The second destination is printed only when its text is longer than one character.
        If station2.Length > 1 Then
            shtm2.Append(">至：<span class=""ftext""")
            shtm2.Append(">" & HtmlText(station2) & "</span></td>")
        Else
            shtm2.Append(">至：</td>")
        End If
        shtm2.AppendLine()
        ' The rows for further destinations always stay empty.
        For iCell As Integer = 1 To 9
            shtm2.Append("<td class=""fblank1""></td>")
            shtm2.AppendLine()
        Next

        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td class=""sys1""")
        shtm2.Append(">至：</td>")
        shtm2.AppendLine()
        For iCell As Integer = 1 To 9
            shtm2.Append("<td class=""fblank1""></td>")
            shtm2.AppendLine()
        Next
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td class=""sys1""")
        shtm2.Append(">至：</td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""7""" & " class=""sys2""" & ">")
        shtm2.AppendLine()
        ' Line 3
        shtm2.Append("<table style=""width:100%""")
        shtm2.Append(" border=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""1""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""26""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sysolid1""")
        shtm2.Append(" width=""122px;""")
        shtm2.Append(">票价</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sysolid1""")
        shtm2.Append(" width=""120px""")
        shtm2.Append(">燃油附加费</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sysolid1""")
        shtm2.Append(" width=""88px""")
        shtm2.Append(">增值税税率</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sysolid1""")
        shtm2.Append(" width=""120px""")
        shtm2.Append(">增值税税额</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sysolid1""")
        shtm2.Append(" width=""120px""")
        shtm2.Append(">民航发展基金</td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""top0""" & ">其他税费</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""26""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td class=""number""")
        ' Each amount gets a "CNY " prefix unless it already has one. An empty amount shows as
        ' "CNY ".
        If sFare.StartsWith("CNY") = True Then
            shtm2.Append(">" & HtmlText(sFare) & "</td>")
        Else
            shtm2.Append(">CNY " & HtmlText(sFare) & "</td>")
        End If
        shtm2.AppendLine()
        shtm2.Append("<td class=""number""")
        If surCharge.StartsWith("CNY") = True Then
            shtm2.Append(">" & HtmlText(surCharge) & "</td>")
        Else
            shtm2.Append(">CNY " & HtmlText(surCharge) & "</td>")
        End If
        shtm2.AppendLine()
        shtm2.Append("<td class=""number""")
        Dim iRate As Integer
        ' A rate with "%" is printed as it is. "0.06" is multiplied by 100 to give 6 and prints as
        ' "6%". Anything else, including "", prints as 9%.
        If sTaxRate.Contains("%") Then
            shtm2.Append(">" & HtmlText(sTaxRate) & "</td>")
        ElseIf sTaxRate.StartsWith("0.") Then
            iRate = sTaxRate * 100
            shtm2.Append(">" & iRate.ToString & "%</td>")
        Else
            shtm2.Append(">9%</td>")
        End If
        shtm2.AppendLine()
        shtm2.Append("<td class=""number""")
        If sTotTax.StartsWith("CNY") = True Then
            shtm2.Append(">" & HtmlText(sTotTax) & "</td>")
        Else
            shtm2.Append(">CNY " & HtmlText(sTotTax) & "</td>")
        End If
        shtm2.AppendLine()
        shtm2.Append("<td class=""number""")
        If sFund.StartsWith("CNY") = True Then
            shtm2.Append(">" & HtmlText(sFund) & "</td>")
        Else
            shtm2.Append(">CNY " & HtmlText(sFund) & "</td>")
        End If
        shtm2.AppendLine()
        ' The other-taxes cell is always left blank.
        shtm2.Append("<td class=""num0""" & ">&nbsp;</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("</table>")
        shtm2.AppendLine()
        shtm2.Append("</td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""2""" & " class=""sys3""" & ">")
        shtm2.AppendLine()
        ' Line 3
        shtm2.Append("<table style=""width:100%""")
        shtm2.Append(" border=""0""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""1""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""26""" & "><td class=""top0""")
        shtm2.Append(">&nbsp;合计</td></tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""26""" & "><td class=""num0""")
        If sTotal.StartsWith("CNY") = True Then
            shtm2.Append(">" & HtmlText(sTotal) & "</td>")
        Else
            shtm2.Append(">CNY " & HtmlText(sTotal) & "</td>")
        End If
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("</table>")
        shtm2.AppendLine()
        shtm2.Append("</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td colspan=""2""" & " class=""sys2""")
        shtm2.Append(">&nbsp;电子客票号码：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sTicketNo) & "  </span></td>")
        shtm2.AppendLine()
        ' The verification-code and notice cells are printed as labels only.
        shtm2.Append("<td colspan=""2""" & " class=""sys2""" & ">验证码：</td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""4""" & " class=""sys2""" & ">提示信息：</td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""2""" & " class=""sys3""")
        shtm2.Append(">保险费：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sInsurance) & "  </span></td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & "><td colspan=""2""" & " class=""sys0""")
        shtm2.Append(">&nbsp;销售网点代号：</td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""5""" & " class=""sys0""")
        shtm2.Append(">填开单位：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sDrawer) & "</span></td>")
        shtm2.AppendLine()
        shtm2.Append("<td colspan=""3""" & " class=""sys0 fright""")
        shtm2.Append(">填开日期：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sKPRQ) & "  </span>&nbsp;&nbsp;</td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("</table>")
        shtm2.AppendLine()
        ' Buyer name and taxid
        shtm2.Append("<table class=""bottom""")
        shtm2.Append(" style=""width:1000px""")
        shtm2.Append(" cellspacing=""0""")
        shtm2.Append(" cellpadding=""0""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<tr height=""40""" & ">")
        shtm2.AppendLine()
        shtm2.Append("<td width=""50%;""" & " class=""sys0""")
        shtm2.Append(">&nbsp;购买方名称：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sBuyer) & "</span></td>")
        shtm2.AppendLine()
        shtm2.Append("<td class=""sys0""")
        shtm2.Append(">统一社会信用代码/纳税人识别号：<span class=""ftext""")
        shtm2.Append(">" & HtmlText(sTaxID) & "</span></td>")
        shtm2.AppendLine()
        shtm2.Append("</tr>")
        shtm2.AppendLine()
        shtm2.Append("</table>")
        shtm2.AppendLine()
        shtm2.Append("</div></body></html>")
        shtm2.AppendLine()

        If iConvert2html = 2 Then
            ' The clipboard text is "html4Inv ", the invoice number and a colon, followed by the
            ' page. Setting iLoaded to -1 and returning 0 makes the form close on activation.
            My.Computer.Clipboard.SetText("html4Inv " & sInvNo & ":" & shtm2.ToString)
            iLoaded = -1
            Return 0
        End If

        ' Setting DocumentText loads the built page into the browser, where the print buttons use
        ' it.
        WebBrowser1.DocumentText = shtm2.ToString
        Return 1
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into "", so empty DataRow fields print as blank.
    ''' HtmlEncode escapes markup characters in invoice text before it goes into the page.
    ''' </summary>
    Private Function HtmlText(ByVal v As Object) As String
        Return System.Net.WebUtility.HtmlEncode(Convert.ToString(v))
    End Function


End Class
