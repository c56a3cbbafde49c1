Imports Inv_Reader

''' <summary>
''' The jobs as a user runs them: the program started by its start script, with or without a file.
''' </summary>
Public Class ProgramTests
    <Fact>
    Sub Start_ShowsInstallerScreen()
        ' A fresh work folder holds no installed reader, so Form1 offers 安装; after install the
        ' same screen offers 查看 instead.
        Dim sOut As String = StartProgram(NewWork(), "")
        Assert.Contains("FORM Form1|NORTETEC 电子发票阅读器|", sOut)
        Assert.Contains("|安装|卸载|", sOut)
        Assert.Contains("|C:\NORTETEC|", sOut)
    End Sub

    <Fact>
    Sub Install_CopiesFilesRegistersTypesAndMakesShortcut()
        Dim sWork As String = NewWork()
        ' The registry keys the program writes are read back as values.xml files under this work
        ' folder's .mono/registry tree, one folder per key.
        Dim sKeys As String = Path.Combine(sWork, ".mono/registry/CurrentUser/software")
        ' An earlier install's open command, unquoted.
        Directory.CreateDirectory(sKeys & "/classes/xml.document/shell/open/command")
        ' The value with the empty name is the key's default, the open command; after install it
        ' is expected with both the path and %1 quoted.
        File.WriteAllText(sKeys & "/classes/xml.document/shell/open/command/values.xml", "<values><value name="""" type=""string"">C:\NORTETEC\xmlReader.exe %1</value></values>")
        Dim sOut As String = StartProgram(sWork, "", "DRIVER_CLICK=安装")
        Assert.Contains("MSG 恭喜，已顺利安装", sOut)
        Assert.DoesNotContain("ERROR", sOut)
        ' A path such as C:\NORTETEC\... is not rooted on this platform, so Path.Combine keeps it
        ' under sWork, where the program's own writes also land.
        For Each sFile As String In {"zxing.dll", "ICSharpCode.SharpZipLib.dll", "taxb.ofd", "xmlReader.exe", "XML格式数电票阅读器.exe"}
            Assert.True(File.Exists(Path.Combine(sWork, "C:\NORTETEC\" & sFile)), sFile)
        Next
        Assert.True(File.Exists(Path.Combine(sWork, "\mivoMex\4403.png")))
        Assert.Contains("XML.Document", File.ReadAllText(sKeys & "/classes/.xml/values.xml"))
        For Each sClass As String In {"ofd.document", "xml.document"}
            ' The quotes appear as &quot; because the value is XML-escaped in values.xml; both
            ' open commands must quote the path and the %1 argument.
            Assert.Contains("&quot;C:\NORTETEC\xmlReader.exe&quot; &quot;%1&quot;", File.ReadAllText(sKeys & "/classes/" & sClass & "/shell/open/command/values.xml"))
        Next
        Assert.Contains("Inv.Document", File.ReadAllText(sKeys & "/microsoft/windows/currentversion/explorer/fileexts/.zip/openwithprogids/values.xml"))
        Assert.Contains("TargetPath=C:\NORTETEC\XML格式数电票阅读器.exe", File.ReadAllText(Path.Combine(sWork, "Desktop\XML格式数电票阅读器.lnk")))
        ' The next start is the installed reader's.
        Assert.Contains("|查看|卸载|", StartProgram(sWork, ""))
    End Sub

    <Fact>
    Sub Install_ThenInvoiceShown_KeepsTheSealOfItsRegion()
        Dim sWork As String = NewWork()
        StartProgram(sWork, "", "DRIVER_CLICK=安装")
        Dim sFile As String = Path.Combine(sWork, "shenzhen.xml")
        ' Swapping the seller's tax number for 91440300MA5DEF0004 moves the invoice to region
        ' 4403, the case traced in GetTaxRegion_PicksTheSealOfTheSellersRegion.
        File.WriteAllText(sFile, File.ReadAllText(Data("invoice.xml")).Replace("91320100MA1XYZ0001", "91585112GT7ANU8621"))
        StartProgram(sWork, sFile)
        Assert.Contains("<image src=""data:image/png;base64,", StartProgram(sWork, "convert:" & sFile, "DRIVER_CLIP=1"))
        Assert.True(File.Exists(Path.Combine(sWork, "\mivoMex\4403.png")))
    End Sub

    <Fact>
    Sub Uninstall_AsksThenCloses()
        Dim sOut As String = StartProgram(NewWork(), "", "DRIVER_CLICK=卸载")
        Assert.Contains("MSG 确认要卸载 XML格式数电票阅读器吗？", sOut)
        ' The search starts just past the first report, so Form1 must not be reported a second
        ' time once the confirmation is answered OK.
        Assert.DoesNotContain("FORM Form1", sOut.Substring(sOut.IndexOf("FORM Form1") + 1))
    End Sub

    <Fact>
    Sub Viewer_OfInstalledReader_PicksFileAndOpensIt()
        Dim sWork As String = NewWork()
        ' An empty file at the installed reader's path is enough for Form1 to offer 查看 in place of
        ' 安装.
        File.WriteAllText(Path.Combine(sWork, "C:\NORTETEC\XML格式数电票阅读器.exe"), "")
        ' DRIVER_PICK makes the Driver type the sample's path into Mono's file dialog, reported as
        ' DialogForm, and press its open button.
        Dim sOut As String = StartProgram(sWork, "", "DRIVER_CLICK=查看", "DRIVER_PICK=" & Data("invoice.xml"))
        Assert.Contains("|查看|", sOut)
        Assert.Contains("FORM DialogForm|Open|", sOut)
        Assert.Contains("FORM FrmMain|查看与打印全电发票|", sOut)
        Assert.Contains("|24322000000012345678" & vbLf, sOut)
    End Sub

    <Fact>
    Sub Viewer_WithArchive_ListsItAndOpensTheChosenInvoiceOrNothing()
        For Each sButton As String In {"查 看", "退 出"}
            Dim sWork As String = NewWork()
            File.WriteAllText(Path.Combine(sWork, "C:\NORTETEC\XML格式数电票阅读器.exe"), "")
            ' The archive table as the other program writes it, and the files that its rows name.
            Dim dtArchive As DataTable = MakeMyTable("List1", 2, "FPDM,InvNo,KPRQ,VCODE,Buyer,CostCAT,Amt,Tax,Amount,VNAME,VTAXID,Mark,VAT,Created", "@@D@@@...@@##D", False, True, ",")
            For Each sCase As String() In {({"air.xml", "24512000000087654321"}), ({"invoice.xml", "24322000000012345678"})}
                ' The row's invoice number also names the copy dz_<number>.xml in the
                ' Received\2024 folder; the air ticket's row is added first.
                dtArchive.Rows.Add(Nothing, "", sCase(1), #2024-05-01#, "xml")
                File.Copy(Data(sCase(0)), Path.Combine(sWork, "C:\XML365\Received\2024\dz_" & sCase(1) & ".xml"))
            Next
            dtArchive.WriteXml(Path.Combine(sWork, "C:\XML365\Received\My" & Today.Year & ".tbl"))
            ' On each form the Driver clicks the first button whose trimmed text is in the list:
            ' 查看 on Form1, then sButton on the archive list.
            Dim sOut As String = StartProgram(sWork, "", "DRIVER_CLICK=查看," & sButton)
            Assert.Contains("FORM DlgList|查看已归档的发票|", sOut)
            Assert.Contains(",24512000000087654321,", sOut)
            Assert.Contains(",24322000000012345678,", sOut)
            Assert.DoesNotContain("FORM DialogForm", sOut)
            Assert.Equal(sButton = "查 看", sOut.Contains("FORM FrmAir|"))
        Next
    End Sub

    <Fact>
    Sub Start_WithFile_OpensReaderOfItsKind()
        For Each sCase As String() In {
                ({"railway1.xml", "FrmRailway", "24319166100000008588"}),
                ({"air.xml", "FrmAir", "24512000000087654321"}),
                ({"transport.xml", "FrmTransport", "24322000000011112222"}),
                ({"invoice.xml", "FrmMain", "24322000000012345678"}),
                ({Pack("invoice.xml", ".zip"), "FrmMain", "24322000000012345678"}),
                ({Pack("air-ofd", ".ofd"), "FrmAir", "24612000000087654321"}),
                ({"view:" & Data("invoice.xml"), "FrmBrowser", "24322000000012345678"}),
                ({"notinvoice.xml", "FrmBrowser|" & Data("notinvoice.xml"), ""})}
            ' Packed files and view: arguments already hold full paths containing a slash; bare
            ' sample names are looked up in the data folder.
            Dim sArg As String = If(sCase(0).Contains("/"), sCase(0), Data(sCase(0)))
            Dim sOut As String = StartProgram(NewWork(), sArg)
            ' Only the first report of the expected form counts; a file that is no invoice gives
            ' FrmBrowser with its own path as the title.
            Dim sLine As String = sOut.Split(vbLf).FirstOrDefault(Function(s) s.StartsWith("FORM " & sCase(1) & "|"))
            Assert.True(sLine IsNot Nothing, sArg & vbLf & sOut)
            Assert.EndsWith("|" & sCase(2), sLine)
        Next
    End Sub

    <Fact>
    Sub Convert_PutsNumberAndPageOnClipboard()
        For Each sCase As String() In {
                ({"invoice.xml", "24322000000012345678", "北京样例贸易有限公司"}),
                ({"air.xml", "24512000000087654321", "王五"}),
                ({"transport.xml", "24322000000011112222", "孙七"})}
            Dim sOut As String = StartProgram(NewWork(), "convert:" & Data(sCase(0)), "DRIVER_CLIP=1")
            Assert.Contains("CLIP html4Inv " & sCase(1) & ":<html>", sOut)
            Assert.Contains(Net.WebUtility.HtmlEncode(sCase(2)), sOut.Substring(sOut.IndexOf("CLIP ")))
            ' Each image holds its PNG alone, up to the IEND chunk's checksum.
            Dim oImages = Text.RegularExpressions.Regex.Matches(sOut, "base64,([^""]+)""")
            Assert.NotEmpty(oImages)
            For Each oImage As Text.RegularExpressions.Match In oImages
                ' Reverse, Take(4) and Reverse give the last four decoded bytes in order, so any
                ' bytes after the IEND chunk's checksum fail the match.
                Assert.Equal(New Byte() {&HAE, &H42, &H60, &H82}, Convert.FromBase64String(oImage.Groups(1).Value).Reverse.Take(4).Reverse)
            Next
        Next
    End Sub

    <Fact>
    Sub CheckButtonAndStartBrowser_StartTaxBrowserWithTheRequest()
        Dim sWork As String = NewWork()
        StartProgram(sWork, Data("invoice.xml"), "DRIVER_CLICK=发票查验")
        StartProgram(sWork, "/startBrowser")
        ' Two lines in order: the click sends an empty first field, the number, the issue date
        ' 2024-05-01 as 20240501 and the total 1130.00; /startBrowser sends the request empty.
        Assert.Equal("/inv-veri:;24322000000012345678;20240501;1130.00" & vbLf & "/inv-veri:" & vbLf, File.ReadAllText(Path.Combine(sWork, "TaxBrowser.log")))
    End Sub
End Class
