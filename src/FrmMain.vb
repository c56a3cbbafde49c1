Imports System.IO.Compression

''' <summary>
''' The reader of an ordinary invoice, and of the .ofd and zip packages that Form1.LoadReader sends
''' here. An OFD goes to FrmAir or FrmTransport, a zip package is routed by its XML as LoadReader
''' routes XML files, and an ordinary invoice is shown by FrmBrowser's own page.
''' </summary>
Public Class FrmMain
    Inherits FrmBrowser
    Dim sFileAddress As String = ""
    ''' <summary>
    ''' -1 when the file was shown by another reader or is no invoice; Activated then closes the form.
    ''' </summary>
    Dim iShown As Int16 = 0

    Public WriteOnly Property Q_FileAddress As String
        Set(value As String)
            sFileAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the file before FrmBrowser's Load builds the page from the shared fields.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Dim sXML As String = ""
        Q_FileFrom = sFileAddress
        iShown = -1
        If sFileAddress.EndsWith(".ofd", StringComparison.OrdinalIgnoreCase) Then
            If GetFirstPage().Contains("航空运输电子客票") Then ShowReader(FrmAir) Else ShowReader(FrmTransport)
            Return
        ElseIf Not (sFileAddress.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) Or sFileAddress.EndsWith(".inv", StringComparison.OrdinalIgnoreCase)) Then
            Try
                sXML = FrmSharpZip.ExtractPageContent(sFileAddress)
            Catch ex As Exception
            End Try
            If sXML.Contains("<LabelName>航空运输客票电子行程单<") And sXML.Contains("<ItineraryReceiptOfE-TicketForAirTransportation>") Then
                ShowReader(FrmAir)
                Return
            ElseIf sXML.Contains("<PassengerTransportation>") And sXML.Contains("<ItemName>*运输服务*客运") Then
                ShowReader(FrmTransport)
                Return
            ElseIf Not sXML.StartsWith("<") Then
                MsgBox("不是规范的电子发票文件，无法查看", vbInformation)
                Return
            End If
        End If
        ' An .xml or .inv file is read by Analyze4XML itself.
        If Analyze4XML(sXML) > 0 Then
            Q_Base64QR = GetQrCodeWithTax()
            iShown = 1
            MyBase.OnLoad(e)
        End If
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        If iShown < 0 Then Me.Close()
    End Sub

    Private Sub ShowReader(oReader As Object)
        oReader.Q_FileAddress = sFileAddress
        oReader.ShowDialog()
        oReader.Dispose()
    End Sub

    ''' <summary>
    ''' The text of the package's first page, or "" when the file is no package.
    ''' </summary>
    Private Function GetFirstPage() As String
        Dim sPage As String = ""
        Try
            Using oZip As ZipArchive = ZipFile.OpenRead(sFileAddress)
                For Each oEntry As ZipArchiveEntry In oZip.Entries
                    If oEntry.FullName.Contains("Pages/Page_0/") And oEntry.FullName.EndsWith("/Content.xml") Then
                        sPage = New IO.StreamReader(oEntry.Open, True).ReadToEnd
                    End If
                Next
            End Using
        Catch ex As Exception
        End Try
        Return sPage
    End Function
End Class
