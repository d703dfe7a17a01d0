' Stand-in for 7-Zip's 7za.exe, which the tool starts from its own folder: it turns "\" into "/" in
' its arguments, runs Debian's 7za (package p7zip-full) with them, waits and returns its exit code.
Module Program

    Function Main(ByVal Args As String()) As Integer
        Dim Arguments As New List(Of String)
        For Each Argument As String In Args
            Arguments.Add(Chr(34) & Argument.Replace("\", "/") & Chr(34))
        Next
        Using SevenZip As Process = Process.Start(New ProcessStartInfo("7za", String.Join(" ", Arguments)) With {.UseShellExecute = False})
            SevenZip.WaitForExit()
            Return SevenZip.ExitCode
        End Using
    End Function
End Module
