' Holds module-wide state and helpers that copy files into a temporary folder and pack a folder
' with 7z.exe, plus a fatal error handler. DirDurchsuchen lists files by pattern and drops
' unwanted names and extensions. CopyDataFromFolder uses it to mirror a source tree under a
' temporary folder named after the flattened source path. It records each such root in
' FoldersWithDataForZIPFile and logs overlong paths to FileForPostprocessindData, so both must be
' set up first. Every helper sends exceptions to DebugdateiSchreibenUndSchliessen, which shows a
' shortened trace, logs the full one and ends the application.
Imports System.IO
Imports Engine
Imports Engine_PCDLRN

Module mdlVariablenFunktionen

    ''' <summary>
    ''' Must be opened by the caller before CopyDataFromFolder runs. That method writes a
    ''' tab-separated entry here for each file whose source or destination path is longer than 255
    ''' characters.
    ''' </summary>
    Public FileForPostprocessindData As StreamWriter
    ''' <summary>
    ''' Only declared here, so it must be given a list before CopyDataFromFolder is called. That
    ''' method appends each destination root folder to it once, in the order first met.
    ''' </summary>
    Public FoldersWithDataForZIPFile As List(Of String)
    Public APPSettings As SettingsPaths_
    Public MyPCDMISSettings As New PCDSettings
    Public MyPCDMIS As New PCDMIS
    ''' <summary>
    ''' Both version fields query MyPCDMIS with the last selected folder and differ only in the
    ''' Boolean passed, so they rely on MyPCDMIS being created on the line above.
    ''' </summary>
    Public PCDMISLastUsedVersionString As String = MyPCDMIS.GetLastUsedPCDMISVersion(My.Settings.LastSelectedFolder, True)
    Public PCDMISLastUsedVersion As String = MyPCDMIS.GetLastUsedPCDMISVersion(My.Settings.LastSelectedFolder, False)
    ''' <summary>
    ''' Module fields are initialised in text order, so this line must stay below the one that sets
    ''' PCDMISLastUsedVersionString, and that one below MyPCDMIS.
    ''' </summary>
    Public SettingsHandler As New PcdmisSettings.SettingsHandler(PCDMISLastUsedVersionString)

    ''' <summary>
    ''' Returns the files in strSuchOrdner that match the wildcard pattern strKuerzel, searching
    ''' subfolders only when SearchTopLevelOnly is False. FullName True gives full paths with their
    ''' extension. Otherwise it gives bare file names, without extension unless WithExtension is
    ''' True. A missing folder gives an empty list.
    ''' </summary>
    Public Function DirDurchsuchen(ByVal strPfad As String, ByVal strKuerzel As String, ByVal strSuchOrdner As String,
        Optional FullName As Boolean = False, Optional WithExtension As Boolean = False, Optional SearchTopLevelOnly As Boolean = True) As List(Of String)
        Try
            Dim strDateiname As String, liste As New List(Of String)
            If Directory.Exists(strSuchOrdner) Then
                Select Case SearchTopLevelOnly
                    Case False
                        ' Recursive branch. The four inner blocks differ only in search depth and
                        ' in whether the full path or just the file name is kept.
                        For Each strDateiname In My.Computer.FileSystem.GetFiles(strSuchOrdner, FileIO.SearchOption.SearchAllSubDirectories, strKuerzel)
                            Select Case FullName
                                Case False
                                    Dim NeuerName As String
                                    NeuerName = IO.Path.GetFileName(strDateiname)
                                    ' A name is dropped when its lowercase text contains ^ or ~ or
                                    ' any listed extension string anywhere, not only at the end.
                                    ' For example, Part.prg is kept while ~Part.prg and
                                    ' Part.pdf.prg are dropped.
                                    If NeuerName.ToLower.Contains("^") = False And NeuerName.ToLower.Contains("~") = False _
                                    And NeuerName.ToLower.Contains(".rul") = False And NeuerName.ToLower.Contains(".clr") = False And NeuerName.ToLower.Contains(".pdf") = False _
                                    And NeuerName.ToLower.Contains(".jpg") = False And NeuerName.ToLower.Contains(".bmp") = False And NeuerName.ToLower.Contains(".cad") = False _
                                    And NeuerName.ToLower.Contains(".igs") = False And NeuerName.ToLower.Contains(".iges") = False And NeuerName.ToLower.Contains(".dxf") = False _
                                    And NeuerName.ToLower.Contains(".catpart") = False And NeuerName.ToLower.Contains(".rtp") = False And NeuerName.ToLower.Contains(".lbl") = False And NeuerName.ToLower.Contains(".png") = False Then
                                        Select Case WithExtension
                                            Case False
                                                ' The extension is removed only after filtering, so
                                                ' Part.prg is checked as Part.prg and stored as
                                                ' Part.
                                                NeuerName = IO.Path.GetFileNameWithoutExtension(NeuerName)
                                            Case True
                                        End Select

                                        liste.Add(NeuerName)
                                    End If
                                Case True
                                    Dim NeuerName As String
                                    NeuerName = strDateiname
                                    ' Here the whole path is tested, so a folder in the path whose
                                    ' name holds ~, ^ or one of the extension strings also drops
                                    ' every file under it.
                                    If NeuerName.ToLower.Contains("^") = False And NeuerName.ToLower.Contains("~") = False _
                            And NeuerName.ToLower.Contains(".rul") = False And NeuerName.ToLower.Contains(".clr") = False And NeuerName.ToLower.Contains(".pdf") = False _
                            And NeuerName.ToLower.Contains(".jpg") = False And NeuerName.ToLower.Contains(".bmp") = False And NeuerName.ToLower.Contains(".cad") = False _
                            And NeuerName.ToLower.Contains(".igs") = False And NeuerName.ToLower.Contains(".iges") = False And NeuerName.ToLower.Contains(".dxf") = False _
                            And NeuerName.ToLower.Contains(".catpart") = False And NeuerName.ToLower.Contains(".rtp") = False And NeuerName.ToLower.Contains(".lbl") = False And NeuerName.ToLower.Contains(".png") = False Then
                                        liste.Add(NeuerName)
                                    End If

                            End Select
                        Next
                    Case True
                        ' Same filtering as the recursive branch, limited to files directly inside
                        ' strSuchOrdner.
                        For Each strDateiname In My.Computer.FileSystem.GetFiles(strSuchOrdner, FileIO.SearchOption.SearchTopLevelOnly, strKuerzel)
                            Select Case FullName
                                Case False
                                    Dim NeuerName As String
                                    NeuerName = IO.Path.GetFileName(strDateiname)
                                    If NeuerName.ToLower.Contains("^") = False And NeuerName.ToLower.Contains("~") = False _
                                    And NeuerName.ToLower.Contains(".rul") = False And NeuerName.ToLower.Contains(".clr") = False And NeuerName.ToLower.Contains(".pdf") = False _
                                    And NeuerName.ToLower.Contains(".jpg") = False And NeuerName.ToLower.Contains(".bmp") = False And NeuerName.ToLower.Contains(".cad") = False _
                                    And NeuerName.ToLower.Contains(".igs") = False And NeuerName.ToLower.Contains(".iges") = False And NeuerName.ToLower.Contains(".dxf") = False _
                                    And NeuerName.ToLower.Contains(".catpart") = False And NeuerName.ToLower.Contains(".rtp") = False And NeuerName.ToLower.Contains(".lbl") = False And NeuerName.ToLower.Contains(".png") = False Then
                                        Select Case WithExtension
                                            Case False
                                                NeuerName = IO.Path.GetFileNameWithoutExtension(NeuerName)
                                            Case True
                                        End Select
                                        liste.Add(NeuerName)
                                    End If
                                Case True
                                    Dim NeuerName As String
                                    NeuerName = strDateiname
                                    If NeuerName.ToLower.Contains("^") = False And NeuerName.ToLower.Contains("~") = False _
                            And NeuerName.ToLower.Contains(".rul") = False And NeuerName.ToLower.Contains(".clr") = False And NeuerName.ToLower.Contains(".pdf") = False _
                            And NeuerName.ToLower.Contains(".jpg") = False And NeuerName.ToLower.Contains(".bmp") = False And NeuerName.ToLower.Contains(".cad") = False _
                            And NeuerName.ToLower.Contains(".igs") = False And NeuerName.ToLower.Contains(".iges") = False And NeuerName.ToLower.Contains(".dxf") = False _
                            And NeuerName.ToLower.Contains(".catpart") = False And NeuerName.ToLower.Contains(".rtp") = False And NeuerName.ToLower.Contains(".lbl") = False And NeuerName.ToLower.Contains(".png") = False Then
                                        liste.Add(NeuerName)
                                    End If
                            End Select
                            'Unterverzeichnisse nicht durchsuchen
                        Next
                End Select
                Return liste
            End If
        Catch ex As Exception
            ' The handler ends the application, so the empty list below is in practice returned
            ' only when the folder doesn't exist.
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Shortens each line of a stack trace by dropping directory paths, then shows the result in an
    ''' error box titled with the application version. Returns True once the box has been closed.
    ''' </summary>
    Private Function RemovePathFromString(ByVal MessageString As String) As Boolean
        Try
            Dim MessageList As New List(Of String)
            Dim MessageArray, MessageArray2 As String()
            Dim NewMessageString As String
            MessageArray = Split(MessageString, vbCrLf)
            MessageArray2 = Nothing
            NewMessageString = Nothing
            For i = 0 To MessageArray.Length - 1
                ' A line without a backslash yields a one-element array and is kept unchanged.
                MessageArray2 = Split(MessageArray(i), "\")
                If MessageArray2.Length > 1 Then
                    ' If the text before the first backslash holds ") ", the method signature is
                    ' kept. For example, "   at M.F(String s) in C:\src\m.vb" splits into "   at
                    ' M.F(String s) in C:", "src" and "m.vb", and becomes "   at M.F(String s) in
                    ' m.vb". Without ") ", only the last path segment remains.
                    Select Case Split(MessageArray2(0), ") ").Length > 1
                        Case True
                            MessageList.Add(Split(MessageArray2(0), ") ")(0) & ") in " & MessageArray2(MessageArray2.Length - 1))
                        Case False
                            MessageList.Add(MessageArray2(MessageArray2.Length - 1))
                    End Select
                Else
                    MessageList.Add(MessageArray(i))
                End If
            Next
            For i = 0 To MessageList.Count - 1
                ' The first line is appended without a leading line break; adding to Nothing
                ' yields just that line's text.
                Select Case IsNothing(NewMessageString)
                    Case True
                        NewMessageString += MessageList(i)
                    Case False
                        NewMessageString += vbCrLf & MessageList(i)
                End Select
            Next
            ' The box is modal, so the caller's next steps, such as writing the log, wait until
            ' the user closes it.
            MessageBox.Show(NewMessageString, "Error !                      Version: " & My.Application.Info.Version.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return True
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Turns a path into one folder name: backslashes become double underscores and colons are
    ''' removed, so C:\Data\Probes becomes C__Data__Probes.
    ''' </summary>
    Public Function FolderNameForSafeData(ByVal PathName As String)
        Try
            PathName = PathName.Replace("\", "__")
            PathName = PathName.Replace(":", "")
            Return PathName
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return String.Empty
    End Function

    Public Function SetBackSlashOnEndOfPath(ByVal PathName As String)
        Try
            ' An empty string or Nothing is returned unchanged instead of becoming a lone
            ' separator.
            If PathName <> String.Empty Then
                ' For example, C:\Temp becomes C:\Temp\, while C:\Temp\ is returned as given.
                If Right(PathName, 1) <> IO.Path.DirectorySeparatorChar Then PathName = PathName & IO.Path.DirectorySeparatorChar
                Return PathName
            End If
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return PathName
    End Function

    ''' <summary>
    ''' Runs 7z.exe with its add command to put everything inside FullPathSources into the archive
    ''' FullPathDestinstionFile. A missing executable or any other error goes to the fatal error
    ''' handler.
    ''' </summary>
    Public Function Create7zDataFile(ByVal FullPath7zEXE As String, ByVal FullPathSources As String, ByVal FullPathDestinstionFile As String) As Boolean
        Try
            ' Doubled backslashes in the executable path are collapsed before the existence check,
            ' so the check and the command use the same path.
            FullPath7zEXE = FullPath7zEXE.Replace("\\", "\")
            ' Each path is quoted so that spaces survive. With FullPathSources D:\Tmp\Zip, the
            ' source argument is D:\Tmp\Zip\* in quotes, meaning the folder's content rather than
            ' the folder itself.
            Dim commandLine As String = Chr(34) & FullPath7zEXE & Chr(34) & " a " & Chr(34) & FullPathDestinstionFile & Chr(34) & " " & Chr(34) & FullPathSources & "\*" & Chr(34)
            Dim File7Z As System.IO.FileInfo = New System.IO.FileInfo(FullPath7zEXE)
            If File7Z IsNot Nothing Then
                If File7Z.Exists = False Then
                    Throw New Exception("7z.exe not found: " & FullPath7zEXE)
                End If
            End If
            ' Collapses doubled backslashes in the whole command, so a source ending in a
            ' backslash, such as D:\Tmp\Zip\, still yields D:\Tmp\Zip\* instead of D:\Tmp\Zip\\*.
            commandLine = commandLine.Replace("\\", "\")
            ' Waits for 7z to exit. True means that the archive file exists then; its content is
            ' not checked.
            Shell(commandLine, AppWinStyle.NormalFocus, True)
            Return IO.File.Exists(FullPathDestinstionFile)
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns a file's version text for Area "Version" or its last write time in UTC as text for
    ''' Area "Date". The inner handlers turn a failed lookup into "Couldn't be detected" without
    ''' reaching the fatal handler, and any other Area value returns the same text.
    ''' </summary>
    Public Function ApplicationData(ByVal FileFullName As String, ByVal Area As String) As String
        Try
            Select Case Area
                Case "Version"
                    Try
                        Dim vi As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileFullName)
                        Return vi.FileVersion
                    Catch ex As Exception
                        Return "Couldn't be detected"
                    End Try
                Case "Date"
                    Try
                        ' DateTime.ToString formats the time, so its layout follows the current
                        ' culture.
                        Return My.Computer.FileSystem.GetFileInfo(FileFullName).LastWriteTimeUtc.ToString
                    Catch ex As Exception
                        Return "Couldn't be detected"
                    End Try
            End Select
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return "Couldn't be detected"
    End Function

    ''' <summary>
    ''' Mirrors the files below MainSearchFolder\SubSearchFolder into MYTempFolderForZipData, under
    ''' a folder named after MainSearchFolder, keeping the relative layout and showing progress on
    ''' frmHaupt. Returns True when at least one file was found, and False when none matched or the
    ''' folder is missing.
    ''' </summary>
    Public Function CopyDataFromFolder(ByVal MainSearchFolder As String, ByVal SubSearchFolder As String, ByVal MYTempFolderForZipData As String,
                                       Optional CopyOnlyWithExtention As String = "*.*") As Boolean
        Dim Data As New List(Of String), strFilenameWithOutPath As String = String.Empty, strFilename As String, strFilenameNew As String
        Try
            ' Asks for full recursive paths with extension, so the exclusions in DirDurchsuchen
            ' apply: for example, PDF and image files are never copied.
            Data = DirDurchsuchen("c:\windows\", CopyOnlyWithExtention, SetBackSlashOnEndOfPath(MainSearchFolder) & SubSearchFolder, True, True, False)
            If Data.Count > 0 Then
                frmHaupt.ProgressBarStatus.Value = 0
                frmHaupt.ProgressBarStatus.Maximum = Data.Count
                For i = 0 To Data.Count - 1
                    ' The destination root is the same for every file of one call. With temp
                    ' folder D:\Tmp and MainSearchFolder C:\PCDMIS, it is D:\Tmp\C__PCDMIS.
                    strFilenameWithOutPath = SetBackSlashOnEndOfPath(MYTempFolderForZipData) & FolderNameForSafeData(MainSearchFolder)
                    ' Registers the root only once. The last entry is compared first as a quick
                    ' check, and the whole list is scanned only when that entry differs.
                    Select Case FoldersWithDataForZIPFile.Count
                        Case 0
                            FoldersWithDataForZIPFile.Add(strFilenameWithOutPath)
                        Case Else
                            Select Case FoldersWithDataForZIPFile(FoldersWithDataForZIPFile.Count - 1) = strFilenameWithOutPath
                                Case False
                                    Dim StringExist As Boolean = False
                                    For counter = 0 To FoldersWithDataForZIPFile.Count - 1
                                        If FoldersWithDataForZIPFile(counter) = strFilenameWithOutPath Then StringExist = True
                                    Next
                                    If StringExist = False Then FoldersWithDataForZIPFile.Add(strFilenameWithOutPath)
                            End Select
                    End Select
                    strFilenameWithOutPath = SetBackSlashOnEndOfPath(strFilenameWithOutPath)
                    strFilename = Data(i)
                    ' Only the MainSearchFolder prefix is swapped, so C:\PCDMIS\Probes\a.prb
                    ' becomes D:\Tmp\C__PCDMIS\Probes\a.prb and the subfolder structure is kept.
                    strFilenameNew = strFilename.Replace(SetBackSlashOnEndOfPath(MainSearchFolder), strFilenameWithOutPath)
                    frmHaupt.lblCurFile.Text = Data(i)
                    ' Refresh repaints the label at once instead of waiting for the next paint
                    ' message, so the current file stays visible while the loop runs.
                    frmHaupt.lblCurFile.Refresh()
                    ' Paths over 255 characters are not copied; they are reported to
                    ' FileForPostprocessindData instead.
                    If strFilename.Length <= 255 And strFilenameNew.Length <= 255 Then
                        Try
                            ' Any error while creating the folder or copying is swallowed, so one
                            ' failing file doesn't stop the rest.
                            If Directory.Exists(Path.GetDirectoryName(strFilenameNew)) = False Then MkDir(Path.GetDirectoryName(strFilenameNew))
                            ' If the prefix wasn't found, the new path equals the source, and the
                            ' file is not copied onto itself.
                            If (strFilename <> strFilenameNew) Then File.Copy(strFilename, strFilenameNew, True)
                        Catch ex As Exception
                        End Try
                    Else
                        FileForPostprocessindData.WriteLine("FileCopy" & vbTab & vbTab & "File couldn't be copy, file path to long" & vbCrLf & "Sourcen = " & vbTab &
                                                  strFilename.ToUpper & vbCrLf & "Destination = " & vbTab & strFilenameNew.ToUpper)
                    End If
                    Try
                        ' Setting Value beyond Maximum throws. This guard keeps a progress-bar
                        ' error from ending the copy loop.
                        frmHaupt.ProgressBarStatus.Value += 1
                    Catch ex As Exception
                    End Try
                Next
                Return True
            End If
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Applies a fixed dark colour scheme and Open Sans fonts to a grid. Cells and rows get a dark
    ''' background and 8.25 pt text, headers get a lighter shade and 9.75 pt text, and every text
    ''' colour comes from ForeColor. Alternating rows get their own darker colour only when the flag
    ''' is set.
    ''' </summary>
    Public Function SetDataGridViewColorsFormats(ByRef MyDGV As DataGridView, ByVal ForeColor As Color, ByVal BackgroundColor As Color,
                                                 Optional ByVal UseAlternativeRowDefaultCellStyle As Boolean = False) As Boolean
        Try
            With MyDGV
                .CellBorderStyle = DataGridViewCellBorderStyle.[Single]
                ' The header colours set below take effect only while visual styles for headers
                ' are turned off.
                .EnableHeadersVisualStyles = False
                .BorderStyle = BorderStyle.None
                .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
                .RowHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
                .DefaultCellStyle.BackColor = Color.FromArgb(31, 56, 63)
                .BackgroundColor = BackgroundColor
                .ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(63, 83, 90)
                .RowHeadersDefaultCellStyle.BackColor = Color.FromArgb(63, 83, 90)
                .RowsDefaultCellStyle.BackColor = Color.FromArgb(31, 56, 63)
                .DefaultCellStyle.ForeColor = ForeColor
                .ColumnHeadersDefaultCellStyle.ForeColor = ForeColor
                .RowHeadersDefaultCellStyle.ForeColor = ForeColor
                .RowsDefaultCellStyle.ForeColor = ForeColor
                .Font = New Font("Open Sans", 8.25F, FontStyle.Regular)
                .ColumnHeadersDefaultCellStyle.Font = New Font("Open Sans", 9.75F, FontStyle.Regular)
                .DefaultCellStyle.Font = New Font("Open Sans", 8.25F, FontStyle.Regular)
                .RowHeadersDefaultCellStyle.Font = New Font("Open Sans", 9.75F, FontStyle.Regular)
                .RowsDefaultCellStyle.Font = New Font("Open Sans", 8.25F, FontStyle.Regular)
                .RowTemplate.DefaultCellStyle.Font = New Font("Open Sans", 8.25F, FontStyle.Regular)
                If UseAlternativeRowDefaultCellStyle = True Then
                    .AlternatingRowsDefaultCellStyle.Font = New Font("Open Sans", 8.25F, FontStyle.Regular)
                    .AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(10, 50, 50)
                    .AlternatingRowsDefaultCellStyle.ForeColor = ForeColor
                End If
            End With
            Return True
        Catch ex As Exception
            DebugdateiSchreibenUndSchliessen(ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Groups folder paths and a search order. APPSettings is the module's field of this type, and
    ''' the installation folders are nested in InstallationFolder.
    ''' </summary>
    Public Structure SettingsPaths_
        Public OldFolderAlleUserEinstellungen As String
        Public DocumentsHexagonFolder As String
        Public PCDMIS_Preset_Measure_Files As String
        Public InstallationFolder As InstallationFolders_
        Public FolderWKSExternSetting As String
        Public FolderProbesSetting As String
        Public SearchOrder As String
        Public StartUpPath As String
        Public JSONAppDataFolder As String
        Public JSONProgramDataFolder As String
    End Structure

    Public Structure InstallationFolders_
        Public Supervisor As String
        Public PresetAndMeasure As String
        Public InspectionPlaner As String
    End Structure

    ''' <summary>
    ''' Fatal error handler for every helper in this module. It hides the main form, shows the
    ''' shortened trace, appends the full trace to ProductName.log in the last selected folder, then
    ''' ends the application, so it never returns normally to its caller.
    ''' </summary>
    Public Sub DebugdateiSchreibenUndSchliessen(ByVal Fehler As String)
        frmHaupt.Hide()
        RemovePathFromString(Fehler)

        Dim DateiNr As Integer
        DateiNr = FreeFile()
        ' Append mode creates the log on first use and keeps earlier entries. The folder comes
        ' from the same setting that the version fields use.
        FileOpen(DateiNr, SetBackSlashOnEndOfPath(My.Settings.LastSelectedFolder) & My.Application.Info.ProductName & ".log", OpenMode.Append)
        Dim Datum, Zeit, Produkt, Version As String
        Datum = Format(Today, "dd.MM.yyyy")
        Zeit = Format(TimeOfDay, "HH:mm:ss")
        Produkt = My.Application.Info.ProductName
        Version = My.Application.Info.Version.ToString

        ' The header line is the date as dd.MM.yyyy, ten spaces, the time as HH:mm:ss, ten spaces,
        ' the product name, ten spaces, then "Version " followed by the version number.
        Dim FirstLine As String = String.Format("{0}{2}{1}{2}{3}{2}{4}{5}", Datum, Zeit, "          ", Produkt, "Version ", Version)
        PrintLine(DateiNr, FirstLine)
        PrintLine(DateiNr, Fehler)
        ' The file is closed before End, which stops the process at once without running any
        ' further code in the callers.
        FileClose(DateiNr)
        End
    End Sub


End Module
