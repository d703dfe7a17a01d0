''' <summary>The rules that the copy job rests on.</summary>
Public Class RulesTests

    <Test>
    Public Sub DirDurchsuchenLeavesOutMarkedNamesAndListedExtensions()
        ' a.txt is plain, b^.txt and c~.txt carry marks in their names, d.pdf has another
        ' extension and e.txt sits one level down. The assertions show that only a and e are ever
        ' returned.
        Dim Folder As String = NewFolder("a.txt", "b^.txt", "c~.txt", "d.pdf", "sub/e.txt")
        ' Results are sorted so that the order DirDurchsuchen returns them in does not matter.
        Dim Names = Function(FullName As Boolean, WithExtension As Boolean, TopLevelOnly As Boolean) _
            mdlVariablenFunktionen.DirDurchsuchen("", "*.*", Folder, FullName, WithExtension, TopLevelOnly).OrderBy(Function(Name) Name).ToArray()

        ' Top level only, with full paths: a.txt is the only file kept.
        Assert.That(Names(True, True, True), [Is].EqualTo({Path.Combine(Folder, "a.txt")}))
        Assert.That(Names(True, True, False), [Is].EqualTo({Path.Combine(Folder, "a.txt"), Path.Combine(Folder, "sub", "e.txt")}))
        ' Without full names or extensions, a.txt and sub/e.txt shrink to "a" and "e".
        Assert.That(Names(False, False, False), [Is].EqualTo({"a", "e"}))
        Assert.That(Names(False, True, True), [Is].EqualTo({"a.txt"}))
        ' A folder that does not exist gives an empty result rather than an exception.
        Assert.That(mdlVariablenFunktionen.DirDurchsuchen("", "*.*", Path.Combine(Folder, "missing")), [Is].Empty)
    End Sub

    <Test>
    Public Sub FolderNameForSafeDataFlattensAPath()
        ' The drive colon and each backslash leave double underscores between the parts.
        Assert.That(mdlVariablenFunktionen.FolderNameForSafeData("C:\Data\X"), [Is].EqualTo("C__Data__X"))
    End Sub

    <Test>
    Public Sub ApplicationDataReadsVersionAndDateOnly()
        Dim File As String = GetType(Assert).Assembly.Location
        Assert.That(mdlVariablenFunktionen.ApplicationData(File, "Version"), [Is].EqualTo(FileVersionInfo.GetVersionInfo(File).FileVersion))
        ' The date is the last write time in UTC, formatted with the current culture's default
        ' format.
        Assert.That(mdlVariablenFunktionen.ApplicationData(File, "Date"), [Is].EqualTo(IO.File.GetLastWriteTimeUtc(File).ToString))
        ' A key other than "Version" or "Date" gives the same fallback text as a missing file.
        Assert.That(mdlVariablenFunktionen.ApplicationData(File, "Size"), [Is].EqualTo("Couldn't be detected"))
        Assert.That(mdlVariablenFunktionen.ApplicationData(File & ".missing", "Version"), [Is].EqualTo("Couldn't be detected"))
    End Sub

    <Test>
    Public Sub CopyDataFromFolderReportsPathsOver255CharactersInsteadOfCopying()
        ' The 220-character name still fits in the source folder. The copy's path also adds the
        ' staging folder and the flattened source name, which pushes it past 255 characters.
        Dim LongName As String = New String("x"c, 216) & ".txt"
        Dim Source As String = NewFolder("a.txt", LongName)
        Dim Target As String = Path.Combine(NewFolder(), "staging")
        Dim Report As String = Path.Combine(NewFolder(), "Permissions.dat")
        ' CopyDataFromFolder writes into this shared module state, so the test sets both values
        ' fresh.
        mdlVariablenFunktionen.FoldersWithDataForZIPFile = New List(Of String)
        mdlVariablenFunktionen.FileForPostprocessindData = New StreamWriter(Report)
        Try
            ' The call still returns True when one file is skipped.
            Assert.That(mdlVariablenFunktionen.CopyDataFromFolder(Source, "", Target))
        Finally
            ' Closing flushes the writer so the report can be read below.
            mdlVariablenFunktionen.FileForPostprocessindData.Close()
        End Try

        Dim Copied As String = Target & Path.DirectorySeparatorChar & mdlVariablenFunktionen.FolderNameForSafeData(Source)
        Assert.That(File.Exists(Path.Combine(Copied, "a.txt")))
        Assert.That(File.Exists(Path.Combine(Copied, LongName)), [Is].False)
        ' The skipped file is named in upper case after "FileCopy" and two tabs.
        Assert.That(File.ReadAllText(Report), Does.StartWith("FileCopy" & vbTab & vbTab & "File couldn't be copy, file path to long").And.Contains(LongName.ToUpper))
    End Sub
End Class
