Imports System.IO.Compression

' The program keeps its state in shared fields and one current folder: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Where the tests find the checkout and the sample invoices, and how they start the program.
''' </summary>
Public Module Harness
    Public ReadOnly Top As String = FindTop(AppDomain.CurrentDomain.BaseDirectory)

    Private Function FindTop(sFolder As String) As String
        Do Until File.Exists(Path.Combine(sFolder, "stubs", "xmlReader.sh"))
            sFolder = Path.GetDirectoryName(sFolder.TrimEnd("/"c))
        Loop
        Return sFolder
    End Function

    Function Data(sName As String) As String
        Return Path.Combine(Top, "tests", "data", sName)
    End Function

    ''' <summary>A new empty folder, made the current one: the files the code names like C:\... land in it.</summary>
    Function NewWork() As String
        Dim sWork As String = Path.Combine(Path.GetTempPath(), "xmlReader-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sWork)
        Environment.CurrentDirectory = sWork
        Return sWork
    End Function

    ''' <summary>The sample folder, or the single sample file, packed as a zip named with sExt.</summary>
    Function Pack(sSample As String, sExt As String) As String
        Dim sZip As String = Path.Combine(NewWork(), "package" & sExt)
        If Directory.Exists(Data(sSample)) Then
            ZipFile.CreateFromDirectory(Data(sSample), sZip)
        Else
            Using oZip As ZipArchive = ZipFile.Open(sZip, ZipArchiveMode.Create)
                oZip.CreateEntryFromFile(Data(sSample), sSample)
            End Using
        End If
        Return sZip
    End Function

    ''' <summary>The sample package with its first page alone (and an empty OFD.xml), packed as an .ofd.</summary>
    Function PackFirstPage(sSample As String) As String
        Dim sZip As String = Path.Combine(NewWork(), "page.ofd")
        Using oZip As ZipArchive = ZipFile.Open(sZip, ZipArchiveMode.Create)
            oZip.CreateEntry("OFD.xml")
            oZip.CreateEntryFromFile(Data(sSample & "/Doc_0/Pages/Page_0/Content.xml"), "Doc_0/Pages/Page_0/Content.xml")
        End Using
        Return sZip
    End Function

    ''' <summary>A copy of the sample in a new work folder, with sOld replaced by sNew.</summary>
    Function Edit(sSample As String, sOld As String, sNew As String) As String
        Dim sFile As String = Path.Combine(NewWork(), sSample)
        File.WriteAllText(sFile, File.ReadAllText(Data(sSample)).Replace(sOld, sNew))
        Return sFile
    End Function

    ''' <summary>A stream that a zip writer cannot seek, so that it writes each size after the data (a data descriptor).</summary>
    Public Class Unseekable
        Inherits MemoryStream
        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Starts the program with its start script in the work folder, run by the Driver beside it,
    ''' and returns what the Driver reported. sEnv holds the Driver's settings as NAME=value.
    ''' </summary>
    Function StartProgram(sWork As String, sArg As String, ParamArray sEnv As String()) As String
        Dim oStart As New ProcessStartInfo("timeout", "60 bash " & Path.Combine(Top, "stubs", "xmlReader.sh") & " " & sArg) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        oStart.EnvironmentVariables("XMLREADER_WORK") = sWork
        oStart.EnvironmentVariables("XMLREADER_BUILD") = AppDomain.CurrentDomain.BaseDirectory
        oStart.EnvironmentVariables("XMLREADER_EXE") = "Driver.exe"
        For Each s As String In sEnv
            oStart.EnvironmentVariables(s.Split("="c)(0)) = s.Substring(s.IndexOf("="c) + 1)
        Next
        Using oProcess As Process = Process.Start(oStart)
            Dim sOut As String = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Assert.True(oProcess.ExitCode = 0, sOut)
            Return sOut
        End Using
    End Function

    ''' <summary>
    ''' Shows the form as the program does (ShowDialog, then Dispose), while every form that the job
    ''' opens is closed once it shows; returns the watcher that saw them and the message boxes.
    ''' </summary>
    Function ShowClosing(oForm As Form) As Watcher
        Using oWatch As New Watcher(Nothing, True)
            oForm.ShowDialog()
            oForm.Dispose()
            Return oWatch
        End Using
    End Function

    Function Field(o As Object, sName As String) As String
        Return Convert.ToString(Watcher.Field(o, sName))
    End Function
End Module
