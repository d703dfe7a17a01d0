''' <summary>The start job: the main form shows which products are installed.</summary>
Public Class StartTests

    <Test>
    Public Sub FoundProductIsEnabledCheckedAndShowsVersionAndDate()
        Dim Folder As String = NewFolder()
        Dim Exe As String = Path.Combine(Folder, "PCDMIS_Preset & Measure.exe")
        ' The NUnit assembly is copied in so that the fake exe carries real version information.
        File.Copy(GetType(Assert).Assembly.Location, Exe)
        ' Program settings in the registry tell the main form where Preset And Measure is
        ' installed.
        SaveSetting("PCDMIS_Preset & Measure", "Startup", "Path", Folder)
        Dim Form As frmHaupt = ShowMainForm()
        Try
            Assert.That(Form.chkPresetAndMeasureData.Enabled And Form.chkPresetAndMeasureData.Checked)
            ' The caption is padded with spaces and shows the file version and the last write date
            ' in UTC as dd.MM.yyyy.
            Assert.That(Form.chkPresetAndMeasureData.Text, [Is].EqualTo("Preset And Measure                    Version: " &
                FileVersionInfo.GetVersionInfo(Exe).FileVersion & " (" & File.GetLastWriteTimeUtc(Exe).ToString("dd.MM.yyyy") & ") data"))
            Assert.That(Form.butCopyAllSelectedData.Enabled)
        Finally
            Form.Close()
        End Try
    End Sub

    <Test>
    Public Sub NoProductFoundLeavesEverythingDisabled()
        ' The stored path points to a folder that does not exist, so no product is found.
        SaveSetting("PCDMIS_Preset & Measure", "Startup", "Path", Path.Combine(NewFolder(), "missing"))
        Dim Form As frmHaupt = ShowMainForm()
        Try
            ' With Or, any one enabled control makes the assertion fail.
            Assert.That(Form.chkPresetAndMeasureData.Enabled Or Form.chkPresetAndMeasureSupervisorData.Enabled Or
                        Form.chkPresetAndMeasureInspectionPlannerData.Enabled Or Form.butCopyAllSelectedData.Enabled, [Is].False)
        Finally
            Form.Close()
        End Try
    End Sub
End Class
