Imports PCD_PAMSuite_ErrorReportingTool.My

''' <summary>The grid's right-click menu for additional folders, and the folders remembered between runs.</summary>
Public Class AdditionalFoldersTests

    ''' <summary>Right-clicks the grid at X, Y and returns the captions of the menu it offers.</summary>
    Private Function RightClick(ByVal Form As frmHaupt, ByVal X As Integer, ByVal Y As Integer) As String()
        ' OnMouseDown is protected, so it is called through reflection to feed the grid a
        ' right-click at X, Y without a real pointer.
        Form.dgvAdditionalFolders.GetType().GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(Form.dgvAdditionalFolders, {New MouseEventArgs(MouseButtons.Right, 1, X, Y, 0)})
        ' The captions come back in menu order, so each assertion checks both which items the
        ' click offered and their order.
        Return Form.taskmenu.Items.Cast(Of ToolStripItem).Select(Function(Item) Item.Text).ToArray()
    End Function

    Private Sub ChooseInDialog(ByVal Form As frmHaupt, ByVal Caption As String, ByVal Answer As Action(Of Form))
        ' The answer has to be armed first, because the clicked item shows a modal dialog and
        ' PerformClick does not return until that dialog is closed. The polling timer then ticks
        ' inside the dialog's own message loop.
        AnswerFolderDialog(Answer)
        ' A click on an item closes the menu, then runs the item.
        Form.taskmenu.Close()
        Form.taskmenu.Items.Cast(Of ToolStripItem).Single(Function(Item) Item.Text = Caption).PerformClick()
    End Sub

    Private Function Rows(ByVal Form As frmHaupt) As Object()
        ' Reads the "Paths" cell of each row in display order, so an empty grid gives an empty
        ' array.
        Return Form.dgvAdditionalFolders.Rows.Cast(Of DataGridViewRow).Select(Function(Row) Row.Cells("Paths").Value).ToArray()
    End Function

    ''' <summary>Chooses the dialog's second folder, "Personal", which is the home folder.</summary>
    Private ReadOnly ChooseHome As Action(Of Form) = Sub(Dialog)
                                                          ' Single throws unless the dialog holds exactly one
                                                          ' TreeView.
                                                          Dim Tree As TreeView = Dialog.Controls.OfType(Of TreeView).Single()
                                                          Tree.SelectedNode = Tree.Nodes(0).Nodes(0)
                                                          Dialog.AcceptButton.PerformClick()
                                                      End Sub

    <Test>
    Public Sub MenuAddsChangesAndRemovesPaths()
        Dim Home As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' NewFolder also creates the "sub" folder that holds a.txt, so the dialog below has an
        ' existing folder to start at.
        Dim Folder As String = NewFolder("sub/a.txt")
        ' The add dialog starts at this folder, so accepting it unchanged must add exactly
        ' "<Folder>/sub".
        MySettings.Default.LastSelectedAdditionalFolder = Path.Combine(Folder, "sub")
        Dim Form As frmHaupt = ShowMainForm()
        Try
            ' Five pixels above the bottom edge is below the only row's place, so the click lands
            ' where there is no row and only "Add path" may be offered.
            Dim EmptySpot As Integer = Form.dgvAdditionalFolders.Height - 5
            Assert.That(RightClick(Form, 5, EmptySpot), [Is].EqualTo({"Add path"}))
            ChooseInDialog(Form, "Add path", Sub(Dialog) Dialog.AcceptButton.PerformClick())
            Assert.That(Rows(Form), [Is].EqualTo({Path.Combine(Folder, "sub")}))

            ' The first row's first cell, with 5 pixels added so the click falls inside it.
            Dim Cell As Drawing.Rectangle = Form.dgvAdditionalFolders.GetCellDisplayRectangle(0, 0, False)
            Assert.That(RightClick(Form, Cell.X + 5, Cell.Y + 5), [Is].EqualTo({"Change path", "Remove path"}))
            ChooseInDialog(Form, "Change path", ChooseHome)
            Assert.That(Rows(Form), [Is].EqualTo({Home}))

            ' The menu is opened again on the same row, which now holds the home folder, so that
            ' "Remove path" acts on it.
            RightClick(Form, Cell.X + 5, Cell.Y + 5)
            ' Removing is expected to show no dialog, so no answer is given.
            ChooseInDialog(Form, "Remove path", Nothing)
            Assert.That(Rows(Form), [Is].Empty)
        Finally
            ' The form is closed even when an assertion fails.
            Form.Close()
        End Try
    End Sub

    <Test>
    Public Sub ClosingTheWindowRemembersTheFoldersForTheNextRun()
        Dim Output As String = NewFolder()
        MySettings.Default.LastSelectedFolder = Output
        MySettings.Default.LastSelectedAdditionalFolder = NewFolder()
        Dim Form As frmHaupt = ShowMainForm()
        RightClick(Form, 5, Form.dgvAdditionalFolders.Height - 5)
        ' Choosing the home folder makes it the last selected additional folder before the window
        ' closes.
        ChooseInDialog(Form, "Add path", ChooseHome)
        Form.Close()

        ' The next run reads the settings from where the closing wrote them.
        MySettings.Default.LastSelectedFolder = String.Empty
        MySettings.Default.LastSelectedAdditionalFolder = String.Empty
        ' Both values are blanked first, so they can only come back if closing the form saved
        ' them.
        MySettings.Default.Reload()
        Assert.That(MySettings.Default.LastSelectedFolder, [Is].EqualTo(Output))
        Form = ShowMainForm()
        Try
            RightClick(Form, 5, Form.dgvAdditionalFolders.Height - 5)
            ' Accepting the dialog as opened adds the folder it started at, which proves that the
            ' home folder was remembered.
            ChooseInDialog(Form, "Add path", Sub(Dialog) Dialog.AcceptButton.PerformClick())
            Assert.That(Rows(Form), [Is].EqualTo({Environment.GetFolderPath(Environment.SpecialFolder.Personal)}))
        Finally
            Form.Close()
        End Try
    End Sub
End Class
