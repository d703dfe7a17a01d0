Imports System.Xml
Imports Microsoft.Win32

''' <summary>
''' Copy data, run as the built program under the X display: it ends the program (End) after the
''' archive is made, because the last step, opening the folder, fails under Mono.
''' </summary>
Public Class CopyDataTests

    Private Program As Process
    Private Exe As String

    ''' <summary>Preset And Measure is installed, so that Copy data is enabled.</summary>
    <SetUp>
    Public Sub InstallPresetAndMeasure()
        Dim Installation As String = NewFolder("Settings/pam.ini")
        Exe = Path.Combine(Installation, "PCDMIS_Preset & Measure.exe")
        File.Copy(GetType(Assert).Assembly.Location, Exe)
        SaveSetting("PCDMIS_Preset & Measure", "Startup", "Path", Installation)
    End Sub

    <TearDown>
    Public Sub EndProgram()
        If Program IsNot Nothing AndAlso Not Program.HasExited Then Program.Kill()
    End Sub

    ''' <summary>
    ''' Stores the folders that the program's dialogs open at in its own settings file, which the
    ''' program writes when its window is closed.
    ''' </summary>
    Private Sub SeedDialogFolders(ByVal LastSelectedFolder As String, ByVal LastSelectedAdditionalFolder As String)
        Program = StartProgram()
        CloseWindow(WaitForWindow(MainWindow))
        Program.WaitForExit(30000)
        Dim Settings As String = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "user.config", SearchOption.AllDirectories).
            Single(Function(File) File.Contains("PCDPAMSuiteErrorReportingTool.exe_"))
        Dim Xml As New XmlDocument()
        Xml.Load(Settings)
        Xml.SelectSingleNode("//setting[@name='LastSelectedFolder']/value").InnerText = LastSelectedFolder
        Xml.SelectSingleNode("//setting[@name='LastSelectedAdditionalFolder']/value").InnerText = LastSelectedAdditionalFolder
        Xml.Save(Settings)
    End Sub

    ''' <summary>Copy data into the folder the dialog opens at, then OK on the error that ends the program.</summary>
    Private Sub CopyDataUntilTheFinalError()
        Click(WaitForWindow("^Copy data$"))
        Click(WaitForWindow("^OK$"))
        WaitForWindow("^Error !")
        Click(WaitForWindow("^OK$"))
        Assert.That(Program.WaitForExit(60000))
    End Sub

    <Test>
    Public Sub CopyDataPacksTheDataIntoAnArchiveAndLogsTheFinalError()
        Dim VersionFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Hexagon", "PC-DMIS", "2030 R1")
        Directory.CreateDirectory(VersionFolder)
        File.WriteAllText(Path.Combine(VersionFolder, "layout.json"), "{}")
        Dim Alignments As String = NewFolder("part.aln")
        Registry.CurrentUser.CreateSubKey("Software\Hexagon\PC-DMIS\2030 R1\Option").SetValue("RecallAlignUserSearchDirectory", Alignments)
        Dim Output As String = NewFolder(), Additional As String = NewFolder("extra.txt")
        SeedDialogFolders(Output, Additional)

        Program = StartProgram()
        Dim Main As String = WaitForWindow(MainWindow)
        ' The grid's menu on an empty spot, its "Add path", then OK in the dialog.
        Click(Main, 100, 175, 3)
        Click(Main, 130, 188)
        Click(WaitForWindow("^OK$"))
        CopyDataUntilTheFinalError()

        Dim Archive As String = Directory.GetFiles(Output, "*.7z").Single()
        Assert.That(Path.GetFileName(Archive), Does.Match("^PCDPAMSuiteErrorReportingTool_Data_\d{8}_\d{6}\.7z$"))
        Dim Listing As String = Run("7za", "l """ & Archive & """")
        For Each Entry As String In {" Permissions.dat", "/Settings/pam.ini", "/PCDMIS_Preset & Measure.exe", "/layout.json", "/part.aln", " AdditionalFolders/"}
            Assert.That(Listing, Does.Contain(Entry))
        Next
        Assert.That(Listing, Does.Match("AdditionalFolders/.*/extra\.txt"))
        Dim Report As String = Run("7za", "e -so """ & Archive & """ Permissions.dat")
        Assert.That(Report, Does.Contain("PAM version string" & vbTab & " = " & FileVersionInfo.GetVersionInfo(Exe).FileVersion & "   "))
        Assert.That(Report, Does.Contain("PCDMIS alignments folder" & vbTab & Alignments))
        Assert.That(Directory.GetDirectories(Output, "Archiv_*"), [Is].Empty)
        Dim Log As String = File.ReadAllText(Path.Combine(Output, "PCDPAMSuiteErrorReportingTool.log"))
        Assert.That(Log, Does.Match("^\d\d\.\d\d\.\d{4} {10}\d\d:\d\d:\d\d {10}PCDPAMSuiteErrorReportingTool {10}Version 1\.0\.0\.0"))
        Assert.That(Log, Does.Contain("Process.Start").And.Contains("butCopyAllSelectedData_Click"))
    End Sub

    <Test>
    Public Sub CopyDataKeepsTheCollectedDataWhenNoArchiveIsMade()
        Dim Output As String = NewFolder()
        SeedDialogFolders(Output, Output)
        ' No 7-Zip on the search path, so the 7za.exe beside the program makes no archive.
        Program = StartProgram(NewFolder())
        CopyDataUntilTheFinalError()
        Assert.That(Directory.GetFiles(Output, "*.7z"), [Is].Empty)
        Assert.That(File.Exists(Path.Combine(Directory.GetDirectories(Output, "Archiv_*").Single(), "Permissions.dat")))
    End Sub

    <Test>
    Public Sub CancelInTheFolderDialogMakesNoArchive()
        Dim Output As String = NewFolder()
        SeedDialogFolders(Output, Output)
        Program = StartProgram()
        Click(WaitForWindow("^Copy data$"))
        Click(WaitForWindow("^Cancel$"))
        CloseWindow(WaitForWindow(MainWindow))
        Assert.That(Program.WaitForExit(30000))
        Assert.That(Directory.GetFiles(Output), [Is].Empty)
    End Sub
End Class
