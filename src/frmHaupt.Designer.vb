<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHaupt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHaupt))
        Me.chkPresetAndMeasureData = New System.Windows.Forms.CheckBox()
        Me.chkPresetAndMeasureSupervisorData = New System.Windows.Forms.CheckBox()
        Me.butCopyAllSelectedData = New System.Windows.Forms.Button()
        Me.CopyStatus = New System.Windows.Forms.StatusStrip()
        Me.ProgressBarStatus = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblCurFile = New System.Windows.Forms.Label()
        Me.chkPresetAndMeasureInspectionPlannerData = New System.Windows.Forms.CheckBox()
        Me.dgvAdditionalFolders = New System.Windows.Forms.DataGridView()
        Me.Paths = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblAdditionalFolders = New System.Windows.Forms.Label()
        Me.taskmenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyStatus.SuspendLayout()
        CType(Me.dgvAdditionalFolders, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkPresetAndMeasureData
        '
        Me.chkPresetAndMeasureData.AutoSize = True
        Me.chkPresetAndMeasureData.Enabled = False
        Me.chkPresetAndMeasureData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPresetAndMeasureData.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPresetAndMeasureData.Location = New System.Drawing.Point(12, 37)
        Me.chkPresetAndMeasureData.Name = "chkPresetAndMeasureData"
        Me.chkPresetAndMeasureData.Size = New System.Drawing.Size(149, 18)
        Me.chkPresetAndMeasureData.TabIndex = 0
        Me.chkPresetAndMeasureData.Text = "Preset And Measure"
        Me.chkPresetAndMeasureData.UseVisualStyleBackColor = True
        '
        'chkPresetAndMeasureSupervisorData
        '
        Me.chkPresetAndMeasureSupervisorData.AutoSize = True
        Me.chkPresetAndMeasureSupervisorData.Enabled = False
        Me.chkPresetAndMeasureSupervisorData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPresetAndMeasureSupervisorData.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPresetAndMeasureSupervisorData.Location = New System.Drawing.Point(12, 63)
        Me.chkPresetAndMeasureSupervisorData.Name = "chkPresetAndMeasureSupervisorData"
        Me.chkPresetAndMeasureSupervisorData.Size = New System.Drawing.Size(226, 18)
        Me.chkPresetAndMeasureSupervisorData.TabIndex = 1
        Me.chkPresetAndMeasureSupervisorData.Text = "Preset And Measure Supervisor"
        Me.chkPresetAndMeasureSupervisorData.UseVisualStyleBackColor = True
        '
        'butCopyAllSelectedData
        '
        Me.butCopyAllSelectedData.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(98, Byte), Integer), CType(CType(156, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.butCopyAllSelectedData.FlatAppearance.BorderSize = 3
        Me.butCopyAllSelectedData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butCopyAllSelectedData.Font = New System.Drawing.Font("Open Sans", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.butCopyAllSelectedData.Location = New System.Drawing.Point(971, 37)
        Me.butCopyAllSelectedData.Name = "butCopyAllSelectedData"
        Me.butCopyAllSelectedData.Size = New System.Drawing.Size(196, 73)
        Me.butCopyAllSelectedData.TabIndex = 2
        Me.butCopyAllSelectedData.Text = "Copy data"
        Me.butCopyAllSelectedData.UseVisualStyleBackColor = True
        '
        'CopyStatus
        '
        Me.CopyStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProgressBarStatus})
        Me.CopyStatus.Location = New System.Drawing.Point(0, 207)
        Me.CopyStatus.Name = "CopyStatus"
        Me.CopyStatus.Size = New System.Drawing.Size(1179, 22)
        Me.CopyStatus.TabIndex = 3
        '
        'ProgressBarStatus
        '
        Me.ProgressBarStatus.AutoSize = False
        Me.ProgressBarStatus.Name = "ProgressBarStatus"
        Me.ProgressBarStatus.Size = New System.Drawing.Size(420, 16)
        Me.ProgressBarStatus.Visible = False
        '
        'lblCurFile
        '
        Me.lblCurFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(63, Byte), Integer), CType(CType(83, Byte), Integer), CType(CType(90, Byte), Integer))
        Me.lblCurFile.Location = New System.Drawing.Point(12, 10)
        Me.lblCurFile.Name = "lblCurFile"
        Me.lblCurFile.Size = New System.Drawing.Size(1155, 23)
        Me.lblCurFile.TabIndex = 4
        Me.lblCurFile.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkPresetAndMeasureInspectionPlannerData
        '
        Me.chkPresetAndMeasureInspectionPlannerData.AutoSize = True
        Me.chkPresetAndMeasureInspectionPlannerData.Enabled = False
        Me.chkPresetAndMeasureInspectionPlannerData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPresetAndMeasureInspectionPlannerData.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPresetAndMeasureInspectionPlannerData.Location = New System.Drawing.Point(12, 90)
        Me.chkPresetAndMeasureInspectionPlannerData.Name = "chkPresetAndMeasureInspectionPlannerData"
        Me.chkPresetAndMeasureInspectionPlannerData.Size = New System.Drawing.Size(282, 18)
        Me.chkPresetAndMeasureInspectionPlannerData.TabIndex = 5
        Me.chkPresetAndMeasureInspectionPlannerData.Text = "Preset And Measure Inspection Planner"
        Me.chkPresetAndMeasureInspectionPlannerData.UseVisualStyleBackColor = True
        '
        'dgvAdditionalFolders
        '
        Me.dgvAdditionalFolders.AllowUserToAddRows = False
        Me.dgvAdditionalFolders.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvAdditionalFolders.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvAdditionalFolders.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAdditionalFolders.ColumnHeadersVisible = False
        Me.dgvAdditionalFolders.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Paths})
        Me.dgvAdditionalFolders.Location = New System.Drawing.Point(12, 140)
        Me.dgvAdditionalFolders.Name = "dgvAdditionalFolders"
        Me.dgvAdditionalFolders.ReadOnly = True
        Me.dgvAdditionalFolders.RowHeadersVisible = False
        Me.dgvAdditionalFolders.Size = New System.Drawing.Size(954, 59)
        Me.dgvAdditionalFolders.TabIndex = 6
        '
        'Paths
        '
        Me.Paths.HeaderText = "Paths"
        Me.Paths.Name = "Paths"
        Me.Paths.ReadOnly = True
        '
        'lblAdditionalFolders
        '
        Me.lblAdditionalFolders.AutoSize = True
        Me.lblAdditionalFolders.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdditionalFolders.Location = New System.Drawing.Point(9, 122)
        Me.lblAdditionalFolders.Name = "lblAdditionalFolders"
        Me.lblAdditionalFolders.Size = New System.Drawing.Size(133, 14)
        Me.lblAdditionalFolders.TabIndex = 7
        Me.lblAdditionalFolders.Text = "Additional Folders"
        '
        'taskmenu
        '
        Me.taskmenu.Font = New System.Drawing.Font("Open Sans", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.taskmenu.Name = "taskmenu"
        Me.taskmenu.Size = New System.Drawing.Size(61, 4)
        '
        'frmHaupt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(19, Byte), Integer), CType(CType(46, Byte), Integer), CType(CType(53, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1179, 229)
        Me.Controls.Add(Me.lblAdditionalFolders)
        Me.Controls.Add(Me.dgvAdditionalFolders)
        Me.Controls.Add(Me.chkPresetAndMeasureInspectionPlannerData)
        Me.Controls.Add(Me.lblCurFile)
        Me.Controls.Add(Me.CopyStatus)
        Me.Controls.Add(Me.butCopyAllSelectedData)
        Me.Controls.Add(Me.chkPresetAndMeasureSupervisorData)
        Me.Controls.Add(Me.chkPresetAndMeasureData)
        Me.Font = New System.Drawing.Font("Open Sans", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmHaupt"
        Me.Text = "FormMain"
        Me.TopMost = True
        Me.CopyStatus.ResumeLayout(False)
        Me.CopyStatus.PerformLayout()
        CType(Me.dgvAdditionalFolders, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkPresetAndMeasureData As System.Windows.Forms.CheckBox
    Friend WithEvents chkPresetAndMeasureSupervisorData As Windows.Forms.CheckBox
    Friend WithEvents butCopyAllSelectedData As Windows.Forms.Button
    Friend WithEvents CopyStatus As StatusStrip
    Friend WithEvents ProgressBarStatus As ToolStripProgressBar
    Friend WithEvents lblCurFile As Label
    Friend WithEvents chkPresetAndMeasureInspectionPlannerData As Windows.Forms.CheckBox
    Friend WithEvents dgvAdditionalFolders As Windows.Forms.DataGridView
    Friend WithEvents lblAdditionalFolders As Windows.Forms.Label
    Friend WithEvents taskmenu As Windows.Forms.ContextMenuStrip
    Friend WithEvents Paths As DataGridViewTextBoxColumn
End Class
