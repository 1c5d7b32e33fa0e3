<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnComRefresh = New System.Windows.Forms.Button()
        Me.cboBaud = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboCOM = New System.Windows.Forms.ComboBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblWeb = New System.Windows.Forms.Label()
        Me.lblKernel = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lblBoot = New System.Windows.Forms.Label()
        Me.chkWeb = New System.Windows.Forms.CheckBox()
        Me.chkKernel = New System.Windows.Forms.CheckBox()
        Me.chkFile = New System.Windows.Forms.CheckBox()
        Me.chkBoot = New System.Windows.Forms.CheckBox()
        Me.btnCtrlC = New System.Windows.Forms.Button()
        Me.tmrTx = New System.Windows.Forms.Timer(Me.components)
        Me.rtbMsg = New System.Windows.Forms.RichTextBox()
        Me.btnTftp = New System.Windows.Forms.Button()
        Me.btnLoad = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnComRefresh)
        Me.GroupBox1.Controls.Add(Me.cboBaud)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboCOM)
        Me.GroupBox1.Controls.Add(Me.btnOpen)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(371, 57)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "COM Port Settings"
        '
        'btnComRefresh
        '
        Me.btnComRefresh.AutoSize = True
        Me.btnComRefresh.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnComRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnComRefresh.Image = CType(resources.GetObject("btnComRefresh.Image"), System.Drawing.Image)
        Me.btnComRefresh.Location = New System.Drawing.Point(332, 20)
        Me.btnComRefresh.Name = "btnComRefresh"
        Me.btnComRefresh.Size = New System.Drawing.Size(26, 23)
        Me.btnComRefresh.TabIndex = 11
        Me.btnComRefresh.UseVisualStyleBackColor = True
        '
        'cboBaud
        '
        Me.cboBaud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBaud.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboBaud.FormattingEnabled = True
        Me.cboBaud.Items.AddRange(New Object() {"9600", "19200", "38400", "57600", "115200"})
        Me.cboBaud.Location = New System.Drawing.Point(165, 21)
        Me.cboBaud.Name = "cboBaud"
        Me.cboBaud.Size = New System.Drawing.Size(75, 23)
        Me.cboBaud.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(121, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 12)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Ba&ud:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 12)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "&Port:"
        '
        'cboCOM
        '
        Me.cboCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCOM.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboCOM.FormattingEnabled = True
        Me.cboCOM.Location = New System.Drawing.Point(48, 20)
        Me.cboCOM.Name = "cboCOM"
        Me.cboCOM.Size = New System.Drawing.Size(66, 23)
        Me.cboCOM.TabIndex = 8
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(257, 20)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(69, 25)
        Me.btnOpen.TabIndex = 6
        Me.btnOpen.Text = "&Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblWeb)
        Me.GroupBox2.Controls.Add(Me.lblKernel)
        Me.GroupBox2.Controls.Add(Me.lblFile)
        Me.GroupBox2.Controls.Add(Me.lblBoot)
        Me.GroupBox2.Controls.Add(Me.chkWeb)
        Me.GroupBox2.Controls.Add(Me.chkKernel)
        Me.GroupBox2.Controls.Add(Me.chkFile)
        Me.GroupBox2.Controls.Add(Me.chkBoot)
        Me.GroupBox2.Controls.Add(Me.btnCtrlC)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 75)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(371, 156)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Upgrading Settings"
        '
        'lblWeb
        '
        Me.lblWeb.AutoSize = True
        Me.lblWeb.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeb.ForeColor = System.Drawing.Color.Gray
        Me.lblWeb.Location = New System.Drawing.Point(215, 86)
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.Size = New System.Drawing.Size(76, 15)
        Me.lblWeb.TabIndex = 8
        Me.lblWeb.Text = "Not selected"
        '
        'lblKernel
        '
        Me.lblKernel.AutoSize = True
        Me.lblKernel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKernel.ForeColor = System.Drawing.Color.Gray
        Me.lblKernel.Location = New System.Drawing.Point(215, 65)
        Me.lblKernel.Name = "lblKernel"
        Me.lblKernel.Size = New System.Drawing.Size(76, 15)
        Me.lblKernel.TabIndex = 7
        Me.lblKernel.Text = "Not selected"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFile.ForeColor = System.Drawing.Color.Gray
        Me.lblFile.Location = New System.Drawing.Point(215, 43)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(76, 15)
        Me.lblFile.TabIndex = 6
        Me.lblFile.Text = "Not selected"
        '
        'lblBoot
        '
        Me.lblBoot.AutoSize = True
        Me.lblBoot.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoot.ForeColor = System.Drawing.Color.Gray
        Me.lblBoot.Location = New System.Drawing.Point(215, 21)
        Me.lblBoot.Name = "lblBoot"
        Me.lblBoot.Size = New System.Drawing.Size(76, 15)
        Me.lblBoot.TabIndex = 5
        Me.lblBoot.Text = "Not selected"
        '
        'chkWeb
        '
        Me.chkWeb.AutoSize = True
        Me.chkWeb.Location = New System.Drawing.Point(48, 86)
        Me.chkWeb.Name = "chkWeb"
        Me.chkWeb.Size = New System.Drawing.Size(76, 16)
        Me.chkWeb.TabIndex = 4
        Me.chkWeb.Text = "W&ebpage"
        Me.chkWeb.UseVisualStyleBackColor = True
        '
        'chkKernel
        '
        Me.chkKernel.AutoSize = True
        Me.chkKernel.Location = New System.Drawing.Point(48, 64)
        Me.chkKernel.Name = "chkKernel"
        Me.chkKernel.Size = New System.Drawing.Size(60, 16)
        Me.chkKernel.TabIndex = 3
        Me.chkKernel.Text = "&Kernel"
        Me.chkKernel.UseVisualStyleBackColor = True
        '
        'chkFile
        '
        Me.chkFile.AutoSize = True
        Me.chkFile.Location = New System.Drawing.Point(48, 42)
        Me.chkFile.Name = "chkFile"
        Me.chkFile.Size = New System.Drawing.Size(90, 16)
        Me.chkFile.TabIndex = 2
        Me.chkFile.Text = "&File system"
        Me.chkFile.UseVisualStyleBackColor = True
        '
        'chkBoot
        '
        Me.chkBoot.AutoSize = True
        Me.chkBoot.Location = New System.Drawing.Point(48, 20)
        Me.chkBoot.Name = "chkBoot"
        Me.chkBoot.Size = New System.Drawing.Size(84, 16)
        Me.chkBoot.TabIndex = 1
        Me.chkBoot.Text = "&Bootloader"
        Me.chkBoot.UseVisualStyleBackColor = True
        '
        'btnCtrlC
        '
        Me.btnCtrlC.Location = New System.Drawing.Point(13, 110)
        Me.btnCtrlC.Name = "btnCtrlC"
        Me.btnCtrlC.Size = New System.Drawing.Size(345, 32)
        Me.btnCtrlC.TabIndex = 0
        Me.btnCtrlC.Text = "Click me before power on &WIZ610wi"
        Me.btnCtrlC.UseVisualStyleBackColor = True
        '
        'tmrTx
        '
        Me.tmrTx.Interval = 50
        '
        'rtbMsg
        '
        Me.rtbMsg.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbMsg.Location = New System.Drawing.Point(12, 268)
        Me.rtbMsg.Name = "rtbMsg"
        Me.rtbMsg.ReadOnly = True
        Me.rtbMsg.Size = New System.Drawing.Size(370, 243)
        Me.rtbMsg.TabIndex = 2
        Me.rtbMsg.Text = ""
        '
        'btnTftp
        '
        Me.btnTftp.Location = New System.Drawing.Point(269, 303)
        Me.btnTftp.Name = "btnTftp"
        Me.btnTftp.Size = New System.Drawing.Size(101, 27)
        Me.btnTftp.TabIndex = 3
        Me.btnTftp.Text = "Set TFTP"
        Me.btnTftp.UseVisualStyleBackColor = True
        '
        'btnLoad
        '
        Me.btnLoad.Location = New System.Drawing.Point(60, 287)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(101, 27)
        Me.btnLoad.TabIndex = 4
        Me.btnLoad.Text = "Load Image"
        Me.btnLoad.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(167, 287)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(101, 27)
        Me.btnCreate.TabIndex = 5
        Me.btnCreate.Text = "Create Image"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(12, 237)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(59, 23)
        Me.btnClear.TabIndex = 6
        Me.btnClear.Text = "Clea&r"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.AutoSize = True
        Me.lblMsg.ForeColor = System.Drawing.Color.Red
        Me.lblMsg.Location = New System.Drawing.Point(83, 242)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(0, 12)
        Me.lblMsg.TabIndex = 7
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(395, 523)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.rtbMsg)
        Me.Controls.Add(Me.btnTftp)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.btnLoad)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WIZ610wi Upgrading Tool"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnComRefresh As System.Windows.Forms.Button
    Friend WithEvents cboBaud As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboCOM As System.Windows.Forms.ComboBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCtrlC As System.Windows.Forms.Button
    Friend WithEvents tmrTx As System.Windows.Forms.Timer
    Friend WithEvents rtbMsg As System.Windows.Forms.RichTextBox
    Friend WithEvents btnTftp As System.Windows.Forms.Button
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents btnLoad As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblWeb As System.Windows.Forms.Label
    Friend WithEvents lblKernel As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lblBoot As System.Windows.Forms.Label
    Friend WithEvents chkWeb As System.Windows.Forms.CheckBox
    Friend WithEvents chkKernel As System.Windows.Forms.CheckBox
    Friend WithEvents chkFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkBoot As System.Windows.Forms.CheckBox
End Class
