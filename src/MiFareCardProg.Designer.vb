<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MiFareCardProg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gbBinOps = New System.Windows.Forms.GroupBox()
        Me.bBinUpd = New System.Windows.Forms.Button()
        Me.bBinRead = New System.Windows.Forms.Button()
        Me.BTData = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.tBinLen = New System.Windows.Forms.TextBox()
        Me.tBinBlk = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.bReset = New System.Windows.Forms.Button()
        Me.bClear = New System.Windows.Forms.Button()
        Me.bConnect = New System.Windows.Forms.Button()
        Me.bInit = New System.Windows.Forms.Button()
        Me.cbReader = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.bQuit = New System.Windows.Forms.Button()
        Me.mMsg = New System.Windows.Forms.RichTextBox()
        Me.BTN_start = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MPModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MPModeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugModeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.gbBinOps.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbBinOps
        '
        Me.gbBinOps.Controls.Add(Me.bBinUpd)
        Me.gbBinOps.Controls.Add(Me.bBinRead)
        Me.gbBinOps.Controls.Add(Me.bClear)
        Me.gbBinOps.Controls.Add(Me.Label9)
        Me.gbBinOps.Controls.Add(Me.tBinLen)
        Me.gbBinOps.Controls.Add(Me.tBinBlk)
        Me.gbBinOps.Controls.Add(Me.bQuit)
        Me.gbBinOps.Controls.Add(Me.Label8)
        Me.gbBinOps.Controls.Add(Me.Label7)
        Me.gbBinOps.Controls.Add(Me.bReset)
        Me.gbBinOps.Location = New System.Drawing.Point(6, 21)
        Me.gbBinOps.Name = "gbBinOps"
        Me.gbBinOps.Size = New System.Drawing.Size(472, 117)
        Me.gbBinOps.TabIndex = 32
        Me.gbBinOps.TabStop = False
        Me.gbBinOps.Text = "Binary Block Functions"
        '
        'bBinUpd
        '
        Me.bBinUpd.Location = New System.Drawing.Point(102, 80)
        Me.bBinUpd.Name = "bBinUpd"
        Me.bBinUpd.Size = New System.Drawing.Size(104, 23)
        Me.bBinUpd.TabIndex = 19
        Me.bBinUpd.Text = "Update Block"
        Me.bBinUpd.UseVisualStyleBackColor = True
        '
        'bBinRead
        '
        Me.bBinRead.Location = New System.Drawing.Point(11, 80)
        Me.bBinRead.Name = "bBinRead"
        Me.bBinRead.Size = New System.Drawing.Size(88, 23)
        Me.bBinRead.TabIndex = 18
        Me.bBinRead.Text = "Read Block"
        Me.bBinRead.UseVisualStyleBackColor = True
        '
        'BTData
        '
        Me.BTData.BackColor = System.Drawing.Color.Yellow
        Me.BTData.Font = New System.Drawing.Font("Arial Black", 28.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTData.Location = New System.Drawing.Point(134, 165)
        Me.BTData.Name = "BTData"
        Me.BTData.Size = New System.Drawing.Size(523, 74)
        Me.BTData.TabIndex = 17
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 55)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(90, 17)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Data (Text)"
        '
        'tBinLen
        '
        Me.tBinLen.Enabled = False
        Me.tBinLen.Location = New System.Drawing.Point(146, 36)
        Me.tBinLen.MaxLength = 2
        Me.tBinLen.Name = "tBinLen"
        Me.tBinLen.Size = New System.Drawing.Size(102, 23)
        Me.tBinLen.TabIndex = 15
        '
        'tBinBlk
        '
        Me.tBinBlk.Enabled = False
        Me.tBinBlk.Location = New System.Drawing.Point(146, 20)
        Me.tBinBlk.MaxLength = 2
        Me.tBinBlk.Name = "tBinBlk"
        Me.tBinBlk.Size = New System.Drawing.Size(102, 23)
        Me.tBinBlk.TabIndex = 14
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 36)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(103, 17)
        Me.Label8.TabIndex = 1
        Me.Label8.Text = "Length (Dec)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(132, 17)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Start Block (Dec)"
        '
        'bReset
        '
        Me.bReset.Location = New System.Drawing.Point(288, 80)
        Me.bReset.Name = "bReset"
        Me.bReset.Size = New System.Drawing.Size(80, 23)
        Me.bReset.TabIndex = 36
        Me.bReset.Text = "Reset"
        Me.bReset.UseVisualStyleBackColor = True
        '
        'bClear
        '
        Me.bClear.Location = New System.Drawing.Point(212, 80)
        Me.bClear.Name = "bClear"
        Me.bClear.Size = New System.Drawing.Size(70, 23)
        Me.bClear.TabIndex = 35
        Me.bClear.Text = "Clear"
        Me.bClear.UseVisualStyleBackColor = True
        '
        'bConnect
        '
        Me.bConnect.ForeColor = System.Drawing.Color.Gray
        Me.bConnect.Location = New System.Drawing.Point(505, 569)
        Me.bConnect.Name = "bConnect"
        Me.bConnect.Size = New System.Drawing.Size(156, 27)
        Me.bConnect.TabIndex = 29
        Me.bConnect.Text = "Connect"
        Me.bConnect.UseVisualStyleBackColor = True
        '
        'bInit
        '
        Me.bInit.ForeColor = System.Drawing.Color.Gray
        Me.bInit.Location = New System.Drawing.Point(343, 569)
        Me.bInit.Name = "bInit"
        Me.bInit.Size = New System.Drawing.Size(156, 27)
        Me.bInit.TabIndex = 28
        Me.bInit.Text = "Initialize"
        Me.bInit.UseVisualStyleBackColor = True
        '
        'cbReader
        '
        Me.cbReader.ForeColor = System.Drawing.Color.Gray
        Me.cbReader.FormattingEnabled = True
        Me.cbReader.Location = New System.Drawing.Point(123, 571)
        Me.cbReader.Name = "cbReader"
        Me.cbReader.Size = New System.Drawing.Size(207, 25)
        Me.cbReader.TabIndex = 27
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(6, 574)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 17)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Select Reader"
        '
        'bQuit
        '
        Me.bQuit.Location = New System.Drawing.Point(374, 80)
        Me.bQuit.Name = "bQuit"
        Me.bQuit.Size = New System.Drawing.Size(84, 23)
        Me.bQuit.TabIndex = 37
        Me.bQuit.Text = "Quit"
        Me.bQuit.UseVisualStyleBackColor = True
        '
        'mMsg
        '
        Me.mMsg.Location = New System.Drawing.Point(10, 437)
        Me.mMsg.Name = "mMsg"
        Me.mMsg.Size = New System.Drawing.Size(780, 126)
        Me.mMsg.TabIndex = 38
        Me.mMsg.Text = ""
        '
        'BTN_start
        '
        Me.BTN_start.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BTN_start.Font = New System.Drawing.Font("Arial Black", 16.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BTN_start.ForeColor = System.Drawing.Color.White
        Me.BTN_start.Location = New System.Drawing.Point(85, 256)
        Me.BTN_start.Name = "BTN_start"
        Me.BTN_start.Size = New System.Drawing.Size(602, 93)
        Me.BTN_start.TabIndex = 40
        Me.BTN_start.Text = "[ PROGRAM NFC ]"
        Me.BTN_start.UseVisualStyleBackColor = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MPModeToolStripMenuItem, Me.DebugModeToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(167, 52)
        '
        'MPModeToolStripMenuItem
        '
        Me.MPModeToolStripMenuItem.Name = "MPModeToolStripMenuItem"
        Me.MPModeToolStripMenuItem.Size = New System.Drawing.Size(166, 24)
        Me.MPModeToolStripMenuItem.Text = "MP mode"
        '
        'DebugModeToolStripMenuItem
        '
        Me.DebugModeToolStripMenuItem.Name = "DebugModeToolStripMenuItem"
        Me.DebugModeToolStripMenuItem.Size = New System.Drawing.Size(166, 24)
        Me.DebugModeToolStripMenuItem.Text = "Debug mode"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MPModeToolStripMenuItem1, Me.DebugModeToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MenuStrip1.Size = New System.Drawing.Size(821, 28)
        Me.MenuStrip1.TabIndex = 42
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'MPModeToolStripMenuItem1
        '
        Me.MPModeToolStripMenuItem1.Name = "MPModeToolStripMenuItem1"
        Me.MPModeToolStripMenuItem1.Size = New System.Drawing.Size(85, 24)
        Me.MPModeToolStripMenuItem1.Text = "MP mode"
        '
        'DebugModeToolStripMenuItem1
        '
        Me.DebugModeToolStripMenuItem1.Name = "DebugModeToolStripMenuItem1"
        Me.DebugModeToolStripMenuItem1.Size = New System.Drawing.Size(109, 24)
        Me.DebugModeToolStripMenuItem1.Text = "Debug mode"
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.Color.White
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.RichTextBox1.Font = New System.Drawing.Font("Arial Black", 28.2!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(3, 3)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox1.Size = New System.Drawing.Size(805, 141)
        Me.RichTextBox1.TabIndex = 43
        Me.RichTextBox1.Text = ""
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.TabControl1.Location = New System.Drawing.Point(0, 28)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(821, 400)
        Me.TabControl1.TabIndex = 44
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.White
        Me.TabPage1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabPage1.Controls.Add(Me.RichTextBox1)
        Me.TabPage1.Controls.Add(Me.BTN_start)
        Me.TabPage1.Controls.Add(Me.BTData)
        Me.TabPage1.Location = New System.Drawing.Point(4, 26)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(813, 370)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "BARCODE"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.White
        Me.TabPage2.Controls.Add(Me.gbBinOps)
        Me.TabPage2.Location = New System.Drawing.Point(4, 26)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(813, 370)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "ADVANCED"
        '
        'MiFareCardProg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(821, 608)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.mMsg)
        Me.Controls.Add(Me.bConnect)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cbReader)
        Me.Controls.Add(Me.bInit)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.ForeColor = System.Drawing.SystemColors.InfoText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "MiFareCardProg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NFC Programming"
        Me.TopMost = True
        Me.gbBinOps.ResumeLayout(False)
        Me.gbBinOps.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbBinOps As System.Windows.Forms.GroupBox
    Friend WithEvents bBinUpd As System.Windows.Forms.Button
    Friend WithEvents bBinRead As System.Windows.Forms.Button
    Friend WithEvents BTData As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents tBinLen As System.Windows.Forms.TextBox
    Friend WithEvents tBinBlk As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents bReset As System.Windows.Forms.Button
    Friend WithEvents bClear As System.Windows.Forms.Button
    Friend WithEvents bConnect As System.Windows.Forms.Button
    Friend WithEvents bInit As System.Windows.Forms.Button
    Friend WithEvents cbReader As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents bQuit As System.Windows.Forms.Button
    Friend WithEvents mMsg As System.Windows.Forms.RichTextBox
    Friend WithEvents BTN_start As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MPModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugModeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MPModeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DebugModeToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage

End Class
