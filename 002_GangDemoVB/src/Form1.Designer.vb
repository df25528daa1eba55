<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Me.statusBar = New System.Windows.Forms.StatusStrip
    Me.label1 = New System.Windows.Forms.ToolStripStatusLabel
    Me.GroupBox1 = New System.Windows.Forms.GroupBox
    Me.btnInitChannel = New System.Windows.Forms.Button
    Me.btnGetProgIDs = New System.Windows.Forms.Button
    Me.btnAbortAll = New System.Windows.Forms.Button
    Me.GroupBox2 = New System.Windows.Forms.GroupBox
    Me.btnGetFuses = New System.Windows.Forms.Button
    Me.btnVerifyAll = New System.Windows.Forms.Button
    Me.btnProgDevice = New System.Windows.Forms.Button
    Me.btnTargetVoltage = New System.Windows.Forms.Button
    Me.btnEraseDevice = New System.Windows.Forms.Button
    Me.btnOpenAFile = New System.Windows.Forms.Button
    Me.btnGetFiles = New System.Windows.Forms.Button
    Me.comboBoxFiles = New System.Windows.Forms.ComboBox
    Me.TimerProgStatus = New System.Windows.Forms.Timer(Me.components)
    Me.Memo = New System.Windows.Forms.TextBox
    Me.btnDeleteFile = New System.Windows.Forms.Button
    Me.GroupBox3 = New System.Windows.Forms.GroupBox
    Me.GroupBox4 = New System.Windows.Forms.GroupBox
    Me.OpenDialog1 = New System.Windows.Forms.OpenFileDialog
    Me.btnDownloadFile = New System.Windows.Forms.Button
    Me.btnGetProjParams = New System.Windows.Forms.Button
    Me.cbDownOverFlash = New System.Windows.Forms.CheckBox
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label3 = New System.Windows.Forms.Label
    Me.edDownOverFlash = New System.Windows.Forms.TextBox
    Me.edSerial = New System.Windows.Forms.TextBox
    Me.statusBar.SuspendLayout()
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.GroupBox3.SuspendLayout()
    Me.GroupBox4.SuspendLayout()
    Me.SuspendLayout()
    '
    'statusBar
    '
    Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.label1})
    Me.statusBar.Location = New System.Drawing.Point(0, 689)
    Me.statusBar.Name = "statusBar"
    Me.statusBar.Size = New System.Drawing.Size(607, 22)
    Me.statusBar.TabIndex = 0
    '
    'label1
    '
    Me.label1.Name = "label1"
    Me.label1.Size = New System.Drawing.Size(0, 17)
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.GroupBox4)
    Me.GroupBox1.Controls.Add(Me.GroupBox3)
    Me.GroupBox1.Controls.Add(Me.btnInitChannel)
    Me.GroupBox1.Controls.Add(Me.btnGetProgIDs)
    Me.GroupBox1.Controls.Add(Me.btnAbortAll)
    Me.GroupBox1.Controls.Add(Me.GroupBox2)
    Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(579, 289)
    Me.GroupBox1.TabIndex = 1
    Me.GroupBox1.TabStop = False
    '
    'btnInitChannel
    '
    Me.btnInitChannel.Location = New System.Drawing.Point(272, 19)
    Me.btnInitChannel.Name = "btnInitChannel"
    Me.btnInitChannel.Size = New System.Drawing.Size(100, 23)
    Me.btnInitChannel.TabIndex = 3
    Me.btnInitChannel.Text = "InitChannel"
    Me.btnInitChannel.UseVisualStyleBackColor = True
    '
    'btnGetProgIDs
    '
    Me.btnGetProgIDs.Location = New System.Drawing.Point(147, 19)
    Me.btnGetProgIDs.Name = "btnGetProgIDs"
    Me.btnGetProgIDs.Size = New System.Drawing.Size(100, 23)
    Me.btnGetProgIDs.TabIndex = 2
    Me.btnGetProgIDs.Text = "GetProgIDs"
    Me.btnGetProgIDs.UseVisualStyleBackColor = True
    '
    'btnAbortAll
    '
    Me.btnAbortAll.Location = New System.Drawing.Point(27, 19)
    Me.btnAbortAll.Name = "btnAbortAll"
    Me.btnAbortAll.Size = New System.Drawing.Size(100, 23)
    Me.btnAbortAll.TabIndex = 1
    Me.btnAbortAll.Text = "Restart All"
    Me.btnAbortAll.UseVisualStyleBackColor = True
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.btnDeleteFile)
    Me.GroupBox2.Controls.Add(Me.btnGetFuses)
    Me.GroupBox2.Controls.Add(Me.btnVerifyAll)
    Me.GroupBox2.Controls.Add(Me.btnProgDevice)
    Me.GroupBox2.Controls.Add(Me.btnTargetVoltage)
    Me.GroupBox2.Controls.Add(Me.btnEraseDevice)
    Me.GroupBox2.Controls.Add(Me.btnOpenAFile)
    Me.GroupBox2.Controls.Add(Me.btnGetFiles)
    Me.GroupBox2.Controls.Add(Me.comboBoxFiles)
    Me.GroupBox2.Location = New System.Drawing.Point(6, 62)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(567, 110)
    Me.GroupBox2.TabIndex = 0
    Me.GroupBox2.TabStop = False
    '
    'btnGetFuses
    '
    Me.btnGetFuses.Location = New System.Drawing.Point(383, 77)
    Me.btnGetFuses.Name = "btnGetFuses"
    Me.btnGetFuses.Size = New System.Drawing.Size(100, 23)
    Me.btnGetFuses.TabIndex = 7
    Me.btnGetFuses.Text = "GetFuses"
    Me.btnGetFuses.UseVisualStyleBackColor = True
    '
    'btnVerifyAll
    '
    Me.btnVerifyAll.Location = New System.Drawing.Point(383, 48)
    Me.btnVerifyAll.Name = "btnVerifyAll"
    Me.btnVerifyAll.Size = New System.Drawing.Size(100, 23)
    Me.btnVerifyAll.TabIndex = 6
    Me.btnVerifyAll.Text = "VerifyAll"
    Me.btnVerifyAll.UseVisualStyleBackColor = True
    '
    'btnProgDevice
    '
    Me.btnProgDevice.Location = New System.Drawing.Point(383, 19)
    Me.btnProgDevice.Name = "btnProgDevice"
    Me.btnProgDevice.Size = New System.Drawing.Size(100, 23)
    Me.btnProgDevice.TabIndex = 5
    Me.btnProgDevice.Text = "Program"
    Me.btnProgDevice.UseVisualStyleBackColor = True
    '
    'btnTargetVoltage
    '
    Me.btnTargetVoltage.Location = New System.Drawing.Point(266, 48)
    Me.btnTargetVoltage.Name = "btnTargetVoltage"
    Me.btnTargetVoltage.Size = New System.Drawing.Size(100, 23)
    Me.btnTargetVoltage.TabIndex = 4
    Me.btnTargetVoltage.Text = "GetTargetVoltage"
    Me.btnTargetVoltage.UseVisualStyleBackColor = True
    '
    'btnEraseDevice
    '
    Me.btnEraseDevice.Location = New System.Drawing.Point(266, 19)
    Me.btnEraseDevice.Name = "btnEraseDevice"
    Me.btnEraseDevice.Size = New System.Drawing.Size(100, 23)
    Me.btnEraseDevice.TabIndex = 3
    Me.btnEraseDevice.Text = "EraseDevice"
    Me.btnEraseDevice.UseVisualStyleBackColor = True
    '
    'btnOpenAFile
    '
    Me.btnOpenAFile.Location = New System.Drawing.Point(141, 19)
    Me.btnOpenAFile.Name = "btnOpenAFile"
    Me.btnOpenAFile.Size = New System.Drawing.Size(100, 23)
    Me.btnOpenAFile.TabIndex = 2
    Me.btnOpenAFile.Text = "OpenAFile"
    Me.btnOpenAFile.UseVisualStyleBackColor = True
    '
    'btnGetFiles
    '
    Me.btnGetFiles.Location = New System.Drawing.Point(21, 19)
    Me.btnGetFiles.Name = "btnGetFiles"
    Me.btnGetFiles.Size = New System.Drawing.Size(100, 23)
    Me.btnGetFiles.TabIndex = 1
    Me.btnGetFiles.Text = "GetFiles"
    Me.btnGetFiles.UseVisualStyleBackColor = True
    '
    'comboBoxFiles
    '
    Me.comboBoxFiles.FormattingEnabled = True
    Me.comboBoxFiles.Location = New System.Drawing.Point(21, 48)
    Me.comboBoxFiles.Name = "comboBoxFiles"
    Me.comboBoxFiles.Size = New System.Drawing.Size(100, 21)
    Me.comboBoxFiles.TabIndex = 0
    '
    'TimerProgStatus
    '
    Me.TimerProgStatus.Interval = 150
    '
    'Memo
    '
    Me.Memo.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Memo.Location = New System.Drawing.Point(12, 307)
    Me.Memo.MaxLength = 32768
    Me.Memo.Multiline = True
    Me.Memo.Name = "Memo"
    Me.Memo.Size = New System.Drawing.Size(579, 379)
    Me.Memo.TabIndex = 2
    '
    'btnDeleteFile
    '
    Me.btnDeleteFile.Location = New System.Drawing.Point(141, 48)
    Me.btnDeleteFile.Name = "btnDeleteFile"
    Me.btnDeleteFile.Size = New System.Drawing.Size(100, 23)
    Me.btnDeleteFile.TabIndex = 8
    Me.btnDeleteFile.Text = "DeleteFile"
    Me.btnDeleteFile.UseVisualStyleBackColor = True
    '
    'GroupBox3
    '
    Me.GroupBox3.Controls.Add(Me.btnGetProjParams)
    Me.GroupBox3.Controls.Add(Me.btnDownloadFile)
    Me.GroupBox3.Location = New System.Drawing.Point(6, 178)
    Me.GroupBox3.Name = "GroupBox3"
    Me.GroupBox3.Size = New System.Drawing.Size(366, 100)
    Me.GroupBox3.TabIndex = 4
    Me.GroupBox3.TabStop = False
    Me.GroupBox3.Text = "  Special functions "
    '
    'GroupBox4
    '
    Me.GroupBox4.Controls.Add(Me.edSerial)
    Me.GroupBox4.Controls.Add(Me.edDownOverFlash)
    Me.GroupBox4.Controls.Add(Me.Label3)
    Me.GroupBox4.Controls.Add(Me.Label2)
    Me.GroupBox4.Controls.Add(Me.cbDownOverFlash)
    Me.GroupBox4.Location = New System.Drawing.Point(383, 178)
    Me.GroupBox4.Name = "GroupBox4"
    Me.GroupBox4.Size = New System.Drawing.Size(190, 100)
    Me.GroupBox4.TabIndex = 5
    Me.GroupBox4.TabStop = False
    Me.GroupBox4.Text = " DownOverBlockF "
    '
    'OpenDialog1
    '
    Me.OpenDialog1.FileName = "OpenFileDialog1"
    '
    'btnDownloadFile
    '
    Me.btnDownloadFile.Location = New System.Drawing.Point(21, 28)
    Me.btnDownloadFile.Name = "btnDownloadFile"
    Me.btnDownloadFile.Size = New System.Drawing.Size(100, 23)
    Me.btnDownloadFile.TabIndex = 0
    Me.btnDownloadFile.Text = "FileUp to MMC"
    Me.btnDownloadFile.UseVisualStyleBackColor = True
    '
    'btnGetProjParams
    '
    Me.btnGetProjParams.Location = New System.Drawing.Point(141, 28)
    Me.btnGetProjParams.Name = "btnGetProjParams"
    Me.btnGetProjParams.Size = New System.Drawing.Size(100, 23)
    Me.btnGetProjParams.TabIndex = 1
    Me.btnGetProjParams.Text = "GetProjParams"
    Me.btnGetProjParams.UseVisualStyleBackColor = True
    '
    'cbDownOverFlash
    '
    Me.cbDownOverFlash.AutoSize = True
    Me.cbDownOverFlash.Location = New System.Drawing.Point(19, 19)
    Me.cbDownOverFlash.Name = "cbDownOverFlash"
    Me.cbDownOverFlash.Size = New System.Drawing.Size(87, 17)
    Me.cbDownOverFlash.TabIndex = 0
    Me.cbDownOverFlash.Text = "patch Flash  "
    Me.cbDownOverFlash.UseVisualStyleBackColor = True
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(16, 49)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(32, 13)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Addr:"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(16, 75)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(33, 13)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Data:"
    '
    'edDownOverFlash
    '
    Me.edDownOverFlash.Location = New System.Drawing.Point(60, 42)
    Me.edDownOverFlash.Name = "edDownOverFlash"
    Me.edDownOverFlash.Size = New System.Drawing.Size(58, 20)
    Me.edDownOverFlash.TabIndex = 3
    Me.edDownOverFlash.Text = "2000"
    '
    'edSerial
    '
    Me.edSerial.Location = New System.Drawing.Point(60, 68)
    Me.edSerial.Name = "edSerial"
    Me.edSerial.Size = New System.Drawing.Size(100, 20)
    Me.edSerial.TabIndex = 4
    Me.edSerial.Text = "12345678"
    '
    'Form1
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(607, 711)
    Me.Controls.Add(Me.Memo)
    Me.Controls.Add(Me.GroupBox1)
    Me.Controls.Add(Me.statusBar)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Name = "Form1"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "ObvoDex - VB UPP1x DLL  Basics Demo"
    Me.statusBar.ResumeLayout(False)
    Me.statusBar.PerformLayout()
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox3.ResumeLayout(False)
    Me.GroupBox4.ResumeLayout(False)
    Me.GroupBox4.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents statusBar As System.Windows.Forms.StatusStrip
  Friend WithEvents label1 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents btnAbortAll As System.Windows.Forms.Button
  Friend WithEvents btnInitChannel As System.Windows.Forms.Button
  Friend WithEvents btnGetProgIDs As System.Windows.Forms.Button
  Friend WithEvents comboBoxFiles As System.Windows.Forms.ComboBox
  Friend WithEvents TimerProgStatus As System.Windows.Forms.Timer
  Friend WithEvents btnGetFuses As System.Windows.Forms.Button
  Friend WithEvents btnVerifyAll As System.Windows.Forms.Button
  Friend WithEvents btnProgDevice As System.Windows.Forms.Button
  Friend WithEvents btnTargetVoltage As System.Windows.Forms.Button
  Friend WithEvents btnEraseDevice As System.Windows.Forms.Button
  Friend WithEvents btnOpenAFile As System.Windows.Forms.Button
  Friend WithEvents btnGetFiles As System.Windows.Forms.Button
  Friend WithEvents Memo As System.Windows.Forms.TextBox
  Friend WithEvents btnDeleteFile As System.Windows.Forms.Button
  Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
  Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
  Friend WithEvents OpenDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents btnGetProjParams As System.Windows.Forms.Button
  Friend WithEvents btnDownloadFile As System.Windows.Forms.Button
  Friend WithEvents edSerial As System.Windows.Forms.TextBox
  Friend WithEvents edDownOverFlash As System.Windows.Forms.TextBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents cbDownOverFlash As System.Windows.Forms.CheckBox

End Class
