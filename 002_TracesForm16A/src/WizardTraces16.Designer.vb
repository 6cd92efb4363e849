<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardTraces16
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardTraces16))
        Me.btnZipBrowse = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.txtFIleName = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblDefaultPath = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtCustomBrowse = New System.Windows.Forms.TextBox
        Me.rdCustom = New System.Windows.Forms.RadioButton
        Me.rdDefault = New System.Windows.Forms.RadioButton
        Me.btnExp16A = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.lblWait = New System.Windows.Forms.Label
        Me.ltrQuarter = New System.Windows.Forms.Label
        Me.ltrFY = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.btnExit = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblFinYear = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnZipBrowse
        '
        Me.btnZipBrowse.Location = New System.Drawing.Point(463, 32)
        Me.btnZipBrowse.Name = "btnZipBrowse"
        Me.btnZipBrowse.Size = New System.Drawing.Size(98, 23)
        Me.btnZipBrowse.TabIndex = 91
        Me.btnZipBrowse.Text = "Browse"
        Me.btnZipBrowse.UseVisualStyleBackColor = True
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(20, 38)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(144, 13)
        Me.label1.TabIndex = 89
        Me.label1.Text = "Select Form 16 / 16A ZIP file"
        '
        'txtFIleName
        '
        Me.txtFIleName.Enabled = False
        Me.txtFIleName.Location = New System.Drawing.Point(170, 35)
        Me.txtFIleName.Name = "txtFIleName"
        Me.txtFIleName.Size = New System.Drawing.Size(290, 20)
        Me.txtFIleName.TabIndex = 90
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(20, 70)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(110, 13)
        Me.lblPassword.TabIndex = 92
        Me.lblPassword.Text = "Password for input file"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(171, 67)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(138, 20)
        Me.txtPassword.TabIndex = 93
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblDefaultPath)
        Me.GroupBox1.Controls.Add(Me.btnBrowse)
        Me.GroupBox1.Controls.Add(Me.txtCustomBrowse)
        Me.GroupBox1.Controls.Add(Me.rdCustom)
        Me.GroupBox1.Controls.Add(Me.rdDefault)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 108)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(567, 111)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Save to folder"
        '
        'lblDefaultPath
        '
        Me.lblDefaultPath.Location = New System.Drawing.Point(91, 31)
        Me.lblDefaultPath.Name = "lblDefaultPath"
        Me.lblDefaultPath.Size = New System.Drawing.Size(459, 39)
        Me.lblDefaultPath.TabIndex = 101
        Me.lblDefaultPath.Text = "lbl"
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(452, 70)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(98, 23)
        Me.btnBrowse.TabIndex = 100
        Me.btnBrowse.Text = "Browse"
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtCustomBrowse
        '
        Me.txtCustomBrowse.Enabled = False
        Me.txtCustomBrowse.Location = New System.Drawing.Point(91, 73)
        Me.txtCustomBrowse.Name = "txtCustomBrowse"
        Me.txtCustomBrowse.Size = New System.Drawing.Size(351, 20)
        Me.txtCustomBrowse.TabIndex = 99
        '
        'rdCustom
        '
        Me.rdCustom.AutoSize = True
        Me.rdCustom.Checked = True
        Me.rdCustom.Location = New System.Drawing.Point(13, 76)
        Me.rdCustom.Name = "rdCustom"
        Me.rdCustom.Size = New System.Drawing.Size(60, 17)
        Me.rdCustom.TabIndex = 98
        Me.rdCustom.TabStop = True
        Me.rdCustom.Text = "Custom"
        Me.rdCustom.UseVisualStyleBackColor = True
        '
        'rdDefault
        '
        Me.rdDefault.AutoSize = True
        Me.rdDefault.Location = New System.Drawing.Point(13, 29)
        Me.rdDefault.Name = "rdDefault"
        Me.rdDefault.Size = New System.Drawing.Size(59, 17)
        Me.rdDefault.TabIndex = 97
        Me.rdDefault.Text = "Default"
        Me.rdDefault.UseVisualStyleBackColor = True
        '
        'btnExp16A
        '
        Me.btnExp16A.Location = New System.Drawing.Point(370, 362)
        Me.btnExp16A.Name = "btnExp16A"
        Me.btnExp16A.Size = New System.Drawing.Size(111, 23)
        Me.btnExp16A.TabIndex = 98
        Me.btnExp16A.Text = "Generate Certificate"
        Me.btnExp16A.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Location = New System.Drawing.Point(585, 21)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(362, 364)
        Me.DataGridView1.TabIndex = 101
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(12, 15)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(565, 87)
        Me.GroupBox2.TabIndex = 102
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Selection"
        '
        'ofd
        '
        Me.ofd.FileName = "ofd"
        '
        'lblWait
        '
        Me.lblWait.AutoSize = True
        Me.lblWait.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWait.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblWait.Location = New System.Drawing.Point(208, 272)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(167, 24)
        Me.lblWait.TabIndex = 104
        Me.lblWait.Text = "Please Wait........"
        Me.lblWait.Visible = False
        '
        'ltrQuarter
        '
        Me.ltrQuarter.AutoSize = True
        Me.ltrQuarter.Location = New System.Drawing.Point(17, 232)
        Me.ltrQuarter.Name = "ltrQuarter"
        Me.ltrQuarter.Size = New System.Drawing.Size(50, 13)
        Me.ltrQuarter.TabIndex = 105
        Me.ltrQuarter.Text = "ltrQuarter"
        Me.ltrQuarter.Visible = False
        '
        'ltrFY
        '
        Me.ltrFY.AutoSize = True
        Me.ltrFY.Location = New System.Drawing.Point(17, 257)
        Me.ltrFY.Name = "ltrFY"
        Me.ltrFY.Size = New System.Drawing.Size(28, 13)
        Me.ltrFY.TabIndex = 106
        Me.ltrFY.Text = "ltrFY"
        Me.ltrFY.Visible = False
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(487, 362)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(74, 23)
        Me.btnExit.TabIndex = 107
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'lblFinYear
        '
        Me.lblFinYear.AutoSize = True
        Me.lblFinYear.Location = New System.Drawing.Point(17, 280)
        Me.lblFinYear.Name = "lblFinYear"
        Me.lblFinYear.Size = New System.Drawing.Size(39, 13)
        Me.lblFinYear.TabIndex = 108
        Me.lblFinYear.Text = "Label2"
        Me.lblFinYear.Visible = False
        '
        'WizardTraces16
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(959, 395)
        Me.Controls.Add(Me.lblFinYear)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.ltrFY)
        Me.Controls.Add(Me.ltrQuarter)
        Me.Controls.Add(Me.lblWait)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.btnExp16A)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.btnZipBrowse)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.txtFIleName)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "WizardTraces16"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TRACES Form 16 / 16A"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnZipBrowse As System.Windows.Forms.Button
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents txtFIleName As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Private WithEvents txtCustomBrowse As System.Windows.Forms.TextBox
    Friend WithEvents rdCustom As System.Windows.Forms.RadioButton
    Friend WithEvents rdDefault As System.Windows.Forms.RadioButton
    Friend WithEvents btnExp16A As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Private WithEvents lblWait As System.Windows.Forms.Label
    Friend WithEvents ltrQuarter As System.Windows.Forms.Label
    Friend WithEvents ltrFY As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblDefaultPath As System.Windows.Forms.Label
    Friend WithEvents lblFinYear As System.Windows.Forms.Label

End Class
