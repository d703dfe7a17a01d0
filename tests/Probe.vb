Public Class Probe
    <Test> Public Sub Menu()
        Dim Folder = NewFolder("a.txt")
        PCD_PAMSuite_ErrorReportingTool.My.MySettings.Default.LastSelectedAdditionalFolder = Folder
        Dim Form = ShowMainForm()
        Dim Grid = Form.dgvAdditionalFolders
        Grid.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Grid, {New MouseEventArgs(MouseButtons.Right, 1, 50, 30, 0)})
        Console.WriteLine(String.Join(",", Form.taskmenu.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text)))
        AnswerFolderDialog(Sub(d)
                               Console.WriteLine("dialog " & d.GetType().FullName)
                               For Each c As Control In d.Controls
                                   Console.WriteLine(c.GetType().FullName & " " & c.Text)
                               Next
                               d.AcceptButton.PerformClick()
                           End Sub)
        Form.taskmenu.Items(0).PerformClick()
        Console.WriteLine("rows " & Grid.Rows.Count & " " & Grid.Rows(0).Cells("Paths").Value)
    End Sub
End Class
