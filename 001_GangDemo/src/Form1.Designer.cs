namespace GangDemo
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panel1 = new System.Windows.Forms.Panel();
            this.statusBar = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.edSerial = new System.Windows.Forms.TextBox();
            this.edDownOverFlash = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.cbDownOverFlash = new System.Windows.Forms.CheckBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.btnGetProjParams = new System.Windows.Forms.Button();
            this.btnDownloadFile = new System.Windows.Forms.Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.btnDeleteFile = new System.Windows.Forms.Button();
            this.btngetFuses = new System.Windows.Forms.Button();
            this.btnVerifyAll = new System.Windows.Forms.Button();
            this.btnProgDevice = new System.Windows.Forms.Button();
            this.btnTargetVoltage = new System.Windows.Forms.Button();
            this.btnEraseDevice = new System.Windows.Forms.Button();
            this.comboBoxFiles = new System.Windows.Forms.ComboBox();
            this.btnOpenAFile = new System.Windows.Forms.Button();
            this.btnGetFiles = new System.Windows.Forms.Button();
            this.btnInitChannel = new System.Windows.Forms.Button();
            this.btnGetProgIDs = new System.Windows.Forms.Button();
            this.btnAbortAll = new System.Windows.Forms.Button();
            this.Memo = new System.Windows.Forms.RichTextBox();
            this.TimerProgStatus = new System.Windows.Forms.Timer(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.OpenDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.panel1.SuspendLayout();
            this.statusBar.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.AutoSize = true;
            this.panel1.Controls.Add(this.statusBar);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Controls.Add(this.Memo);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(614, 701);
            this.panel1.TabIndex = 0;
            // 
            // statusBar
            // 
            this.statusBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
            this.statusBar.Location = new System.Drawing.Point(0, 679);
            this.statusBar.Name = "statusBar";
            this.statusBar.Size = new System.Drawing.Size(614, 22);
            this.statusBar.TabIndex = 6;
            this.statusBar.Text = "statusStrip1";
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(0, 17);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.groupBox4);
            this.groupBox1.Controls.Add(this.groupBox3);
            this.groupBox1.Controls.Add(this.groupBox2);
            this.groupBox1.Controls.Add(this.btnInitChannel);
            this.groupBox1.Controls.Add(this.btnGetProgIDs);
            this.groupBox1.Controls.Add(this.btnAbortAll);
            this.groupBox1.Location = new System.Drawing.Point(12, 9);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(592, 294);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.edSerial);
            this.groupBox4.Controls.Add(this.edDownOverFlash);
            this.groupBox4.Controls.Add(this.label2);
            this.groupBox4.Controls.Add(this.label1);
            this.groupBox4.Controls.Add(this.cbDownOverFlash);
            this.groupBox4.Location = new System.Drawing.Point(382, 162);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(200, 115);
            this.groupBox4.TabIndex = 5;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = " DownOverBlockF ";
            // 
            // edSerial
            // 
            this.edSerial.Location = new System.Drawing.Point(53, 73);
            this.edSerial.Name = "edSerial";
            this.edSerial.Size = new System.Drawing.Size(100, 20);
            this.edSerial.TabIndex = 4;
            this.edSerial.Text = "12345678";
            // 
            // edDownOverFlash
            // 
            this.edDownOverFlash.Location = new System.Drawing.Point(53, 47);
            this.edDownOverFlash.Name = "edDownOverFlash";
            this.edDownOverFlash.Size = new System.Drawing.Size(69, 20);
            this.edDownOverFlash.TabIndex = 3;
            this.edDownOverFlash.Text = "2000";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(14, 79);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(33, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Data:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(15, 50);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(32, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Addr:";
            // 
            // cbDownOverFlash
            // 
            this.cbDownOverFlash.AutoSize = true;
            this.cbDownOverFlash.Location = new System.Drawing.Point(18, 19);
            this.cbDownOverFlash.Name = "cbDownOverFlash";
            this.cbDownOverFlash.Size = new System.Drawing.Size(90, 17);
            this.cbDownOverFlash.TabIndex = 0;
            this.cbDownOverFlash.Text = "patch Flash   ";
            this.cbDownOverFlash.UseVisualStyleBackColor = true;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.btnGetProjParams);
            this.groupBox3.Controls.Add(this.btnDownloadFile);
            this.groupBox3.Location = new System.Drawing.Point(6, 162);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(353, 115);
            this.groupBox3.TabIndex = 4;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = " Special functions ";
            // 
            // btnGetProjParams
            // 
            this.btnGetProjParams.Location = new System.Drawing.Point(133, 31);
            this.btnGetProjParams.Name = "btnGetProjParams";
            this.btnGetProjParams.Size = new System.Drawing.Size(100, 23);
            this.btnGetProjParams.TabIndex = 10;
            this.btnGetProjParams.Text = "GetProjParams";
            this.btnGetProjParams.UseVisualStyleBackColor = true;
            this.btnGetProjParams.Click += new System.EventHandler(this.btnGetProjParams_Click);
            // 
            // btnDownloadFile
            // 
            this.btnDownloadFile.Location = new System.Drawing.Point(20, 31);
            this.btnDownloadFile.Name = "btnDownloadFile";
            this.btnDownloadFile.Size = new System.Drawing.Size(100, 23);
            this.btnDownloadFile.TabIndex = 9;
            this.btnDownloadFile.Text = "FileUp to MMC";
            this.btnDownloadFile.UseVisualStyleBackColor = true;
            this.btnDownloadFile.Click += new System.EventHandler(this.btnDownloadFile_Click);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.btnDeleteFile);
            this.groupBox2.Controls.Add(this.btngetFuses);
            this.groupBox2.Controls.Add(this.btnVerifyAll);
            this.groupBox2.Controls.Add(this.btnProgDevice);
            this.groupBox2.Controls.Add(this.btnTargetVoltage);
            this.groupBox2.Controls.Add(this.btnEraseDevice);
            this.groupBox2.Controls.Add(this.comboBoxFiles);
            this.groupBox2.Controls.Add(this.btnOpenAFile);
            this.groupBox2.Controls.Add(this.btnGetFiles);
            this.groupBox2.Location = new System.Drawing.Point(6, 48);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(576, 108);
            this.groupBox2.TabIndex = 3;
            this.groupBox2.TabStop = false;
            // 
            // btnDeleteFile
            // 
            this.btnDeleteFile.Location = new System.Drawing.Point(133, 48);
            this.btnDeleteFile.Name = "btnDeleteFile";
            this.btnDeleteFile.Size = new System.Drawing.Size(100, 23);
            this.btnDeleteFile.TabIndex = 8;
            this.btnDeleteFile.Text = "DeleteFile";
            this.btnDeleteFile.UseVisualStyleBackColor = true;
            this.btnDeleteFile.Click += new System.EventHandler(this.btnDeleteFile_Click);
            // 
            // btngetFuses
            // 
            this.btngetFuses.Location = new System.Drawing.Point(374, 77);
            this.btngetFuses.Name = "btngetFuses";
            this.btngetFuses.Size = new System.Drawing.Size(100, 23);
            this.btngetFuses.TabIndex = 7;
            this.btngetFuses.Text = "ReadFuses";
            this.btngetFuses.UseVisualStyleBackColor = true;
            this.btngetFuses.Click += new System.EventHandler(this.btngetFuses_Click);
            // 
            // btnVerifyAll
            // 
            this.btnVerifyAll.Location = new System.Drawing.Point(374, 48);
            this.btnVerifyAll.Name = "btnVerifyAll";
            this.btnVerifyAll.Size = new System.Drawing.Size(100, 23);
            this.btnVerifyAll.TabIndex = 6;
            this.btnVerifyAll.Text = "VerifyAll";
            this.btnVerifyAll.UseVisualStyleBackColor = true;
            this.btnVerifyAll.Click += new System.EventHandler(this.btnVerifyAll_Click);
            // 
            // btnProgDevice
            // 
            this.btnProgDevice.Location = new System.Drawing.Point(374, 19);
            this.btnProgDevice.Name = "btnProgDevice";
            this.btnProgDevice.Size = new System.Drawing.Size(100, 23);
            this.btnProgDevice.TabIndex = 5;
            this.btnProgDevice.Text = "Program";
            this.btnProgDevice.UseVisualStyleBackColor = true;
            this.btnProgDevice.Click += new System.EventHandler(this.btnProgDevice_Click);
            // 
            // btnTargetVoltage
            // 
            this.btnTargetVoltage.Location = new System.Drawing.Point(253, 48);
            this.btnTargetVoltage.Name = "btnTargetVoltage";
            this.btnTargetVoltage.Size = new System.Drawing.Size(100, 23);
            this.btnTargetVoltage.TabIndex = 4;
            this.btnTargetVoltage.Text = "GetTargetVoltage";
            this.btnTargetVoltage.UseVisualStyleBackColor = true;
            this.btnTargetVoltage.Click += new System.EventHandler(this.btnTargetVoltage_Click);
            // 
            // btnEraseDevice
            // 
            this.btnEraseDevice.Location = new System.Drawing.Point(253, 19);
            this.btnEraseDevice.Name = "btnEraseDevice";
            this.btnEraseDevice.Size = new System.Drawing.Size(100, 23);
            this.btnEraseDevice.TabIndex = 3;
            this.btnEraseDevice.Text = "EraseDevice";
            this.btnEraseDevice.UseVisualStyleBackColor = true;
            this.btnEraseDevice.Click += new System.EventHandler(this.btnEraseDevice_Click);
            // 
            // comboBoxFiles
            // 
            this.comboBoxFiles.FormattingEnabled = true;
            this.comboBoxFiles.Location = new System.Drawing.Point(20, 48);
            this.comboBoxFiles.Name = "comboBoxFiles";
            this.comboBoxFiles.Size = new System.Drawing.Size(100, 21);
            this.comboBoxFiles.TabIndex = 2;
            this.comboBoxFiles.SelectedIndexChanged += new System.EventHandler(this.comboBoxFiles_SelectedIndexChanged);
            // 
            // btnOpenAFile
            // 
            this.btnOpenAFile.Location = new System.Drawing.Point(133, 19);
            this.btnOpenAFile.Name = "btnOpenAFile";
            this.btnOpenAFile.Size = new System.Drawing.Size(100, 23);
            this.btnOpenAFile.TabIndex = 1;
            this.btnOpenAFile.Text = "OpenAFile";
            this.btnOpenAFile.UseVisualStyleBackColor = true;
            this.btnOpenAFile.Click += new System.EventHandler(this.btnOpenAFile_Click);
            // 
            // btnGetFiles
            // 
            this.btnGetFiles.Location = new System.Drawing.Point(20, 19);
            this.btnGetFiles.Name = "btnGetFiles";
            this.btnGetFiles.Size = new System.Drawing.Size(100, 23);
            this.btnGetFiles.TabIndex = 0;
            this.btnGetFiles.Text = "GetFiles";
            this.btnGetFiles.UseVisualStyleBackColor = true;
            this.btnGetFiles.Click += new System.EventHandler(this.btnGetFiles_Click);
            // 
            // btnInitChannel
            // 
            this.btnInitChannel.Location = new System.Drawing.Point(259, 19);
            this.btnInitChannel.Name = "btnInitChannel";
            this.btnInitChannel.Size = new System.Drawing.Size(100, 23);
            this.btnInitChannel.TabIndex = 2;
            this.btnInitChannel.Text = "InitChannel";
            this.btnInitChannel.UseVisualStyleBackColor = true;
            this.btnInitChannel.Click += new System.EventHandler(this.btnInitChannel_Click);
            // 
            // btnGetProgIDs
            // 
            this.btnGetProgIDs.Enabled = false;
            this.btnGetProgIDs.Location = new System.Drawing.Point(139, 19);
            this.btnGetProgIDs.Name = "btnGetProgIDs";
            this.btnGetProgIDs.Size = new System.Drawing.Size(100, 23);
            this.btnGetProgIDs.TabIndex = 1;
            this.btnGetProgIDs.Text = "GetProgIDs";
            this.btnGetProgIDs.UseVisualStyleBackColor = true;
            this.btnGetProgIDs.Click += new System.EventHandler(this.btnGetProgIds_Click);
            // 
            // btnAbortAll
            // 
            this.btnAbortAll.Location = new System.Drawing.Point(26, 19);
            this.btnAbortAll.Name = "btnAbortAll";
            this.btnAbortAll.Size = new System.Drawing.Size(100, 23);
            this.btnAbortAll.TabIndex = 0;
            this.btnAbortAll.Text = "Restart All";
            this.btnAbortAll.UseVisualStyleBackColor = true;
            this.btnAbortAll.Click += new System.EventHandler(this.btnAbortAll_Click);
            // 
            // Memo
            // 
            this.Memo.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Memo.Location = new System.Drawing.Point(12, 309);
            this.Memo.Name = "Memo";
            this.Memo.Size = new System.Drawing.Size(592, 355);
            this.Memo.TabIndex = 4;
            this.Memo.Text = "";
            this.Memo.DoubleClick += new System.EventHandler(this.Memo_DoubleClick);
            this.Memo.TextChanged += new System.EventHandler(this.Memo_TextChanged);
            // 
            // TimerProgStatus
            // 
            this.TimerProgStatus.Interval = 150;
            this.TimerProgStatus.Tick += new System.EventHandler(this.TimerProgStatus_Tick);
            // 
            // toolTip1
            // 
            this.toolTip1.IsBalloon = true;
            this.toolTip1.Popup += new System.Windows.Forms.PopupEventHandler(this.toolTip1_Popup);
            // 
            // OpenDialog1
            // 
            this.OpenDialog1.FileName = "openFileDialog1";
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(614, 701);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ObvoDex - C# UPP1x DLL  Basics Demo";
            this.Shown += new System.EventHandler(this.Form1_Shown);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.statusBar.ResumeLayout(false);
            this.statusBar.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnAbortAll;
        private System.Windows.Forms.Timer TimerProgStatus;
        private System.Windows.Forms.Button btnGetProgIDs;
        private System.Windows.Forms.RichTextBox Memo;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Button btnInitChannel;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Button btnGetFiles;
        private System.Windows.Forms.Button btnOpenAFile;
        private System.Windows.Forms.ComboBox comboBoxFiles;
        private System.Windows.Forms.Button btnProgDevice;
        private System.Windows.Forms.Button btnTargetVoltage;
        private System.Windows.Forms.Button btnEraseDevice;
        private System.Windows.Forms.StatusStrip statusBar;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private System.Windows.Forms.Button btnVerifyAll;
        private System.Windows.Forms.Button btngetFuses;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Button btnDeleteFile;
        private System.Windows.Forms.TextBox edSerial;
        private System.Windows.Forms.TextBox edDownOverFlash;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox cbDownOverFlash;
        private System.Windows.Forms.Button btnGetProjParams;
        private System.Windows.Forms.Button btnDownloadFile;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.OpenFileDialog OpenDialog1;
    }
}
