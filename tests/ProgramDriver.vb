Imports System.Reflection

''' <summary>
''' Runs the program for the tests: in this process through its own start (MyApplication), or as
''' the built exe under the X display, driven with xdotool like a user.
''' </summary>
Public Module ProgramDriver

    Public ReadOnly ProgramFolder As String = Path.GetFullPath(Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "src", "bin", New DirectoryInfo(TestContext.CurrentContext.TestDirectory).Parent.Name, "net48"))
    Public Const MainWindow As String = "^PCDPAMSuiteErrorReportingTool Version"

    Public Function NewFolder(ParamArray Files As String()) As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        For Each File As String In Files
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, File)))
            IO.File.WriteAllText(Path.Combine(Folder, File), File)
        Next
        Return Folder
    End Function

    ''' <summary>The main form as the program's start makes it, shown so that it loads.</summary>
    Public Function ShowMainForm() As frmHaupt
        Dim App As New PCD_PAMSuite_ErrorReportingTool.My.MyApplication()
        App.GetType().GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(App, Nothing)
        Dim Form As frmHaupt = PCD_PAMSuite_ErrorReportingTool.My.MyProject.Forms.frmHaupt
        Form.Show()
        Return Form
    End Function

    ''' <summary>Answers the next folder dialog of this process with Answer, once it is shown.</summary>
    Public Sub AnswerFolderDialog(ByVal Answer As Action(Of Form))
        Dim Timer As New Timer With {.Interval = 200}
        AddHandler Timer.Tick, Sub()
                                   For Each Dialog As Form In Application.OpenForms
                                       If Dialog.Text = "Browse For Folder" AndAlso Dialog.Visible Then
                                           Timer.Dispose()
                                           Answer(Dialog)
                                           Return
                                       End If
                                   Next
                               End Sub
        Timer.Start()
    End Sub

    Public Function Run(ByVal FileName As String, ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Started As Process = Process.Start(Info)
            Dim Output As String = Started.StandardOutput.ReadToEnd()
            Started.WaitForExit()
            Return Output
        End Using
    End Function

    Public Function StartProgram(Optional ByVal SearchPath As String = Nothing) As Process
        ' Sends the X server what this process still holds back, such as the closing of the
        ' windows of its own forms, which have the same names.
        Application.DoEvents()
        Dim Info As New ProcessStartInfo("mono", Chr(34) & Path.Combine(ProgramFolder, "PCDPAMSuiteErrorReportingTool.exe") & Chr(34)) With {.UseShellExecute = False, .WorkingDirectory = ProgramFolder}
        If SearchPath IsNot Nothing Then Info.EnvironmentVariables("PATH") = SearchPath
        Return Process.Start(Info)
    End Function

    ''' <summary>The first X window whose name fits Pattern, once it is shown, waiting up to 60 seconds for it.</summary>
    Public Function WaitForWindow(ByVal Pattern As String) As String
        For Attempt As Integer = 1 To 60
            Dim Found As String = Run("xdotool", "search --onlyvisible --name '" & Pattern & "'").Trim()
            Threading.Thread.Sleep(1000)
            If Found <> "" Then Return Found.Split(ControlChars.Lf)(0)
        Next
        Throw New TimeoutException("No window " & Pattern)
    End Function

    Public Sub Click(ByVal Window As String, Optional ByVal X As Integer = 10, Optional ByVal Y As Integer = 10, Optional ByVal Button As Integer = 1)
        Run("xdotool", String.Format("mousemove --window {0} {1} {2} click {3}", Window, X, Y, Button))
        Threading.Thread.Sleep(1000)
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal Name As IntPtr) As IntPtr
    Private Declare Function XInternAtom Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Name As String, ByVal OnlyIfExists As Boolean) As Long
    Private Declare Function XSendEvent Lib "libX11.so.6" (ByVal Display As IntPtr, ByVal Window As Long, ByVal Propagate As Boolean, ByVal Mask As Long, ByVal XEvent As Long()) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal Display As IntPtr) As Integer

    ''' <summary>Closes a window as a window manager's close button does (WM_DELETE_WINDOW).</summary>
    Public Sub CloseWindow(ByVal Window As String)
        Dim Display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim ClientMessage(23) As Long
        ClientMessage(0) = 33
        ClientMessage(3) = Display.ToInt64()
        ClientMessage(4) = CLng(Window)
        ClientMessage(5) = XInternAtom(Display, "WM_PROTOCOLS", False)
        ClientMessage(6) = 32
        ClientMessage(7) = XInternAtom(Display, "WM_DELETE_WINDOW", False)
        XSendEvent(Display, CLng(Window), False, 0, ClientMessage)
        XCloseDisplay(Display)
    End Sub
End Module
