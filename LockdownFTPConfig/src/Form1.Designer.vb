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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtFTPAddress = New System.Windows.Forms.TextBox()
        Me.txtFTPLogin = New System.Windows.Forms.TextBox()
        Me.txtFTPPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtFTPInterval = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.GridPairs = New System.Windows.Forms.DataGridView()
        Me.Local = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Remote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FileFilter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FileAgeForUpload = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SyncType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.FileDisposal = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chkUseFTPS = New System.Windows.Forms.CheckBox()
        Me.cmbFTPMode = New System.Windows.Forms.ComboBox()
        Me.chkUseSftp = New System.Windows.Forms.CheckBox()
        Me.txtTemporaryExtension = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSSHCertificate = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOverridePort = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbServerValidationTypes = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdoExplicit = New System.Windows.Forms.RadioButton()
        Me.rdoImplicit = New System.Windows.Forms.RadioButton()
        Me.chkTLS12 = New System.Windows.Forms.CheckBox()
        Me.chkTLS13 = New System.Windows.Forms.CheckBox()
        Me.chkTLS10 = New System.Windows.Forms.CheckBox()
        Me.chkTLS11 = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnSelectFile = New System.Windows.Forms.Button()
        Me.txtSSHPass = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        CType(Me.GridPairs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "FTP Address"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "FTP Login"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 95)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "FTP Password"
        '
        'txtFTPAddress
        '
        Me.txtFTPAddress.Location = New System.Drawing.Point(104, 40)
        Me.txtFTPAddress.Name = "txtFTPAddress"
        Me.txtFTPAddress.Size = New System.Drawing.Size(100, 20)
        Me.txtFTPAddress.TabIndex = 3
        '
        'txtFTPLogin
        '
        Me.txtFTPLogin.Location = New System.Drawing.Point(104, 66)
        Me.txtFTPLogin.Name = "txtFTPLogin"
        Me.txtFTPLogin.Size = New System.Drawing.Size(100, 20)
        Me.txtFTPLogin.TabIndex = 4
        '
        'txtFTPPassword
        '
        Me.txtFTPPassword.Location = New System.Drawing.Point(104, 95)
        Me.txtFTPPassword.Name = "txtFTPPassword"
        Me.txtFTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPassword.Size = New System.Drawing.Size(100, 20)
        Me.txtFTPPassword.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "FTP Interval"
        '
        'txtFTPInterval
        '
        Me.txtFTPInterval.Location = New System.Drawing.Point(104, 121)
        Me.txtFTPInterval.Name = "txtFTPInterval"
        Me.txtFTPInterval.Size = New System.Drawing.Size(100, 20)
        Me.txtFTPInterval.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(210, 124)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "minutes"
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Location = New System.Drawing.Point(702, 326)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.TabIndex = 9
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'GridPairs
        '
        Me.GridPairs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridPairs.BackgroundColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridPairs.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.GridPairs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.GridPairs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Local, Me.Remote, Me.FileFilter, Me.FileAgeForUpload, Me.SyncType, Me.FileDisposal})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.GridPairs.DefaultCellStyle = DataGridViewCellStyle2
        Me.GridPairs.Location = New System.Drawing.Point(12, 179)
        Me.GridPairs.Name = "GridPairs"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.GridPairs.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.GridPairs.Size = New System.Drawing.Size(846, 141)
        Me.GridPairs.TabIndex = 10
        '
        'Local
        '
        Me.Local.HeaderText = "Local Folder"
        Me.Local.Name = "Local"
        Me.Local.Width = 200
        '
        'Remote
        '
        Me.Remote.HeaderText = "Remote Folder"
        Me.Remote.Name = "Remote"
        Me.Remote.Width = 200
        '
        'FileFilter
        '
        Me.FileFilter.HeaderText = "File Filter"
        Me.FileFilter.Name = "FileFilter"
        '
        'FileAgeForUpload
        '
        Me.FileAgeForUpload.HeaderText = "File Age in Minutes"
        Me.FileAgeForUpload.Name = "FileAgeForUpload"
        '
        'SyncType
        '
        Me.SyncType.HeaderText = "Sync Type"
        Me.SyncType.Items.AddRange(New Object() {"Upload", "Download", "UploadTemp"})
        Me.SyncType.Name = "SyncType"
        '
        'FileDisposal
        '
        Me.FileDisposal.HeaderText = "File Disposal"
        Me.FileDisposal.Items.AddRange(New Object() {"Delete", "Archive", "Ignore"})
        Me.FileDisposal.Name = "FileDisposal"
        Me.FileDisposal.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(783, 326)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'chkUseFTPS
        '
        Me.chkUseFTPS.AutoSize = True
        Me.chkUseFTPS.Location = New System.Drawing.Point(6, 19)
        Me.chkUseFTPS.Name = "chkUseFTPS"
        Me.chkUseFTPS.Size = New System.Drawing.Size(104, 17)
        Me.chkUseFTPS.TabIndex = 14
        Me.chkUseFTPS.Text = "Use FTPS (SSL)"
        Me.chkUseFTPS.UseVisualStyleBackColor = True
        '
        'cmbFTPMode
        '
        Me.cmbFTPMode.FormattingEnabled = True
        Me.cmbFTPMode.Items.AddRange(New Object() {"Passive", "Active"})
        Me.cmbFTPMode.Location = New System.Drawing.Point(293, 66)
        Me.cmbFTPMode.Name = "cmbFTPMode"
        Me.cmbFTPMode.Size = New System.Drawing.Size(121, 21)
        Me.cmbFTPMode.TabIndex = 15
        '
        'chkUseSftp
        '
        Me.chkUseSftp.AutoSize = True
        Me.chkUseSftp.Location = New System.Drawing.Point(6, 19)
        Me.chkUseSftp.Name = "chkUseSftp"
        Me.chkUseSftp.Size = New System.Drawing.Size(106, 17)
        Me.chkUseSftp.TabIndex = 16
        Me.chkUseSftp.Text = "Use SFTP (SSH)"
        Me.chkUseSftp.UseVisualStyleBackColor = True
        '
        'txtTemporaryExtension
        '
        Me.txtTemporaryExtension.Location = New System.Drawing.Point(569, 9)
        Me.txtTemporaryExtension.Name = "txtTemporaryExtension"
        Me.txtTemporaryExtension.Size = New System.Drawing.Size(45, 20)
        Me.txtTemporaryExtension.TabIndex = 18
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(457, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(106, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Temporary Extension"
        '
        'txtSSHCertificate
        '
        Me.txtSSHCertificate.Location = New System.Drawing.Point(104, 39)
        Me.txtSSHCertificate.Name = "txtSSHCertificate"
        Me.txtSSHCertificate.Size = New System.Drawing.Size(100, 20)
        Me.txtSSHCertificate.TabIndex = 20
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 42)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(79, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "SSH Certificate"
        '
        'txtOverridePort
        '
        Me.txtOverridePort.Location = New System.Drawing.Point(293, 40)
        Me.txtOverridePort.Name = "txtOverridePort"
        Me.txtOverridePort.Size = New System.Drawing.Size(52, 20)
        Me.txtOverridePort.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(219, 44)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 13)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "Override Port"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 147)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 29)
        Me.Label9.TabIndex = 26
        Me.Label9.Text = "FTP Server Validation Type"
        '
        'cmbServerValidationTypes
        '
        Me.cmbServerValidationTypes.FormattingEnabled = True
        Me.cmbServerValidationTypes.Items.AddRange(New Object() {"", "None", "Automatic", "Automatic No Name Check"})
        Me.cmbServerValidationTypes.Location = New System.Drawing.Point(103, 152)
        Me.cmbServerValidationTypes.Name = "cmbServerValidationTypes"
        Me.cmbServerValidationTypes.Size = New System.Drawing.Size(150, 21)
        Me.cmbServerValidationTypes.TabIndex = 27
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdoExplicit)
        Me.GroupBox1.Controls.Add(Me.rdoImplicit)
        Me.GroupBox1.Controls.Add(Me.chkTLS12)
        Me.GroupBox1.Controls.Add(Me.chkTLS13)
        Me.GroupBox1.Controls.Add(Me.chkTLS10)
        Me.GroupBox1.Controls.Add(Me.chkTLS11)
        Me.GroupBox1.Controls.Add(Me.chkUseFTPS)
        Me.GroupBox1.Location = New System.Drawing.Point(420, 44)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(164, 124)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "FTP"
        '
        'rdoExplicit
        '
        Me.rdoExplicit.AutoSize = True
        Me.rdoExplicit.Location = New System.Drawing.Point(84, 42)
        Me.rdoExplicit.Name = "rdoExplicit"
        Me.rdoExplicit.Size = New System.Drawing.Size(58, 17)
        Me.rdoExplicit.TabIndex = 26
        Me.rdoExplicit.TabStop = True
        Me.rdoExplicit.Text = "Explicit"
        Me.rdoExplicit.UseVisualStyleBackColor = True
        '
        'rdoImplicit
        '
        Me.rdoImplicit.AutoSize = True
        Me.rdoImplicit.Location = New System.Drawing.Point(21, 42)
        Me.rdoImplicit.Name = "rdoImplicit"
        Me.rdoImplicit.Size = New System.Drawing.Size(57, 17)
        Me.rdoImplicit.TabIndex = 26
        Me.rdoImplicit.TabStop = True
        Me.rdoImplicit.Text = "Implicit"
        Me.rdoImplicit.UseVisualStyleBackColor = True
        '
        'chkTLS12
        '
        Me.chkTLS12.AutoSize = True
        Me.chkTLS12.Enabled = False
        Me.chkTLS12.Location = New System.Drawing.Point(6, 88)
        Me.chkTLS12.Name = "chkTLS12"
        Me.chkTLS12.Size = New System.Drawing.Size(61, 17)
        Me.chkTLS12.TabIndex = 14
        Me.chkTLS12.Text = "TLS1.2"
        Me.chkTLS12.UseVisualStyleBackColor = True
        '
        'chkTLS13
        '
        Me.chkTLS13.AutoSize = True
        Me.chkTLS13.Enabled = False
        Me.chkTLS13.Location = New System.Drawing.Point(73, 88)
        Me.chkTLS13.Name = "chkTLS13"
        Me.chkTLS13.Size = New System.Drawing.Size(61, 17)
        Me.chkTLS13.TabIndex = 14
        Me.chkTLS13.Text = "TLS1.3"
        Me.chkTLS13.UseVisualStyleBackColor = True
        '
        'chkTLS10
        '
        Me.chkTLS10.AutoSize = True
        Me.chkTLS10.Enabled = False
        Me.chkTLS10.Location = New System.Drawing.Point(6, 64)
        Me.chkTLS10.Name = "chkTLS10"
        Me.chkTLS10.Size = New System.Drawing.Size(61, 17)
        Me.chkTLS10.TabIndex = 14
        Me.chkTLS10.Text = "TLS1.0"
        Me.chkTLS10.UseVisualStyleBackColor = True
        '
        'chkTLS11
        '
        Me.chkTLS11.AutoSize = True
        Me.chkTLS11.Enabled = False
        Me.chkTLS11.Location = New System.Drawing.Point(73, 64)
        Me.chkTLS11.Name = "chkTLS11"
        Me.chkTLS11.Size = New System.Drawing.Size(61, 17)
        Me.chkTLS11.TabIndex = 14
        Me.chkTLS11.Text = "TLS1.1"
        Me.chkTLS11.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnSelectFile)
        Me.GroupBox2.Controls.Add(Me.chkUseSftp)
        Me.GroupBox2.Controls.Add(Me.txtSSHPass)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtSSHCertificate)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Location = New System.Drawing.Point(590, 44)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(268, 124)
        Me.GroupBox2.TabIndex = 29
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "SSH"
        '
        'btnSelectFile
        '
        Me.btnSelectFile.Location = New System.Drawing.Point(204, 36)
        Me.btnSelectFile.Name = "btnSelectFile"
        Me.btnSelectFile.Size = New System.Drawing.Size(58, 23)
        Me.btnSelectFile.TabIndex = 30
        Me.btnSelectFile.Text = "File..."
        Me.btnSelectFile.UseVisualStyleBackColor = True
        '
        'txtSSHPass
        '
        Me.txtSSHPass.Location = New System.Drawing.Point(104, 65)
        Me.txtSSHPass.Name = "txtSSHPass"
        Me.txtSSHPass.Size = New System.Drawing.Size(100, 20)
        Me.txtSSHPass.TabIndex = 20
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(7, 68)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 13)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Cert Passphrase"
        '
        'btnTestConnection
        '
        Me.btnTestConnection.Location = New System.Drawing.Point(12, 326)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(97, 23)
        Me.btnTestConnection.TabIndex = 30
        Me.btnTestConnection.Text = "Test Connection"
        Me.btnTestConnection.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(870, 361)
        Me.Controls.Add(Me.btnTestConnection)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmbServerValidationTypes)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtOverridePort)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtTemporaryExtension)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cmbFTPMode)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GridPairs)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtFTPInterval)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtFTPPassword)
        Me.Controls.Add(Me.txtFTPLogin)
        Me.Controls.Add(Me.txtFTPAddress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(895, 10000)
        Me.MinimumSize = New System.Drawing.Size(693, 400)
        Me.Name = "Form1"
        Me.Text = "Lockdown FTP Config"
        CType(Me.GridPairs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtFTPAddress As TextBox
    Friend WithEvents txtFTPLogin As TextBox
    Friend WithEvents txtFTPPassword As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtFTPInterval As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cmdSave As Button
    Friend WithEvents GridPairs As DataGridView
    Friend WithEvents cmdCancel As Button
    Friend WithEvents chkUseFTPS As CheckBox
    Friend WithEvents cmbFTPMode As ComboBox
    Friend WithEvents chkUseSftp As CheckBox
    Friend WithEvents txtTemporaryExtension As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtSSHCertificate As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtOverridePort As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents cmbServerValidationTypes As ComboBox
    Friend WithEvents Local As DataGridViewTextBoxColumn
    Friend WithEvents Remote As DataGridViewTextBoxColumn
    Friend WithEvents FileFilter As DataGridViewTextBoxColumn
    Friend WithEvents FileAgeForUpload As DataGridViewTextBoxColumn
    Friend WithEvents SyncType As DataGridViewComboBoxColumn
    Friend WithEvents FileDisposal As DataGridViewComboBoxColumn
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents txtSSHPass As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents rdoExplicit As RadioButton
    Friend WithEvents rdoImplicit As RadioButton
    Friend WithEvents chkTLS12 As CheckBox
    Friend WithEvents chkTLS13 As CheckBox
    Friend WithEvents chkTLS11 As CheckBox
    Friend WithEvents chkTLS10 As CheckBox
    Friend WithEvents btnSelectFile As Button
    Friend WithEvents btnTestConnection As Button
End Class
