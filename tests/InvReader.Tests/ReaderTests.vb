Imports System.IO.Compression
Imports Inv_Reader

''' <summary>
''' The reader windows opened the way Form1.LoadReader opens them, the file picker, and the seals unpacked at 安装.
''' </summary>
Public Class ReaderTests
    ''' <summary>
    ''' Every call starts in a new work folder; the reader is late-bound, so any reader with
    ''' Q_FileAddress fits, and only FrmMain is given Q_Job 1.
    ''' </summary>
    Private Function Open(oReader As Object, sFile As String) As Watcher
        NewWork()
        If TypeOf oReader Is FrmMain Then oReader.Q_Job = 1
        oReader.Q_FileAddress = sFile
        ' ShowClosing closes each form once it shows, so the returned Watcher holds the forms seen
        ' and the messages answered.
        Return ShowClosing(oReader)
    End Function

    <Fact>
    Sub FrmMain_ReadsOrdinaryInvoiceXmlAndItsZip()
        ' A .zip path is neither .ofd, .xml nor .inv, so FrmMain reads it through
        ' FrmSharpZip.ExtractPageContent before Analyze4XML.
        For Each sFile As String In {Data("invoice.xml"), Pack("invoice.xml", ".zip")}
            Dim oReader As New FrmMain
            Open(oReader, sFile)
            ' sInvNo and the fields after it are the program's shared fields, set by whichever
            ' reader ran last.
            Assert.Equal("24322000000012345678", sInvNo)
            Assert.Equal("2024-05-01", sKPRQ)
            Assert.Equal("北京样例贸易有限公司", sBuyer)
            Assert.Equal("南京示例科技有限公司", sVendor)
            Assert.Equal("1,130.00", sTotal)
            ' As 91440100 gives 44 in the GetTaxRegion cases, the seller number 91320100MA1XYZ0001
            ' yields only the two digits 32.
            Assert.Equal("32", sRegID)
            Assert.Contains("合同号 HT-0815", sNote)
            Dim dtLines As DataTable = Watcher.Field(oReader, "dtLines")
            Assert.Equal({"*信息技术服务*软件维护", "*信息技术服务*技术咨询"}, dtLines.Rows.Cast(Of DataRow).Select(Function(r) r(1)))
            ' Column 5 holds a number, compared as the Double 300.12, while column 7 keeps the
            ' rate as text with its percent sign.
            Assert.Equal(300.12, dtLines.Rows(0)(5))
            Assert.Equal("13%", dtLines.Rows(1)(7))
            ' The file is let go once read.
            File.Open(sFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Next
    End Sub

    <Fact>
    Sub FrmMain_SendsOfdToTheReaderOfItsKind()
        ' The package's first page names an air e-ticket, so FrmMain hands it to FrmAir; Single
        ' also requires that exactly one FrmAir was shown.
        Dim oWatch As Watcher = Open(New FrmMain, Pack("air-ofd", ".ofd"))
        Dim oAir As Form = oWatch.Seen.Single(Function(f) TypeOf f Is FrmAir)
        Assert.Equal("王五", Field(oAir, "sPassenger"))
        Assert.Equal("成都天府", Field(oAir, "station0"))
        Assert.Equal("CA4101", CType(Watcher.Field(oAir, "dtFlight"), DataTable).Rows(0)("Flight"))
        Assert.Equal("24612000000087654321", sInvNo)

        ' The transport package lacks that text on its first page, so it goes to FrmTransport,
        ' which fills sTotal and sInvNo.
        oWatch = Open(New FrmMain, Pack("transport-ofd", ".ofd"))
        Dim oTransport As Form = oWatch.Seen.Single(Function(f) TypeOf f Is FrmTransport)
        Assert.Equal("孙七", Field(oTransport, "sPassenger"))
        Assert.Equal("南京", Field(oTransport, "station0"))
        Assert.Equal("苏州", Field(oTransport, "station1"))
        Assert.Equal("100.00", sTotal)
        Assert.Equal("24322000000011112222", sInvNo)
    End Sub

    <Fact>
    Sub FrmMain_FileThatIsNoInvoice_GivesMessageAndCloses()
        ' The source file is no package: ExtractPageContent's failure is caught, the text stays
        ' empty and does not start with <, so only the message is given.
        For Each sFile As String In {Data("notinvoice.xml"), Pack("notinvoice.xml", ".zip"), Data("../InvReader.Tests/Harness.vb")}
            Dim oWatch As Watcher = Open(New FrmMain, sFile)
            Assert.Equal({"不是规范的电子发票文件，无法查看"}, oWatch.Messages)
        Next
    End Sub

    <Fact>
    Sub FrmMain_InvoiceOfBarredSeller_GivesMessageAndCloses()
        Dim sFile As String = Edit("invoice.xml", "91320100MA1XYZ0001", "91310000785635742P")
        ' Only the seller's tax number differs from the readable sample, and exactly this one
        ' message is expected.
        Assert.Equal({"发票异常，不能正常显示。Error Type 563"}, Open(New FrmMain, sFile).Messages)
    End Sub

    <Fact>
    Sub GetTaxRegion_PicksTheSealOfTheSellersRegion()
        For Each sCase As String() In {({"91440300MA5DEF0004", "4403"}), ({"91440100MA5DEF0004", "44"}), ({"91330200MA2AAA0001", "3302"}), ({"12110000MA0ABC0002", ""})}
            ' The result is read from the shared sRegID: the 4403 and 3302 numbers keep four
            ' digits, 91440100 gives 44, and the number starting 12 gives no region.
            GetTaxRegion(sCase(0))
            Assert.Equal(sCase(1), sRegID)
        Next
    End Sub

    <Fact>
    Sub DialogFiles_ReturnsChosenFileAndNothingOnCancel()
        For Each sPick As String In {Data("invoice.xml"), ""}
            ' Data("") names the data folder itself, where the dialog starts.
            Dim oDialog As New DialogFiles With {.Q_Job = 10, .Q_Folder = Data("")}
            ' This Watcher only picks or cancels and closes nothing, since the dialog closes
            ' itself once answered.
            Using New Watcher(Sub(f) If f.GetType.Name = "DialogForm" Then Watcher.PickFile(f, sPick))
                oDialog.ShowDialog()
            End Using
            Assert.Equal(If(sPick = "", DialogResult.Cancel, DialogResult.OK), oDialog.DialogResult)
            Assert.Equal(sPick, oDialog.Q_FileName)
            oDialog.Dispose()
        Next
    End Sub

    <Fact>
    Sub FrmRailway_ShowsEachTicketsOwnFields()
        Dim oFirst As New FrmRailway
        Open(oFirst, Data("railway1.xml"))
        Dim oSecond As New FrmRailway
        ' The second reader runs after the first, so differing fields show that none of the first
        ' ticket's values carry over.
        Open(oSecond, Data("railway2.xml"))
        For Each sField As String In {"station0", "sPhonics1", "sTrain", "sPassenger", "sPassID", "sFare"}
            Assert.NotEqual(Field(oFirst, sField), Field(oSecond, sField))
        Next
        Assert.Equal("上海虹桥", Field(oFirst, "station0"))
        Assert.Equal("G6001", Field(oSecond, "sTrain"))
        Assert.Equal("1101011990****0000", Field(oFirst, "sPassID"))
        ' The graph code is compared whole, as its comma-joined fields stand, the empty ones
        ' included.
        Assert.Equal("01,51,,24319166100000008588,87.00,20241105,,391B", Field(oFirst, "sGraphCode"))
        Assert.NotEmpty(Field(oFirst, "sQR64"))
        ' The second ticket has no seat.
        Assert.Equal("08F", Field(oFirst, "sSeat"))
        Assert.Equal("", Field(oSecond, "sSeat"))
        Assert.Equal("03", Field(oSecond, "sCarriage"))
    End Sub

    <Fact>
    Sub FrmRailway_OtherFile_GivesMessage()
        Assert.Equal({"不是规范的铁路电子客票，无法查看"}, Open(New FrmRailway, Data("invoice.xml")).Messages)
    End Sub

    <Fact>
    Sub FrmAir_ReadsItineraryXml()
        Dim oAir As New FrmAir
        Open(oAir, Data("air.xml"))
        Assert.Equal("王五", Field(oAir, "sPassenger"))
        Assert.Equal("110101********1234", Field(oAir, "sPassID"))
        Assert.Equal("北京首都", Field(oAir, "station1"))
        Assert.Equal("08:30", CType(Watcher.Field(oAir, "dtFlight"), DataTable).Rows(0)("DepTime"))
        Assert.Equal("1610.00", sTotal)
        Assert.Equal("销售方名称：成都示例航空服务有限公司  ( 税号: 91510100MA6AIR0003 )", oAir.LabelSeller.Text)
        ' Without the fuel surcharge, the other amounts are still read.
        oAir = New FrmAir
        Open(oAir, Edit("air.xml", "<FuelSurcharge>60.00</FuelSurcharge>", ""))
        Assert.Equal("1500.00", Field(oAir, "sFare"))
        Assert.Equal("", Field(oAir, "surCharge"))
    End Sub

    <Fact>
    Sub FrmTransport_ReadsTransportXml()
        Dim oTransport As New FrmTransport
        Open(oTransport, Data("transport.xml"))
        Assert.Equal("孙七", Field(oTransport, "sPassenger"))
        Assert.Equal("320101********5678", Field(oTransport, "sPassID"))
        Assert.Equal("大巴", Field(oTransport, "sVehicle"))
        Assert.Equal("9%", Field(oTransport, "sTaxRate"))
        Assert.Equal("壹佰圆整", sCapital)
    End Sub

    <Fact>
    Sub StartTaxBrowser_EmptyRequestWithoutBrowser_ReportsFailedDownload()
        Dim sWork As String = NewWork()
        ' With sUserPath empty and no browser in the work folder, the request ends in a download
        ' message, which the Watcher answers without closing forms.
        sUserPath = ""
        Dim oWatch As New Watcher()
        StartTaxBrowser("")
        Application.DoEvents()
        oWatch.Dispose()
        Assert.StartsWith("Failed to download:", oWatch.Messages.Single())
        Assert.Equal(0, iRun)
        Assert.True(Directory.Exists(Path.Combine(sWork, "C:\eTax365")))
        ' A browser that fails to start leaves the next request free to start it.
        File.WriteAllText(Path.Combine(sWork, "C:\eTax365\Sys\TaxBrowser.exe"), "")
        ' An empty file at the browser's path cannot be started, so the call throws, and iRun must
        ' still be 0.
        Assert.ThrowsAny(Of Exception)(Sub() StartTaxBrowser(""))
        Assert.Equal(0, iRun)
    End Sub

    <Fact>
    Sub FrmAirAndFrmTransport_FilesTheyCannotRead_GiveTheirMessage()
        ' Without its LabelName line the transport sample is refused by both readers, each with
        ' its own message.
        Dim sFile As String = Edit("transport.xml", "<LabelName>普通发票</LabelName>", "")
        Assert.Equal({"不是规范的航空运输客票电子行程单，无法查看"}, Open(New FrmAir, sFile).Messages)
        Assert.Equal({"不是规范的XML格式数电票文件，无法查看"}, Open(New FrmTransport, sFile).Messages)
        ' A flight leg without its fare basis, and packages without their form or custom tag.
        Assert.Equal({"不是规范的航空运输客票电子行程单，无法查看"}, Open(New FrmAir, Edit("air.xml", "<FareBasis>Y</FareBasis>", "")).Messages)
        ' Only the start of this message is fixed, so StartsWith is used for it.
        Assert.StartsWith("文件格式不符规范，FormObject过少。", Open(New FrmAir, PackFirstPage("air-ofd")).Messages.Single())
        Assert.Equal({"文件格式有变，无法正常读取"}, Open(New FrmTransport, PackFirstPage("transport-ofd")).Messages)
    End Sub

    <Fact>
    Sub Unzip4PNGWithSharpZip_WritesSealsWhoseSizeFollowsTheirData()
        NewWork()
        Dim bSeal As Byte() = File.ReadAllBytes(Data("invoice.xml"))
        Dim oPackage As New Unseekable
        ' leaveOpen keeps the stream usable for ToArray after the archive is disposed; being
        ' unseekable, it makes each entry's sizes follow its data.
        Using oZip As New ZipArchive(oPackage, ZipArchiveMode.Create, True)
            Using oEntry As Stream = oZip.CreateEntry("Doc_0/Res/4403.png").Open()
                oEntry.Write(bSeal, 0, bSeal.Length)
            End Using
        End Using
        File.WriteAllBytes("C:\XML365\taxb.ofd", oPackage.ToArray())
        sPath4PNG = "seals"
        ' The seal's bytes are the invoice sample's, so the written 4403.png must match them byte
        ' for byte.
        Assert.Equal(2, New FrmSharpZip().Unzip4PNGWithSharpZip())
        Assert.Equal(bSeal, File.ReadAllBytes("seals\4403.png"))
    End Sub

    <Fact>
    Sub FrmDwn_LargeDownloadWithoutNetwork_IsReported()
        NewWork()
        For Each sFile As String In ("itext.barcodes.dll;itext.bouncy-castle-adapter.dll;itext.bouncy-castle-connector.dll;itext.bouncy-castle-fips-adapter.dll;itext.forms.dll;itext.kernel.dll;itext.layout.dll" &
                ";itext.commons.dll;itext.pdfa.dll;itext.pdfua.dll;itext.styledxmlparser.dll;itext.svg.dll;Microsoft.Extensions.Logging.dll;Microsoft.Extensions.Logging.Abstractions.dll;Microsoft.Extensions.Options.dll" &
                ";System.IO.Compression.dll;System.IO.Compression.FileSystem.dll;System.ValueTuple.dll;System.IO.Compression.ZipFile.dll;LICENSE.md;xml2pdf.exe.config").Split(";"c)
            ' Each named file is written empty under C:\NORTETEC\Convert in the work folder before
            ' the button is pressed.
            File.WriteAllText("C:\NORTETEC\Convert\" & sFile, "")
        Next
        Using oWatch As New Watcher(), oForm As New FrmDwn
            ' OK_Button_Click is private, so it is invoked by reflection with no sender; without a
            ' network it gives exactly one message.
            GetType(FrmDwn).GetMethod("OK_Button_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oForm, {Nothing, EventArgs.Empty})
            Assert.Equal({"请确保网络连接通畅，以顺利下载"}, oWatch.Messages)
        End Using
    End Sub
End Class
