' Stand-in for the maker's Engine library, which can't be had: the members that the tool calls,
' doing their work with the framework. The first argument of each call, the folder the library
' may note its own errors in, is not used.
Namespace Engine

    Public Class Applications

        Public Function GetOSVersion(ByVal LogFolder As String) As String
            Return Environment.OSVersion.VersionString
        End Function
    End Class

    Public Class UserAccessRights

        Public Sub New(ByVal LogFolder As String)
        End Sub

        ''' <summary>
        ''' Checks a right on a folder, or on a file for "FileRead": "FileRead" lists the folder or
        ''' opens the file, "FileWrite" creates and removes a file in the folder, "FolderDelete"
        ''' needs the folder and a parent that can be written. Anything else gives False.
        ''' </summary>
        Public Function DirectoryPermissionsExist(ByVal LogFolder As String, ByVal Path As String, ByVal Right As String) As Boolean
            Try
                Select Case Right
                    Case "FileRead"
                        If Directory.Exists(Path) Then
                            Directory.GetFileSystemEntries(Path)
                            Return True
                        End If
                        If File.Exists(Path) Then
                            File.OpenRead(Path).Close()
                            Return True
                        End If
                    Case "FileWrite"
                        If Directory.Exists(Path) Then
                            Dim TestFile As String = IO.Path.Combine(Path, IO.Path.GetRandomFileName())
                            File.Create(TestFile).Close()
                            File.Delete(TestFile)
                            Return True
                        End If
                    Case "FolderDelete"
                        Dim Parent As DirectoryInfo = New DirectoryInfo(Path).Parent
                        Return Directory.Exists(Path) AndAlso Parent IsNot Nothing AndAlso DirectoryPermissionsExist(LogFolder, Parent.FullName, "FileWrite")
                End Select
            Catch ex As Exception
            End Try
            Return False
        End Function

        ''' <summary>
        ''' True when the key, given by its full path such as "HKEY_CLASSES_ROOT\Name\", exists and
        ''' opens for writing.
        ''' </summary>
        Public Function WritePermissionsForRegistryExist(ByVal LogFolder As String, ByVal KeyPath As String) As Boolean
            Try
                Dim Parts As String() = KeyPath.TrimEnd("\"c).Split(New Char() {"\"c}, 2)
                Dim Hive As RegistryKey
                Select Case Parts(0).ToUpper
                    Case "HKEY_CLASSES_ROOT" : Hive = Registry.ClassesRoot
                    Case "HKEY_CURRENT_USER" : Hive = Registry.CurrentUser
                    Case "HKEY_LOCAL_MACHINE" : Hive = Registry.LocalMachine
                    Case "HKEY_USERS" : Hive = Registry.Users
                    Case "HKEY_CURRENT_CONFIG" : Hive = Registry.CurrentConfig
                    Case Else : Return False
                End Select
                If Parts.Length < 2 Then Return False
                Using Key As RegistryKey = Hive.OpenSubKey(Parts(1), True)
                    Return Key IsNot Nothing
                End Using
            Catch ex As Exception
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Shows WinForms' folder dialog owned by the window of OwnerHandle, starting at
    ''' InitialDirectory; on OK SelectedPath holds the chosen folder.
    ''' </summary>
    Public Class OpenFolderDialog

        Public Property InitialDirectory As String
        Public Property SelectedPath As String

        Public Function ShowDialog(ByVal OwnerHandle As IntPtr) As DialogResult
            Using Dialog As New FolderBrowserDialog()
                Dialog.SelectedPath = InitialDirectory
                Dim Result As DialogResult = Dialog.ShowDialog(Control.FromHandle(OwnerHandle))
                If Result = DialogResult.OK Then SelectedPath = Dialog.SelectedPath
                Return Result
            End Using
        End Function
    End Class
End Namespace
