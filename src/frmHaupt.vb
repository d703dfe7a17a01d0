' Collects application settings, install folders and JSON files from this PC into a timestamped
' staging folder, logs the access rights it finds, and packs the result into a .7z archive. On
' load the form exits unless it was started from a fixed drive. Otherwise it fills the shared
' APPSettings object with install and settings paths and enables one checkbox per application
' whose folders exist. The copy button asks for a target folder, writes Permissions.dat through
' the shared FileForPostprocessindData writer, copies the settings-derived folders, the checked
' application folders and every path row of dgvAdditionalFolders, then closes the log and archives
' the staging folder. Right-clicks on the grid build a context menu whose captions
' ContextMenuItems_Click matches to add, change or remove rows, and LastSelectedRow carries the
' clicked row from one handler to the other.
Imports System.IO
Imports System.Text
Imports Engine

Public Class frmHaupt

    ''' <summary>
    ''' Encoding for Permissions.dat. The parameterless UTF8Encoding constructor writes no byte
    ''' order mark, so the log starts directly with its first text line.
    ''' </summary>
    Private UTF8 As New UTF8Encoding()

    ''' <summary>
    ''' Drive type codes as returned by GetDriveType. Load compares the result against DRIVE_FIXED.
    ''' </summary>
    Private Const DRIVE_UNKNOWN As Integer = 0
    Private Const DRIVE_NO_ROOT_DIR As Integer = 1
    Private Const DRIVE_REMOVABLE As Integer = 2
    Private Const DRIVE_FIXED As Integer = 3
    Private Const DRIVE_REMOTE As Integer = 4
    Private Const DRIVE_CDROM As Integer = 5
    Private Const DRIVE_RAMDISK As Integer = 6

    ''' <summary>
    ''' Row index of the last right-clicked grid cell. It is set in dgvAdditionalFolders_MouseDown
    ''' and read later by the "Change path" and "Remove path" menu items, which are offered only
    ''' after a click on a cell.
    ''' </summary>
    Private LastSelectedRow As Integer

    ''' <summary>
    ''' ANSI entry point of the Win32 drive query. It takes a root path such as "C:\" and returns
    ''' one of the DRIVE_ codes above.
    ''' </summary>
    Private Declare Function GetDriveType Lib "kernel32" _
    Alias "GetDriveTypeA" (ByVal RootDir As String) As Integer

    Private Sub frmHaupt_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Window title is the assembly name followed by the full four-part assembly version.
            Text = My.Application.Info.AssemblyName & " Version:" & My.Application.Info.Version.ToString

            ' Stretches the status bar across the form, leaving 30 pixels for the borders. This is
            ' done once, at load.
            ProgressBarStatus.Width = Me.Width - 30


            ' APPSettings is shared state that the copy handler reads later. InstallationFolder
            ' must be created before the With block below sets its members, or those assignments
            ' throw a null reference.
            APPSettings = New SettingsPaths_
            APPSettings.InstallationFolder = New InstallationFolders_

            With APPSettings
                ' The startup path decides, through its drive root, whether the tool may run at
                ' all.
                .StartUpPath = SetBackSlashOnEndOfPath(Application.StartupPath)

                ' GetDirectoryRoot reduces e.g. "C:\Tools\App\" to "C:\", which is the form
                ' GetDriveType expects.
                Dim StRet As Integer = GetDriveType(System.IO.Directory.GetDirectoryRoot(APPSettings.StartUpPath))

                ' Only a fixed local disk passes. A start from a drive reported as removable (2),
                ' remote (4) or CD-ROM (5) falls to the Else branch, which shows an error and ends
                ' the process.
                If StRet = DRIVE_FIXED Then

                    .OldFolderAlleUserEinstellungen = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                    .DocumentsHexagonFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\Hexagon"
                    ' GetSetting reads the per-user VB program settings in the registry and
                    ' returns the given default when the key is missing. An empty path then fails
                    ' the Directory.Exists tests below.
                    .InstallationFolder.PresetAndMeasure = GetSetting("PCDMIS_Preset & Measure", "Startup", "Path", "")
                    .InstallationFolder.Supervisor = GetSetting("Supervisor DE", "Startup", "Path", "Path")
                    .InstallationFolder.InspectionPlaner = GetSetting("PCDMIS_Preset & Measure Inspection Planer", "Startup", "Path", "")
                    .PCDMIS_Preset_Measure_Files = "C:\PCDMIS_Preset_Measure_Files"
                    ' Both JSON folders end in PCDMISLastUsedVersionString, so that value must be
                    ' set before the form loads. Path.Combine throws on Nothing, which lands in
                    ' the Catch and skips the rest of this setup.
                    .JSONAppDataFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Hexagon", "PC-DMIS", PCDMISLastUsedVersionString)
                    .JSONProgramDataFolder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Hexagon", "PC-DMIS", PCDMISLastUsedVersionString)


                    Dim StrVersion As String
                    Dim FileDate As Date
                    Dim BoolRet As Boolean

                    'Test ob Pfade für Sucherung existieren

                    Select Case True
                        ' Select Case True runs only the first case whose expression is True. For
                        ' example, if the install folder is missing but the folder under common
                        ' application data exists, the second case enables the box and the third
                        ' check is never evaluated.
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.InstallationFolder.PresetAndMeasure))
                            chkPresetAndMeasureData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure")
                            chkPresetAndMeasureData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure")
                            chkPresetAndMeasureData.Enabled = True
                        Case Else
                            chkPresetAndMeasureData.Enabled = False
                    End Select

                    ' Every category that was found starts out checked. One that was not found
                    ' stays unchecked and cannot be ticked.
                    chkPresetAndMeasureData.Checked = chkPresetAndMeasureData.Enabled

                    Select Case True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.InstallationFolder.Supervisor))
                            chkPresetAndMeasureSupervisorData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.OldFolderAlleUserEinstellungen) & "Hexmet_CMM_Supervisor")
                            chkPresetAndMeasureSupervisorData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.DocumentsHexagonFolder) & "Hexmet_CMM_Supervisor")
                            chkPresetAndMeasureSupervisorData.Enabled = True
                        Case Else
                            chkPresetAndMeasureSupervisorData.Enabled = False
                    End Select

                    chkPresetAndMeasureSupervisorData.Checked = chkPresetAndMeasureSupervisorData.Enabled

                    Select Case True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.InstallationFolder.InspectionPlaner))
                            chkPresetAndMeasureInspectionPlannerData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure-Inspection Planer")
                            chkPresetAndMeasureInspectionPlannerData.Enabled = True
                        Case True = IO.Directory.Exists(SetBackSlashOnEndOfPath(.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure-Inspection Planer")
                            chkPresetAndMeasureInspectionPlannerData.Enabled = True
                        Case Else
                            chkPresetAndMeasureInspectionPlannerData.Enabled = False
                    End Select

                    chkPresetAndMeasureInspectionPlannerData.Checked = chkPresetAndMeasureInspectionPlannerData.Enabled

                    ' FileDate = Nothing sets it to Date.MinValue, so no value from an earlier
                    ' read can leak into a caption.
                    StrVersion = String.Empty
                    FileDate = Nothing

                    ' Version text is added only when the executable sits in the install folder. A
                    ' checkbox enabled through one of the settings folders keeps its plain
                    ' caption.
                    If File.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & "PCDMIS_Preset & Measure.exe") = True Then
                        StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & "PCDMIS_Preset & Measure.exe", "Version").ToString
                        ' FileDate is a Date, so the string from ToString is converted with the
                        ' current culture. A value that cannot be read as a date throws into the
                        ' Catch below, and the rest of the form setup is then skipped.
                        FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & "PCDMIS_Preset & Measure.exe", "Date").ToString
                        ' The leading spaces line up the version text behind captions of different
                        ' lengths. Format with "dd.MM.yyyy" gives a two-digit day and month and a
                        ' four-digit year, separated by dots.
                        chkPresetAndMeasureData.Text &= "                    Version: " & StrVersion & " (" & Format(FileDate, "dd.MM.yyyy") & ") data"
                    End If
                    ' Same version lookup as above, for the second application's executable.
                    If File.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & "Hexmet_CMM_Supervisor.exe") = True Then
                        StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & "Hexmet_CMM_Supervisor.exe", "Version").ToString
                        FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & "Hexmet_CMM_Supervisor.exe", "Date").ToString
                        chkPresetAndMeasureSupervisorData.Text &= "         Version: " & StrVersion & " (" & Format(FileDate, "dd.MM.yyyy") & ") data"
                    End If
                    ' Same version lookup again, for the third application's executable, with
                    ' shorter padding to match its longer caption.
                    If File.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & "PCDMIS_Preset & Measure-Inspection Planer.exe") = True Then
                        StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & "PCDMIS_Preset & Measure-Inspection Planer.exe", "Version").ToString
                        FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & "PCDMIS_Preset & Measure-Inspection Planer.exe", "Date").ToString
                        chkPresetAndMeasureInspectionPlannerData.Text &= " Version: " & StrVersion & " (" & Format(FileDate, "dd.MM.yyyy") & ") data"
                    End If

                    ' The copy button is enabled when the first or the second checkbox is enabled.
                    ' The third checkbox does not affect it.
                    butCopyAllSelectedData.Enabled = (chkPresetAndMeasureData.Enabled) Or (chkPresetAndMeasureSupervisorData.Enabled)

                    BoolRet = SetDataGridViewColorsFormats(dgvAdditionalFolders, Color.White, Color.FromArgb(63, 83, 90), True)

                    ' Makes the Paths column almost as wide as the grid, leaving 2 pixels so no
                    ' horizontal scrollbar appears.
                    dgvAdditionalFolders.Columns("Paths").Width = dgvAdditionalFolders.Width - 2
                Else
                    MessageBox.Show("Copy please the application to a pc where from sholl bee copy data and start it again!", "Error !                      Version: " & My.Application.Info.Version.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End
                End If
            End With

        Catch ex As Exception
            ' Only the stack trace is passed on, not the exception message.
            Call DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole collection run in a fixed order: it checks the target folder, creates the
    ''' staging folder, writes the log header and settings values, copies the settings-derived
    ''' folders, the checked categories and the extra grid folders, closes the log, archives the
    ''' result and removes the staging folder. The run does nothing further unless a folder is
    ''' chosen and its write check passes, and no message is shown in that case.
    ''' </summary>
    Private Sub butCopyAllSelectedData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCopyAllSelectedData.Click
        ' Stays True for the whole run, so the "BoolRet = BoolExpected" tests below pass whenever
        ' their Else branch is reached.
        Dim BoolExpected As Boolean = True

        Try
            Dim listDirektory As List(Of String)
            ' The shared list is replaced at the start of every run, so entries from an earlier
            ' click do not carry over.
            FoldersWithDataForZIPFile = New List(Of String)

            Dim StrVersion As String = String.Empty
            Dim FileDate As Date = Nothing
            Dim BoolRet As Boolean = False
            Dim CanCopy As Boolean = False
            Dim BoolSucces As Boolean = False
            Dim DR As DialogResult

            Dim openFolderDialog As New OpenFolderDialog()
            With openFolderDialog
                lblCurFile.Text = ""
                ' The dialog opens at the folder chosen last time, which is persisted through
                ' My.Settings.
                .InitialDirectory = My.Settings.LastSelectedFolder

                ' Passing the form handle makes the dialog modal to this window.
                DR = .ShowDialog(Me.Handle)

                If DR = Windows.Forms.DialogResult.OK Then
                    Dim dtaPaths As New UserAccessRights("")
                    ' The selection is stored right away and used from here on as the target
                    ' folder, even if a later step fails.
                    My.Settings.LastSelectedFolder = .SelectedPath

                    ' The chosen folder is passed both as the first argument and as the folder to
                    ' test. Without write rights the If below is skipped and nothing is created.
                    CanCopy = dtaPaths.DirectoryPermissionsExist(My.Settings.LastSelectedFolder, My.Settings.LastSelectedFolder, "FileWrite")

                    If CanCopy = True Then

                        ' Removes an existing file named "<ProductName>Data.7z" from the chosen
                        ' folder before the new run starts.
                        If IO.File.Exists(SetBackSlashOnEndOfPath(My.Settings.LastSelectedFolder) & "\" & My.Application.Info.ProductName & "Data.7z") = True Then
                            IO.File.Delete(SetBackSlashOnEndOfPath(My.Settings.LastSelectedFolder) & "\" & My.Application.Info.ProductName & "Data.7z")
                        End If

                        ' The pattern gives a four-digit year, month, day, an underscore, then
                        ' 24-hour hours, minutes and seconds. Two runs within the same second
                        ' therefore share one staging folder.
                        Dim TimeStamp As String = DateTime.Now.ToString("yyyyMMdd_HHmmss")

                        Dim NewFolder As String = SetBackSlashOnEndOfPath(My.Settings.LastSelectedFolder) & "Archiv_" & TimeStamp

                        ' If the folder already exists, for example after a second run within the
                        ' same second, it is reused rather than recreated.
                        If IO.Directory.Exists(SetBackSlashOnEndOfPath(NewFolder)) = False Then
                            IO.Directory.CreateDirectory(SetBackSlashOnEndOfPath(NewFolder))
                        End If

                        UTF8 = New UTF8Encoding

                        ' The False argument truncates any existing Permissions.dat, so a reused
                        ' staging folder gets a fresh log. The writer stays open until it is
                        ' closed just before archiving.
                        FileForPostprocessindData = New StreamWriter(SetBackSlashOnEndOfPath(NewFolder) & "Permissions.dat", False, UTF8)

                        ' Header line: a fixed label, the product name and the product version,
                        ' separated by tabs.
                        FileForPostprocessindData.WriteLine("Created with" & vbTab & Application.ProductName & vbTab & "Version " & Application.ProductVersion)

                        Dim ObjApp As Engine.Applications = New Applications
                        ' Log lines follow a pattern of tag, tab, description, tab and " = value".
                        ' The padding after each tag keeps the columns aligned in a text viewer.
                        FileForPostprocessindData.WriteLine("Version" & "   " & vbTab & "Windows version" & vbTab & " = " & ObjApp.GetOSVersion(NewFolder).ToString)
                        FileForPostprocessindData.WriteLine("Version" & "   " & vbTab & "PCDMIS version string" & vbTab & " = " & PCDMISLastUsedVersionString.ToString)

                        ' CanCopy is reused as a scratch result here. Each registry check is
                        ' written to the log right away, and ToString.ToUpper turns the Boolean
                        ' into "TRUE" or "FALSE".
                        CanCopy = dtaPaths.WritePermissionsForRegistryExist(NewFolder, "HKEY_CLASSES_ROOT\PCDLRN.Application\")

                        FileForPostprocessindData.WriteLine("RegWrite" & "  " & vbTab & "PCDMIS reg key PCDLRN.Application" & vbTab & "HKEY_CLASSES_ROOT\PCDLRN.Application = " & CanCopy.ToString.ToUpper)
                        CanCopy = dtaPaths.WritePermissionsForRegistryExist(NewFolder, "HKEY_CURRENT_CONFIG\Software\PC-DMIS 50 Converter\")
                        FileForPostprocessindData.WriteLine("RegWrite" & "  " & vbTab & "PCDMIS reg key PC-DMIS 50 Converter" & vbTab & "HKEY_CURRENT_CONFIG\Software\PC-DMIS 50 Converter = " & CanCopy.ToString.ToUpper)

                        ' The value is reset to "0" before each read, so every logged value
                        ' starts from the same text.
                        Dim SettingValue As String = "0"

                        ' The Boolean result of these four reads is not checked. Only the text
                        ' left in SettingValue is logged, upper-cased.
                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Parameters", "ClearPointX", SettingValue)
                        FileForPostprocessindData.WriteLine("Setting" & vbTab & vbTab & "PCDMIS key ClearPointX Exists" & vbTab & "= " & SettingValue.ToUpper)

                        SettingValue = "0"

                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Parameters", "ClearPointY", SettingValue)
                        FileForPostprocessindData.WriteLine("Setting" & vbTab & vbTab & "PCDMIS key ClearPointY Exists" & vbTab & "= " & SettingValue.ToUpper)

                        SettingValue = "0"

                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Parameters", "ClearPointZ", SettingValue)
                        FileForPostprocessindData.WriteLine("Setting" & vbTab & vbTab & "PCDMIS key ClearPointZ Exists" & vbTab & "= " & SettingValue.ToUpper)

                        SettingValue = "0"

                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Parameters", "ClearPointMoveSequence", SettingValue)
                        ' This line has an extra tab before the value, so its value sits one
                        ' column further right than the three lines above.
                        FileForPostprocessindData.WriteLine("Setting" & vbTab & vbTab & "PCDMIS key ClearPointMoveSequence Exists" & vbTab & "= " & vbTab & SettingValue.ToUpper)

                        'Ordner mit den Ausrichtungsfiles laden
                        APPSettings.FolderWKSExternSetting = String.Empty

                        ' The field is cleared just before this read. If the read leaves it
                        ' untouched it stays empty, and the empty test below then skips the copy.
                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Option", "RecallAlignUserSearchDirectory", APPSettings.FolderWKSExternSetting)
                        ' On failure a line such as "The folder could not be determined
                        ' <CURRENT_USER\Option\RecallAlignUserSearchDirectory>" is logged, built
                        ' by the numbered placeholders from the message, the spacing, the angle
                        ' brackets and the three key parts joined by backslashes.
                        If BoolRet = False Then
                            'Fehler --> Ordner konnte nicht ermittelt werden
                            FileForPostprocessindData.WriteLine("{0}{4}{6}{1}{5}{2}{5}{3}{7}", "The folder could not be determined", "CURRENT_USER", "Option", "RecallAlignUserSearchDirectory", "   ", "\", "<", ">")
                        Else
                            If BoolRet = BoolExpected Then
                                ' The folder is logged and copied only when the setting is
                                ' non-empty and the folder exists on disk. Otherwise nothing about
                                ' it is written.
                                If APPSettings.FolderWKSExternSetting <> String.Empty And IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.FolderWKSExternSetting)) = True Then
                                    ' Strips one trailing backslash, so "D:\Align\" becomes
                                    ' "D:\Align" before the folder is passed on below.
                                    If Strings.Right(APPSettings.FolderWKSExternSetting, 1) = "\" Then
                                        APPSettings.FolderWKSExternSetting = Strings.Left(APPSettings.FolderWKSExternSetting, APPSettings.FolderWKSExternSetting.Length - 1)
                                    End If
                                    ' Write rights on the folder are recorded in the log, but the
                                    ' copy below runs whatever the result is.
                                    CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.FolderWKSExternSetting), "FileWrite")
                                    FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PCDMIS alignments folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.FolderWKSExternSetting) & " = " & CanCopy.ToString.ToUpper)
                                    ' An empty second argument copies the folder itself rather
                                    ' than a named subfolder of it. The copy result is stored but
                                    ' not examined.
                                    BoolSucces = CopyDataFromFolder(APPSettings.FolderWKSExternSetting, String.Empty, NewFolder, "*.*")
                                End If
                            End If
                        End If

                        ' Same sequence as the block above: clear the field, read the setting, log
                        ' a failure or copy an existing folder.
                        APPSettings.FolderProbesSetting = String.Empty

                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Option", "LoadProbeUserSearchDirectory", APPSettings.FolderProbesSetting)

                        If BoolRet = False Then
                            'Fehler --> Ordner konnte nicht ermittelt werden
                            FileForPostprocessindData.WriteLine("{0}{4}{6}{1}{5}{2}{5}{3}{7}", "The folder could not be determined", "CURRENT_USER", "Option", "LoadProbeUserSearchDirectory", "   ", "\", "<", ">")
                        Else
                            If BoolRet = BoolExpected Then
                                If APPSettings.FolderProbesSetting <> String.Empty And IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.FolderProbesSetting)) = True Then

                                    ' Same single trailing backslash removal as above, e.g.
                                    ' "D:\Probes\" becomes "D:\Probes".
                                    If Strings.Right(APPSettings.FolderProbesSetting, 1) = "\" Then
                                        APPSettings.FolderProbesSetting = Strings.Left(APPSettings.FolderProbesSetting, APPSettings.FolderProbesSetting.Length - 1)
                                    End If

                                    CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.FolderProbesSetting), "FileWrite")

                                    FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PCDMIS probes folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.FolderProbesSetting) & " = " & CanCopy.ToString.ToUpper)

                                    ' The probe folder is copied with "*.*", so files of every
                                    ' type are taken.
                                    BoolSucces = CopyDataFromFolder(APPSettings.FolderProbesSetting, String.Empty, NewFolder, "*.*")
                                End If
                            End If
                        End If

                        APPSettings.SearchOrder = String.Empty

                        ' The search order is logged whether or not the read succeeded. On failure
                        ' the cleared field gives an empty value after " = ".
                        BoolRet = MyPCDMISSettings.GetPcdmisSetting(NewFolder, "CURRENT_USER", "Option", "SearchOrder", APPSettings.SearchOrder)

                        FileForPostprocessindData.WriteLine("Setting" & "   " & vbTab & "PCDMIS key SearchOrder" & vbTab & " = " & APPSettings.SearchOrder.ToString)

                        ' The file list is built before the existence test below. If the folder is
                        ' missing, the list is never used.
                        listDirektory = DirDurchsuchen("c:\windows\", "*.json", SetBackSlashOnEndOfPath(APPSettings.JSONAppDataFolder), True, True, True)

                        If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.JSONAppDataFolder)) = True Then

                            ' Read rights are checked first for the folder itself and then, in the
                            ' loop, for each listed file. An empty list adds no file lines.
                            CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.JSONAppDataFolder), "FileRead")

                            FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PCDMIS JSON AppData folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.JSONAppDataFolder) & " = " & CanCopy.ToString.ToUpper)

                            For item As Integer = 0 To listDirektory.Count - 1
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, listDirektory.Item(item), "FileRead")
                                FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PCDMIS Files JSON AppData folder" & vbTab & listDirektory.Item(item) & " = " & CanCopy.ToString.ToUpper)
                            Next
                            ' Only files matching "*.json" are copied from this folder.
                            BoolSucces = CopyDataFromFolder(APPSettings.JSONAppDataFolder, String.Empty, NewFolder, "*.json")
                        End If

                        ' Same list, log and copy sequence as above, for the JSON folder under
                        ' common application data.
                        listDirektory = DirDurchsuchen("c:\windows\", "*.json", SetBackSlashOnEndOfPath(APPSettings.JSONProgramDataFolder), True, True, True)

                        If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.JSONProgramDataFolder)) = True Then

                            CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.JSONProgramDataFolder), "FileRead")
                            FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PCDMIS JSON ProgramData Folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.JSONProgramDataFolder) & " = " & CanCopy.ToString.ToUpper)

                            ' One log line per listed file, tagged with the ProgramData label so
                            ' it can be told apart from the AppData entries above.
                            For item As Integer = 0 To listDirektory.Count - 1
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, listDirektory.Item(item), "FileRead")
                                FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PCDMIS Files JSON ProgramData folder" & vbTab & listDirektory.Item(item) & " = " & CanCopy.ToString.ToUpper)
                            Next
                            BoolSucces = CopyDataFromFolder(APPSettings.JSONProgramDataFolder, String.Empty, NewFolder, "*.json")
                        End If

                        ' Each checked category follows the same order: log the executable
                        ' version, then copy the old common settings folder, the documents
                        ' settings folder and the install folder, checking each for existence
                        ' first.
                        If chkPresetAndMeasureData.Checked = True Then
                            ProgressBarStatus.Visible = True

                            ' Version and date are read again here for the log. They are not taken
                            ' from the checkbox caption set at load.
                            StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & "PCDMIS_Preset & Measure.exe", "Version").ToString
                            FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & "PCDMIS_Preset & Measure.exe", "Date").ToString
                            ' The version and the date, formatted as day.month.four-digit year,
                            ' share one log line.
                            FileForPostprocessindData.WriteLine("Version" & "   " & vbTab & "PAM version string" & vbTab & " = " & StrVersion & "   " & Format(FileDate, "dd.MM.yyyy"))

                            ' The settings folders are tested for write rights, while the install
                            ' folder below is tested for read rights only.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAM settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure" & " = " & CanCopy.ToString.ToUpper)
                                ' The parent folder and the subfolder name are passed separately.
                                ' Together they match the path tested in the If above.
                                BoolSucces = CopyDataFromFolder(APPSettings.OldFolderAlleUserEinstellungen, "PCDMIS_Preset & Measure", NewFolder, "*.*")
                            End If

                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAM settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure" & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.DocumentsHexagonFolder, "PCDMIS_Preset & Measure", NewFolder, "*.*")
                            End If

                            ' The install folder is copied whole, with "*.*", as an empty
                            ' subfolder argument shows.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure)) Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure), "FileRead")
                                FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PAM installation folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.PresetAndMeasure) & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.InstallationFolder.PresetAndMeasure, String.Empty, NewFolder, "*.*")
                            End If

                            ' This fixed C: folder is copied only as part of the first checked
                            ' category.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.PCDMIS_Preset_Measure_Files)) Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.PCDMIS_Preset_Measure_Files), "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAM PCDMIS_Preset_Measure_Files folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.PCDMIS_Preset_Measure_Files) & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.PCDMIS_Preset_Measure_Files, String.Empty, NewFolder, "*.*")
                            End If
                            ' The status bar is shown only while a category's copies are running.
                            ProgressBarStatus.Visible = False
                        End If


                        ' Same sequence as the first category, for the second application's
                        ' folders.
                        If chkPresetAndMeasureSupervisorData.Checked = True Then

                            ProgressBarStatus.Visible = True

                            ' Version and date are read again, the same way as for the first
                            ' category.
                            StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & "Hexmet_CMM_Supervisor.exe", "Version").ToString
                            FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & "Hexmet_CMM_Supervisor.exe", "Date").ToString
                            FileForPostprocessindData.WriteLine("Version" & "   " & vbTab & "PAMSV version string" & vbTab & " = " & StrVersion & "   " & Format(FileDate, "dd.MM.yyyy"))

                            ' The settings subfolder name matches the one tested on load for this
                            ' category.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "Hexmet_CMM_Supervisor") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "Hexmet_CMM_Supervisor", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAMSV settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "Hexmet_CMM_Supervisor" & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.OldFolderAlleUserEinstellungen, "Hexmet_CMM_Supervisor", NewFolder, "*.*")
                            End If

                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "Hexmet_CMM_Supervisor") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "Hexmet_CMM_Supervisor", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAMSV settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "Hexmet_CMM_Supervisor" & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.DocumentsHexagonFolder, "Hexmet_CMM_Supervisor", NewFolder, "*.*")
                            End If

                            ' Read rights only, as with the first category's install folder.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor)) Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor), "FileRead")
                                FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PAMSV installation folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.Supervisor) & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.InstallationFolder.Supervisor, String.Empty, NewFolder, "*.*")
                            End If
                            ' Hides the bar once this category is done.
                            ProgressBarStatus.Visible = False
                        End If


                        ' Same sequence again, for the third application's folders.
                        If chkPresetAndMeasureInspectionPlannerData.Checked = True Then

                            ProgressBarStatus.Visible = True

                            ' The version lookup uses the third executable's name.
                            StrVersion = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & "PCDMIS_Preset & Measure-Inspection Planer.exe", "Version").ToString
                            FileDate = ApplicationData(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & "PCDMIS_Preset & Measure-Inspection Planer.exe", "Date").ToString
                            FileForPostprocessindData.WriteLine("Version" & "   " & vbTab & "PAMIP version string" & vbTab & " = " & StrVersion & "   " & Format(FileDate, "dd.MM.yyyy"))

                            ' The old common settings folder is checked and copied under the same
                            ' subfolder name that Load tested.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure-Inspection Planer") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure-Inspection Planer", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAMIP settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.OldFolderAlleUserEinstellungen) & "PCDMIS_Preset & Measure-Inspection Planer" & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.OldFolderAlleUserEinstellungen, "PCDMIS_Preset & Measure-Inspection Planer", NewFolder, "*.*")
                            End If

                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure-Inspection Planer") Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure-Inspection Planer", "FileWrite")
                                FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "PAMIP settings folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.DocumentsHexagonFolder) & "PCDMIS_Preset & Measure-Inspection Planer" & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.DocumentsHexagonFolder, "PCDMIS_Preset & Measure-Inspection Planer", NewFolder, "*.*")
                            End If

                            ' The install folder is checked for read rights and copied whole, as
                            ' in the other two categories.
                            If IO.Directory.Exists(SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner)) Then
                                CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner), "FileRead")
                                FileForPostprocessindData.WriteLine("FileRead" & "  " & vbTab & "PAMIP installation folder" & vbTab & SetBackSlashOnEndOfPath(APPSettings.InstallationFolder.InspectionPlaner) & " = " & CanCopy.ToString.ToUpper)
                                BoolSucces = CopyDataFromFolder(APPSettings.InstallationFolder.InspectionPlaner, String.Empty, NewFolder, "*.*")
                            End If
                            ' Hides the bar before the grid folders are handled.
                            ProgressBarStatus.Visible = False
                        End If

                        ' Every grid row is tried. Rows whose Paths cell is empty or names a
                        ' folder that no longer exists fail Directory.Exists and are skipped
                        ' without a log line.
                        With dgvAdditionalFolders
                            For Zeile As Integer = 0 To .Rows.Count - 1
                                If IO.Directory.Exists(.Rows(Zeile).Cells("Paths").Value) = True Then
                                    ' Write rights for each extra folder are logged before its
                                    ' copy.
                                    CanCopy = dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(.Rows(Zeile).Cells("Paths").Value), "FileWrite")
                                    FileForPostprocessindData.WriteLine("FileWrite" & " " & vbTab & "Additional folder" & vbTab & SetBackSlashOnEndOfPath(.Rows(Zeile).Cells("Paths").Value) & " = " & CanCopy.ToString.ToUpper)
                                    ' Extra folders go under an "AdditionalFolders" subfolder of
                                    ' the staging folder rather than straight into it.
                                    BoolSucces = CopyDataFromFolder(.Rows(Zeile).Cells("Paths").Value, "", SetBackSlashOnEndOfPath(NewFolder) & "AdditionalFolders", "*.*")
                                End If
                            Next
                        End With

                        ' Clears the progress display before archiving starts.
                        ProgressBarStatus.Value = 0
                        lblCurFile.Text = ""

                        ' Closing flushes the buffered writer and releases the file, so
                        ' Permissions.dat is complete and readable when the archiver packs the
                        ' staging folder.
                        FileForPostprocessindData.Close()

                        ' 7za.exe is expected beside this executable. The archive is written to
                        ' the chosen folder, outside NewFolder, so 7-Zip never packs its own
                        ' output. It is named "<ProductName>_Data_<TimeStamp>.7z", which pairs it
                        ' with the Archiv_<TimeStamp> staging folder.
                        Dim BoolSaved As Boolean = Create7zDataFile(SetBackSlashOnEndOfPath(My.Application.Info.DirectoryPath) & "7za.exe", SetBackSlashOnEndOfPath(NewFolder), SetBackSlashOnEndOfPath(My.Settings.LastSelectedFolder) & My.Application.Info.ProductName & "_Data_" & TimeStamp & ".7z")

                        ' The staging folder is removed only when the archive was made and the
                        ' delete right check passes; otherwise it stays in the chosen folder.
                        If BoolSaved = True And IO.Directory.Exists(SetBackSlashOnEndOfPath(NewFolder)) Then
                            ' The staging folder is deleted recursively, with all copied data
                            ' inside it.
                            If dtaPaths.DirectoryPermissionsExist(NewFolder, SetBackSlashOnEndOfPath(NewFolder), "FolderDelete") = True Then
                                IO.Directory.Delete(SetBackSlashOnEndOfPath(NewFolder), True)
                            End If
                        End If

                        ' Starts the chosen folder path, so the user is shown where the archive
                        ' and any remaining staging folder were written.
                        Process.Start(My.Settings.LastSelectedFolder)

                    End If
                End If
            End With
        Catch ex As Exception
            ' Any failure ends the run at that point. Steps after it, including closing the log
            ' and archiving, do not take place.
            Call DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Saves My.Settings when the form closes, so the last chosen target and extra folders are
    ''' persisted.
    ''' </summary>
    Private Sub frmHaupt_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try

            My.Settings.Save()
        Catch ex As Exception
            ' A failed save is logged through the stack trace only, and the form still closes.
            Call DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the grid's context menu afresh on every right-click. Clicks with other mouse buttons
    ''' leave the menu empty and do not show it.
    ''' </summary>
    Private Sub dgvAdditionalFolders_MouseDown(sender As Object, e As MouseEventArgs) Handles dgvAdditionalFolders.MouseDown
        Try
            Dim theHitTestInfo As DataGridView.HitTestInfo = Nothing
            Dim Item As ToolStripMenuItem = Nothing

            ' Clearing first keeps items from an earlier right-click out of the menu. Each new
            ' item gets its own single Click handler.
            taskmenu.Items.Clear()

            With dgvAdditionalFolders
                Select Case e.Button

                    Case MouseButtons.Right

                        ' The hit test tells a click on a cell apart from a click on empty grid
                        ' space or a header.
                        theHitTestInfo = .HitTest(e.Location.X, e.Location.Y)

                        ' On a cell, the menu offers change and remove for that row. Anywhere else
                        ' it offers only "Add path".
                        If theHitTestInfo.Type = DataGridViewHitTestType.Cell Then

                            Item = New ToolStripMenuItem("Change path")
                            taskmenu.Items.Add(Item)

                            ' The item just added is the last one in the collection, so Count - 1
                            ' addresses it.
                            taskmenu.Items(taskmenu.Items.Count - 1).ForeColor = Color.DarkGreen
                            ' All menu items share one handler, which tells them apart by their
                            ' caption text.
                            AddHandler Item.Click, AddressOf ContextMenuItems_Click

                            Item = New ToolStripMenuItem("Remove path")
                            taskmenu.Items.Add(Item)

                            taskmenu.Items(taskmenu.Items.Count - 1).ForeColor = Color.DarkGreen
                            AddHandler Item.Click, AddressOf ContextMenuItems_Click
                            ' The clicked row is stored here because the menu item's Click event
                            ' carries no row information.
                            LastSelectedRow = theHitTestInfo.RowIndex
                        Else
                            Item = New ToolStripMenuItem("Add path")
                            taskmenu.Items.Add(Item)

                            taskmenu.Items(taskmenu.Items.Count - 1).ForeColor = Color.DarkGreen
                            AddHandler Item.Click, AddressOf ContextMenuItems_Click
                        End If
                        ' Shows the menu at the mouse position, relative to the grid.
                        taskmenu.Show(dgvAdditionalFolders, e.Location)
                End Select
            End With
        Catch ex As Exception
            Call DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on sender.ToString, which for a ToolStripItem returns its Text. The Case strings
    ''' must therefore match the captions set in dgvAdditionalFolders_MouseDown exactly, or the
    ''' click does nothing.
    ''' </summary>
    Private Sub ContextMenuItems_Click(sender As Object, e As EventArgs)
        Try
            Dim DR As DialogResult
            Dim openFolderDialog As New OpenFolderDialog()

            Select Case sender.ToString
                ' Adds a new row at the end with the chosen path. Cancelling the dialog leaves the
                ' grid unchanged.
                Case "Add path"
                    With dgvAdditionalFolders

                        ' Starts from the folder picked last time for an extra path.
                        openFolderDialog.InitialDirectory = My.Settings.LastSelectedAdditionalFolder

                        DR = openFolderDialog.ShowDialog(Me.Handle)

                        If DR = Windows.Forms.DialogResult.OK Then
                            My.Settings.LastSelectedAdditionalFolder = openFolderDialog.SelectedPath
                            ' After Rows.Add the new row is the last one, so Count - 1 addresses
                            ' it.
                            .Rows.Add()
                            .Rows(.Rows.Count - 1).Cells("Paths").Value = My.Settings.LastSelectedAdditionalFolder
                        End If
                    End With

                ' Edits the row stored in LastSelectedRow by the right-click that opened this
                ' menu.
                Case "Change path"
                    With dgvAdditionalFolders

                        ' The dialog opens at the row's current path.
                        openFolderDialog.InitialDirectory = .Rows(LastSelectedRow).Cells("Paths").Value

                        DR = openFolderDialog.ShowDialog(Me.Handle)

                        If DR = Windows.Forms.DialogResult.OK Then
                            ' The changed path also becomes the starting point for the next add or
                            ' change.
                            My.Settings.LastSelectedAdditionalFolder = openFolderDialog.SelectedPath
                            .Rows(LastSelectedRow).Cells("Paths").Value = My.Settings.LastSelectedAdditionalFolder
                        End If
                    End With
                ' Deletes the right-clicked row. Later rows shift up by one index.
                Case "Remove path"
                    With dgvAdditionalFolders
                        .Rows.RemoveAt(LastSelectedRow)
                    End With

            End Select


        Catch ex As Exception
            ' A stale LastSelectedRow, for example one beyond the current row count, throws here
            ' and is logged through its stack trace.
            Call DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
    End Sub


End Class
