Imports System.Data.OleDb
''' <summary>
''' Shared helpers and global state for the rest of the program. MakeMyTable builds typed, in-memory
''' DataTables from a delimited field list, and Append1Column adds one more column afterwards.
''' GetQFSettings and SaveQFSettings use such a two-column table, persisted as XML under sUserPath,
''' as a key/value settings store. StartTaxBrowser reads one of those settings to find an install
''' folder, then calls GetProcessIDof and StartProcess4App to activate, download or launch an
''' external program, using the module-wide iRun flag to refuse overlapping starts. Other members
''' set globals such as sPath4db and sRegID, build menus, restyle labels, or transform an ID string
''' character by character.
''' </summary>
Module ModThis

    Public Const sMyVer As String = "2.111"

    ''' <summary>
    ''' sPath4db is filled by GetFilesLocation and always ends with a backslash once set. sUserPath
    ''' must be set before either settings function is called, because both build their file path
    ''' from it.
    ''' </summary>
    Public sAppStart As String = "", sAppName As String = "", sPath4db As String = "", sUser As String, sUserPath As String

    Public sVCODE As String, sAmt As String, sTotal As String, sTotTax As String,
        sVendor As String, sBuyer As String, sVID As String

    Public sTableHeadings As String = "", sNote As String = "", sPath4App As String = ""
    ''' <summary>
    ''' sRegID is written by both GetTaxRegion and GetRegionID, so whichever runs last decides its
    ''' value.
    ''' </summary>
    Public sKPR As String = "", sFPDM As String = "", sInvNo As String = "", sKPRQ As String = "",
        sTaxID As String = "", sRegID As String = ""
    Public iTypeVer As Short = 0, sInvType As String = "", sCapital As String = ""
    Public sPath4PNG As String = ""
    ''' <summary>
    ''' iRun is StartTaxBrowser's busy flag: nonzero means a start is already in progress.
    ''' </summary>
    Public iConvert2html As Int32 = 0, iRun As Int32 = 0, iRegStatus As Int32 = 0, sMsgErr As String = ""
    Public sGroupVersion As String = ""
    Public iHint4Copy As Int16 = 0

    ''' <summary>
    ''' Column types come from sDataType, one character per field. A single character applies to
    ''' every field. With a longer string, fields past its end become strings. For example,
    ''' "Item,Qty,Price" with "@#." gives String, Int32 and Double columns. When blnQID is set, an
    ''' extra Int32 column is inserted first, so PKeyIndex must count it.
    ''' </summary>
    Function MakeMyTable(TableName As String, PKeyIndex As Int32, sFieldNames As String,
                         Optional sDataType As String = "@", Optional blnAutoID As Boolean = False,
                         Optional blnQID As Boolean = True,
                         Optional sDelimiter As String = ",") As DataTable
        Dim typeString As Char
        Dim i As Int32 = 0, lenTypes As Int32 = 0
        Dim dc As DataColumn, dt As New DataTable(TableName)

        If blnQID Then
            dc = New DataColumn
            With dc
                .DataType = System.Type.GetType("System.Int32")
                ' The extra column is renamed to LID to avoid a clash when the caller already
                ' supplies a field called QID. Note that Contains also matches any field merely
                ' containing those letters.
                If sFieldNames.Contains("QID") Then
                    .ColumnName = "LID"
                Else
                    .ColumnName = "QID"
                End If

                .ReadOnly = blnAutoID
                .Unique = blnAutoID
                .AutoIncrement = blnAutoID
            End With
            dt.Columns.Add(dc)
        End If

        ' With no field list, the table falls back to the same Item/F1 layout that the settings
        ' functions use.
        If String.IsNullOrEmpty(sFieldNames) Then sFieldNames = "Item" & sDelimiter & "F1"

        Dim sHeadingArray() As String = sFieldNames.Split(CChar(sDelimiter))

        If Not String.IsNullOrEmpty(sDataType) Then
            lenTypes = sDataType.Length
        End If

        If lenTypes = 1 Then
            typeString = CChar(sDataType)
        End If

        For i = 0 To UBound(sHeadingArray)
            ' Empty entries, such as those from doubled delimiters, are skipped. They still
            ' consume their position in sDataType because the index i keeps counting.
            If sHeadingArray(i).Length > 0 Then
                dc = New DataColumn
                With dc
                    If lenTypes > 0 Then
                        Try
                            If lenTypes > 1 Then
                                If i < lenTypes Then
                                    typeString = CChar(sDataType.Substring(i, 1))
                                Else
                                    typeString = "@"c
                                End If
                            End If

                            Select Case typeString
                                Case "0"c, "@"c, "G"c 'string, String
                                    .DataType = System.Type.GetType("System.String")
                                Case "#"c, "1"c 'int
                                    .DataType = System.Type.GetType("System.Int32")
                                    .DefaultValue = 0
                                Case "."c, "2"c 'double
                                    .DataType = System.Type.GetType("System.Double")
                                    .DefaultValue = 0
                                Case "5"c, "B"c
                                    .DataType = System.Type.GetType("System.Boolean")
                                    .DefaultValue = False
                                Case "3"c, "D"c, "M"c, "Y"c 'DateTime
                                    .DataType = System.Type.GetType("System.DateTime")
                                ' Unknown type characters, and any failure while reading one, fall
                                ' back to String rather than aborting the table.
                                Case Else
                                    .DataType = System.Type.GetType("System.String")
                            End Select
                        Catch ex As Exception
                            .DataType = System.Type.GetType("System.String")
                        End Try
                    Else
                        .DataType = System.Type.GetType("System.String")
                    End If

                    .ColumnName = sHeadingArray(i).Trim
                    .ReadOnly = False
                    .Unique = False
                End With
                dt.Columns.Add(dc)
            End If
        Next

        ' The key column is looked up by position after all columns exist, so an index past the
        ' last column throws here.
        If PKeyIndex > -1 Then
            Dim informationPKColumn(0) As DataColumn
            informationPKColumn(0) = dt.Columns(PKeyIndex)
            dt.PrimaryKey = informationPKColumn
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Supported sType values are "." (Double), "#" (Int32), "@" (String) and "D" (DateTime). Any
    ''' other value adds a column with no type or default set, which DataColumn treats as String. A
    ''' default text beginning with "n" leaves no default, so new rows get DBNull. A text that CDbl,
    ''' CInt or CDate cannot convert throws before the column is added.
    ''' </summary>
    Sub Append1Column(ByRef dt As DataTable, sFldName As String,
                    Optional sType As String = "#",
                    Optional sDefault As String = "")
        Dim dc As New DataColumn
        With dc
            .ColumnName = sFldName
            .ReadOnly = False
            .Unique = False

            Select Case sType
                Case "."
                    .DataType = System.Type.GetType("System.Double")
                    If String.IsNullOrEmpty(sDefault) Then
                        .DefaultValue = 0
                    ElseIf sDefault.ToLower.StartsWith("n") Then

                    Else
                        .DefaultValue = CDbl(sDefault)
                    End If
                Case "#"
                    .DataType = System.Type.GetType("System.Int32")
                    If String.IsNullOrEmpty(sDefault) Then
                        .DefaultValue = 0
                    ElseIf sDefault.ToLower.StartsWith("n") Then

                    Else
                        .DefaultValue = CInt(sDefault)
                    End If
                Case "@"
                    .DataType = System.Type.GetType("System.String")
                    .DefaultValue = sDefault
                Case "D"
                    .DataType = System.Type.GetType("System.DateTime")
                    If Not String.IsNullOrEmpty(sDefault) Then
                        ' The word "today" is resolved once, when the column is created, not on
                        ' each new row.
                        If sDefault.ToLower.Equals("today") Then
                            .DefaultValue = Today
                        Else
                            .DefaultValue = CDate(sDefault)
                        End If
                    End If
            End Select
        End With
        dt.Columns.Add(dc)
    End Sub
    ''' <summary>
    ''' Blank keys and a missing file both give an empty string, as do an absent key and a DBNull
    ''' value. Callers therefore cannot tell an unset item from one stored as empty.
    ''' </summary>
    Function GetQFSettings(sItem As String, Optional iUserType As Short = 0) As String
        If sItem.Trim.Length < 1 Then Return ""

        Dim sFN As String = sUserPath & "\Qian.tbl"

        If My.Computer.FileSystem.FileExists(sFN) Then
            ' The table is built without the QID column, so PKeyIndex 0 is the Item column and
            ' Rows.Find searches by item name.
            Dim dt As DataTable = MakeMyTable("Qian", 0, "Item,F1", "@@", False, False, ",")
            dt.ReadXml(sFN)
            If dt.Rows.Count < 1 Then Return ""

            Dim dr As DataRow = dt.Rows.Find(sItem)

            Dim sValue As String
            If dr Is Nothing Then
                sValue = ""
            ElseIf IsDBNull(dr(1)) Then
                sValue = ""
            Else
                sValue = CStr(dr(1))
            End If

            dt.Dispose()

            Return sValue
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Reads the whole file, changes or adds one row, and rewrites the whole file. Every write
    ''' replaces the previous file content. The function returns True for any non-blank key, because
    ''' both branches leave iFnd at 1.
    ''' </summary>
    Function SaveQFSettings(sItem As String, sDesc As String, Optional iUserType As Short = 0) As Boolean

        If sItem.Trim.Length < 1 Then Return False

        Dim sFN As String = sUserPath & "\Qian.tbl"

        Dim dt As DataTable = MakeMyTable("Qian", 0, "Item,F1", "@@", False, False, ",")
        If My.Computer.FileSystem.FileExists(sFN) Then dt.ReadXml(sFN)

        Dim dr As DataRow
        Dim iFnd As Int32 = 0
        With dt
            If .Rows.Count > 0 Then
                dr = .Rows.Find(sItem)
                If Not dr Is Nothing Then
                    ' The file is rewritten only when the value actually changes. A stored DBNull
                    ' never equals sDesc, so it is always overwritten.
                    If Not Object.Equals(dr(1), sDesc) Then
                        dr(1) = sDesc
                        .AcceptChanges()
                        .WriteXml(sFN)
                    End If
                    iFnd = 1
                End If
            End If
            If iFnd = 0 Then
                dr = .NewRow()
                dr(0) = sItem
                dr(1) = sDesc
                .Rows.Add(dr)
                .AcceptChanges()
                .WriteXml(sFN)
                iFnd = 1
            End If
            .Dispose()
        End With

        If iFnd > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns 1 at once if sPath4db is already set, so the folders are created at most once per
    ''' run. Creating the root folder is not inside the Try, so a failure there throws instead of
    ''' returning 0.
    ''' </summary>
    Function GetFilesLocation() As Int16
        If Not String.IsNullOrEmpty(sPath4db) Then Return 1

        Dim sDir As String = "C:\XML365"
        With My.Computer.FileSystem
            If Not .DirectoryExists(sDir) Then
                .CreateDirectory(sDir)
            End If
        End With
        sDir &= "\Received"

        Dim iOK As Int16 = 1
        With My.Computer.FileSystem
            If Not .DirectoryExists(sDir) Then
                Try
                    .CreateDirectory(sDir)
                Catch ex As Exception
                    iOK = 0
                End Try
            End If
        End With

        If iOK = 0 Then
            Return 0
        Else
            sPath4db = sDir & "\"
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Returns one drive letter per fixed drive, in the order Drives lists them. For example, fixed
    ''' drives C and D give "CD", and no fixed drives give an empty string.
    ''' </summary>
    Function GetFixedDrivesList() As String
        Dim sOut As String = ""
        Dim dc As Collections.ObjectModel.ReadOnlyCollection(Of System.IO.DriveInfo)
        With My.Computer.FileSystem
            dc = .Drives
            For i = 0 To dc.Count - 1
                If dc.Item(i).DriveType = IO.DriveType.Fixed Then
                    sOut &= dc.Item(i).Name.Substring(0, 1)
                End If
            Next
        End With
        Return sOut
    End Function

    ''' <summary>
    ''' The two styles are OR-ed together. With both flags False, the label's font is left
    ''' untouched.
    ''' </summary>
    Sub HandleLabelEnter(ByRef sender As Label,
                    Optional blnUnderLine As Boolean = True,
                    Optional blnBold As Boolean = True)
        With sender
            If blnUnderLine Or blnBold Then
                .Font = New Font(.Font, If(blnUnderLine, FontStyle.Underline, FontStyle.Regular) Or If(blnBold, FontStyle.Bold, FontStyle.Regular))
            End If

        End With
    End Sub
    ''' <summary>
    ''' Passing blnBold True leaves the font entirely as it is, underline included. Otherwise every
    ''' style is cleared back to Regular.
    ''' </summary>
    Sub HandleLabelLeave(ByRef sender As Label, Optional blnBold As Boolean = False)
        With sender
            If Not blnBold Then
                .Font = New Font(.Font, FontStyle.Regular)
            End If
        End With
    End Sub

    ''' <summary>
    ''' 'set the menu 
    ''' </summary>
    ''' <param name="ContextMenu1"></param>
    ''' <param name="sItemList"></param>
    ''' <param name="sChar4Split"></param>
    ''' <returns>number of menu items</returns>
    ''' <remarks></remarks>
    Function SetContextMenuItems(ByRef ContextMenu1 As ContextMenuStrip, sItemList As String, Optional sChar4Split As String = "") As Int32
        ' Returns -1 for an empty list and leaves the existing menu items in place. Otherwise the
        ' menu is cleared and refilled, one item per piece, blank pieces included.
        If sItemList.Length < 1 Then Return -1

        If String.IsNullOrEmpty(sChar4Split) Then sChar4Split = vbTab

        ' CChar keeps only the first character, so a multi-character delimiter splits on its first
        ' character alone. For example, "A|B|C" with "|" gives three items and returns 3.
        Dim sArray() As String = sItemList.Split(CChar(sChar4Split))
        Dim i, iLastItem As Int32

        iLastItem = UBound(sArray)
        With ContextMenu1
            .Items.Clear()
            For i = 0 To iLastItem
                .Items.Add(sArray(i))
            Next
        End With

        Return iLastItem + 1
    End Function
    ''' <summary>
    ''' IDs shorter than 10 characters leave sRegID unchanged. IDs not starting with "9" clear it.
    ''' Otherwise sRegID becomes the two characters at index 2, and for the five listed prefixes it
    ''' widens to four characters when the next two match. For example, "91330200…" first gives
    ''' "33", then Substring(2, 4) is "3302", so sRegID becomes "3302".
    ''' </summary>
    Sub GetTaxRegion(sVendorID As String)
        If sVendorID.Length < 10 Then Return

        If Not sVendorID.StartsWith("9") Then
            sRegID = ""
            Return
        End If

        sRegID = sVendorID.Substring(2, 2)
        Select Case sRegID 'in order to speed up
            'change own region's sRegID value to "0602" or other code to pay tax
            Case "21" 'liaoning
                If sVendorID.Substring(2, 4) = "2102" Then
                    sRegID = sVendorID.Substring(2, 4)
                End If

            Case "33" 'zhejiang
                If sVendorID.Substring(2, 4) = "3302" Then
                    sRegID = sVendorID.Substring(2, 4)
                End If

            Case "35" 'fujian
                If sVendorID.Substring(2, 4) = "3502" Then
                    sRegID = sVendorID.Substring(2, 4)
                End If

            Case "37" 'shandong
                If sVendorID.Substring(2, 4) = "3702" Then
                    sRegID = sVendorID.Substring(2, 4)
                End If

            Case "44" 'Guangdong
                If sVendorID.Substring(2, 4) = "4403" Then
                    sRegID = sVendorID.Substring(2, 4)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' When several processes share the name, the loop leaves the ID of the last one listed. A
    ''' result of 0 means none was found.
    ''' </summary>
    Function GetProcessIDof(sKeyWord As String) As Int32
        Dim p() As Process = Process.GetProcessesByName(sKeyWord)

        If p.Length = 0 Then
            ' Only this one name has a fallback: when nothing runs under it, the process name
            ' "TaxBrowser" is tried instead.
            If sKeyWord = "eTax365" Then
                sKeyWord = "TaxBrowser"
                p = Process.GetProcessesByName(sKeyWord)
                If p.Length = 0 Then Return 0
            End If
        End If

        Dim iID As Int32 = 0
        For Each ps In p
            iID = ps.Id
        Next

        Return iID
    End Function

    ''' <summary>
    ''' The branches test the start of the name in order, so the first matching prefix wins. Some
    ''' province branches also look for a city name anywhere in the text and then switch to a
    ''' four-character code, which the city's own branch below would also produce.
    ''' </summary>
    Function GetRegionID(sCNAME As String) As Short
        With sCNAME
            If .StartsWith("北京") Then
                sRegID = "11"
            ElseIf .StartsWith("天津") Then
                sRegID = "12"
            ElseIf .StartsWith("河北") Then
                sRegID = "13"
            ElseIf .StartsWith("山西") Then
                sRegID = "14"
            ElseIf .StartsWith("内蒙") Then
                sRegID = "15"

            ElseIf .StartsWith("上海") Then
                sRegID = "31"
            ElseIf .StartsWith("江苏") Then
                sRegID = "32"
            ElseIf .StartsWith("浙江") Then
                sRegID = "33"
                If .Contains("宁波") Then
                    sRegID = "3302"
                End If
            ElseIf .StartsWith("宁波") Then
                sRegID = "3302"

            ElseIf .StartsWith("安徽") Then
                sRegID = "34"
            ElseIf .StartsWith("福建") Then
                sRegID = "35"
                If .Contains("厦门") Then
                    sRegID = "3502"
                End If
            ElseIf .StartsWith("厦门") Then
                sRegID = "3502"
            ElseIf .StartsWith("江西") Then
                sRegID = "36"
            ElseIf .StartsWith("山东") Then
                sRegID = "37"
                If .Contains("青岛") Then
                    sRegID = "3702"
                End If
            ElseIf .StartsWith("青岛") Then
                sRegID = "3702"

            ElseIf .StartsWith("广东") Then
                sRegID = "44"
                If .Contains("深圳") Then
                    sRegID = "4403"
                End If
            ElseIf .StartsWith("深圳") Then
                sRegID = "4403"

            ElseIf .StartsWith("河南") Then
                sRegID = "41"
            ElseIf .StartsWith("湖北") Then
                sRegID = "42"
            ElseIf .StartsWith("湖南") Then
                sRegID = "43"
            ElseIf .StartsWith("广西") Then
                sRegID = "45"
            ElseIf .StartsWith("海南") Then
                sRegID = "46"

            ElseIf .StartsWith("辽宁") Then
                sRegID = "21"
                If .Contains("大连") Then
                    sRegID = "2102"
                End If
            ElseIf .StartsWith("大连") Then
                sRegID = "2102"

            ElseIf .StartsWith("吉林") Then
                sRegID = "22"
            ElseIf .StartsWith("黑龙江") Then
                sRegID = "23"

            ElseIf .StartsWith("四川") Then
                sRegID = "51"
            ElseIf .StartsWith("重庆") Then
                sRegID = "50"
            ElseIf .StartsWith("贵州") Then
                sRegID = "52"
            ElseIf .StartsWith("云南") Then
                sRegID = "53"
            ElseIf .StartsWith("西藏") Then
                sRegID = "54"
            ElseIf .StartsWith("陕西") Then
                sRegID = "61"
            ElseIf .StartsWith("甘肃") Then
                sRegID = "62"
            ElseIf .StartsWith("青海") Then
                sRegID = "63"
            ElseIf .StartsWith("宁夏") Then
                sRegID = "64"
            ElseIf .StartsWith("新疆") Then
                sRegID = "65"
            Else
                sRegID = "11" 'Beijing
                Return 0 'not found
            End If
        End With

        Return 1
    End Function
    Sub StartTaxBrowser(sPara As String)
        ' A second call made while a start is in progress returns at once without doing anything.
        If iRun > 0 Then Return
        iRun = 1

        ' The flag is cleared however the start ends, so a failed start does not block the next one.
        Try
            Dim ic As Int32
            Dim iPID As Int32
            Dim sFileName As String

            Const sTBName As String = "TaxBrowser"
            ' Without "/convert", the parameter is copied to the clipboard. An already running
            ' instance is then only brought to the front and is not started again.
            If Not sPara.Contains("/convert") Then
                If sPara.Length > 0 Then My.Computer.Clipboard.SetText(sPara)

                iPID = GetProcessIDof(sTBName)
                If iPID > 0 Then
                    Try
                        AppActivate(iPID)
                    Catch ex As Exception

                    End Try
                    iRun = 0
                    Return
                End If
            End If

            sFileName = GetQFSettings("eTax365", 2)

            Dim ipc As Int32
            If String.IsNullOrEmpty(sFileName) Then
                sFileName = "C:\eTax365"
            Else
                ' A stored path whose first character code is above 68 (the letter D) is replaced
                ' with the default folder, so only drives A to D are accepted.
                If Asc(sFileName) > 68 Then
                    sFileName = "C:\eTax365"
                Else
                    ' The stored path is trimmed back to the install folder. For example,
                    ' "D:\Apps\X\Sys\Y.exe" becomes "D:\Apps\X\Sys" and then "D:\Apps\X". A stored
                    ' folder that no longer exists falls back to the default.
                    If sFileName.EndsWith(".exe") Then
                        ipc = sFileName.LastIndexOf("\")
                        sFileName = sFileName.Substring(0, ipc)
                    End If
                    If sFileName.EndsWith("\Sys") Then
                        ipc = sFileName.LastIndexOf("\")
                        sFileName = sFileName.Substring(0, ipc)
                    End If

                    With My.Computer.FileSystem
                        If Not .DirectoryExists(sFileName) Then
                            sFileName = "C:\eTax365"
                        End If
                    End With

                End If
            End If
            With My.Computer.FileSystem 'check if this folder exists
                If Not .DirectoryExists(sFileName) Then
                    .CreateDirectory(sFileName)
                End If
            End With

            ' A trailing backslash is added so that the relative names built below join correctly.
            If Not sFileName.EndsWith("\") Then sFileName &= "\"

            'check the file Sys\TaxBrowser.exe in this folder
            ic = 0
            Dim sFN As String = sFileName & "Sys\TaxBrowser.exe"
            If My.Computer.FileSystem.FileExists(sFN) Then ic = 1

            ' When the executable under Sys is missing, the installer file in the folder is used
            ' instead. It is downloaded first if absent, and a failed download reports the error
            ' and ends the start.
            If ic = 0 Then 'may not be OK; check if the new one is already downloaded
                sFN = sFileName &
                    "eTax365税局专用浏览器.exe"
                If Not My.Computer.FileSystem.FileExists(sFN) Then
                    Dim iOK As Int16 = 0
                    Try
                        My.Computer.Network.DownloadFile("https://downloads.example/TaxBrowser0.exe",
                                                       sFN)
                        Threading.Thread.Sleep(200)
                    Catch exx As Exception
                        iOK = -1
                        MsgBox("Failed to download:" & vbNewLine & exx.Message,
                            MsgBoxStyle.Critical, sTBName)
                    End Try

                    If iOK < 0 Then
                        iRun = 0
                        Return
                    End If
                    ' Called only on a freshly downloaded file, before it is run.
                    ModADS.Unlock4File(sFN)
                End If

                StartProcess4App(sFN, sPara)
            Else
                ' The version check runs only while ModUpgrade.iCheckedBrowser is 0. It is skipped
                ' when the installer path is taken.
                If ModUpgrade.iCheckedBrowser = 0 Then ModUpgrade.CheckBrowserVersion(sFileName)
                StartProcess4App(sFN, sPara)
            End If

            iRun = 0
        Finally
            iRun = 0
        End Try
    End Sub
    ''' <summary>
    ''' sFileName must contain a backslash, because the working directory is taken as everything
    ''' before the last one. A parameter of one character or less is ignored.
    ''' </summary>
    Function StartProcess4App(sFileName As String, Optional sPara As String = "") As Int32
        Dim p As New Process
        Dim ipc As Int32 = sFileName.LastIndexOf("\")
        With p.StartInfo
            .FileName = sFileName 'first parameter
            If sPara.Length > 1 Then
                ' Arguments are normalised to begin with " /". For example, "convert" becomes "
                ' /convert", while " /x" passes through unchanged.
                If sPara.StartsWith(" /") Then
                    .Arguments = sPara
                Else
                    .Arguments = " /" & sPara
                End If
            End If

            .WorkingDirectory = sFileName.Substring(0, ipc) 'work_dir

            .WindowStyle = ProcessWindowStyle.Normal
        End With

        p.Start()
        ' The 1.2-second pause gives the new process time to create a window before AppActivate
        ' tries to bring it forward. The function returns 1 whenever Start succeeds.
        Threading.Thread.Sleep(1200)
        ipc = p.Id
        If ipc > 1 Then AppActivate(ipc)
        p.Dispose()

        Return 1
    End Function

    ''' <summary>
    ''' iType selects both the digit string and the length rule. Type 0 needs exactly 24 characters
    ''' and type 5 exactly 12. Types 1 and 2 transform at most the first 12 characters. Any other
    ''' type keeps the 24-digit string with no length check. A failed length check returns an empty
    ''' string.
    ''' </summary>
    Function GetVariant4ID(sInput As String, Optional iType As Short = 0) As String
        Dim sCode As String = "491011277649194910447678"

        Dim lenK As Int32 = sInput.Length
        Select Case iType
            Case 0
                If lenK <> 24 Then Return ""
            Case 1 'H300 register code
                sCode = "764910391226"
                If lenK > 12 Then lenK = 12
            Case 2 'S500
                sCode = "391226764910"
                If lenK > 12 Then lenK = 12
            Case 5
                sCode = "391226978796"
                If lenK <> 12 Then Return ""
        End Select

        Dim sOut As String = ""
        Dim delta As Int32 = 0, chrOut As Int32 = 0
        ' Each output character is the input character code plus the matching digit. Codes below
        ' 63 are raised by 18. Results are then pushed out of chosen ranges: space and quotes
        ' become 36, 58 to 63 move up 6, 91 to 96 move up 7, and anything above 126 moves down 12.
        ' For example, code 48 plus a digit of 5 gives 53, which is raised to 71 ("G").
        For i = 0 To lenK - 1
            delta = CInt(sCode.Substring(i, 1))
            chrOut = Asc(sInput.Substring(i, 1)) + delta
            If chrOut < 63 Then
                chrOut += 18
            End If
            Select Case chrOut
                Case 32, 34, 39
                    chrOut = 36
                Case 58 To 63
                    chrOut += 6
                Case 91 To 96
                    chrOut += 7
                Case Is > 126
                    chrOut -= 12
            End Select
            sOut &= Chr(chrOut)
        Next

        ' Types 0 and 5 return the bare result, type 1 is prefixed "QB", and every other type is
        ' prefixed "AJ".
        Select Case iType
            Case 0
                Return sOut
            Case 1
                Return "QB" & sOut
            Case 5
                Return sOut
            Case Else
                Return "AJ" & sOut
        End Select
    End Function

End Module
