' Stand-in for the maker's Engine_PCDLRN and PcdmisSettings libraries, which can't be had: the
' members that the tool calls. The measuring software keeps a folder per version under
' LocalApplicationData\Hexagon\PC-DMIS and its settings in the registry under
' Software\Hexagon\PC-DMIS\<version>. The first argument of each call, the folder the library may
' note its own errors in, is not used.
Namespace Engine_PCDLRN

    Public Class PCDMIS

        ''' <summary>
        ''' The version folder written most recently, as its name ("2019 R2") or, with
        ''' AsVersionString False, with " R" as "." ("2019.2"); String.Empty when there is none.
        ''' </summary>
        Public Function GetLastUsedPCDMISVersion(ByVal LogFolder As String, ByVal AsVersionString As Boolean) As String
            Dim VersionsFolder As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Hexagon", "PC-DMIS"))
            If Not VersionsFolder.Exists Then Return String.Empty
            Dim Newest As DirectoryInfo = Nothing
            For Each Folder As DirectoryInfo In VersionsFolder.GetDirectories()
                If Newest Is Nothing OrElse Folder.LastWriteTimeUtc > Newest.LastWriteTimeUtc Then Newest = Folder
            Next
            If Newest Is Nothing Then Return String.Empty
            If AsVersionString Then Return Newest.Name
            Return Newest.Name.Replace(" R", ".")
        End Function
    End Class

    Public Class PCDSettings

        ''' <summary>
        ''' Reads value Key of HKEY_(Hive)\Software\Hexagon\PC-DMIS\(last used version)\(Section).
        ''' Found: Value is set and True returned; missing: False, Value untouched.
        ''' </summary>
        Public Function GetPcdmisSetting(ByVal LogFolder As String, ByVal Hive As String, ByVal Section As String, ByVal Key As String, ByRef Value As String) As Boolean
            Dim Version As String = New PCDMIS().GetLastUsedPCDMISVersion(LogFolder, True)
            Dim Found As Object = Registry.GetValue("HKEY_" & Hive & "\Software\Hexagon\PC-DMIS\" & Version & "\" & Section, Key, Nothing)
            If Found Is Nothing Then Return False
            Value = Found.ToString
            Return True
        End Function
    End Class
End Namespace

Namespace PcdmisSettings

    Public Class SettingsHandler

        Public Sub New(ByVal VersionString As String)
        End Sub
    End Class
End Namespace
