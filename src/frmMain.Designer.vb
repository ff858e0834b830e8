<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCertificatePath = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.txtHostName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.Subject_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Issuer_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Expiration_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Thumbprint_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SerialNumber_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ReLoadListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToTargetFolderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.BindToThisCertificateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteSelectedCertificatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSelectCertificateFile = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblCertSubject = New System.Windows.Forms.Label()
        Me.lblCertIssuer = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblCertExpiration = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdReload = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cmdBind = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNewThumbprint = New System.Windows.Forms.TextBox()
        Me.cmdInstallCertificate = New System.Windows.Forms.Button()
        Me.cboIisSite = New System.Windows.Forms.ComboBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txtTargetFolder = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmdTargetFolder = New System.Windows.Forms.Button()
        Me.txtCertificatePassword = New System.Windows.Forms.TextBox()
        Me.lblPasswordLabel = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Exportable_c = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Certificate Path"
        '
        'txtCertificatePath
        '
        Me.txtCertificatePath.Location = New System.Drawing.Point(129, 19)
        Me.txtCertificatePath.Name = "txtCertificatePath"
        Me.txtCertificatePath.Size = New System.Drawing.Size(343, 20)
        Me.txtCertificatePath.TabIndex = 2
        Me.txtCertificatePath.Text = "C:\Certificates\StarDotZaldatia.pfx"
        Me.txtCertificatePath.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'txtHostName
        '
        Me.txtHostName.Location = New System.Drawing.Point(129, 19)
        Me.txtHostName.Name = "txtHostName"
        Me.txtHostName.Size = New System.Drawing.Size(343, 20)
        Me.txtHostName.TabIndex = 6
        Me.txtHostName.Text = "*.zaldatia.com"
        Me.txtHostName.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Host Name"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "IIS Site"
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Subject_c, Me.Issuer_c, Me.Expiration_c, Me.Thumbprint_c, Me.SerialNumber_c, Me.Exportable_c})
        Me.ListView1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(6, 19)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(612, 155)
        Me.ListView1.TabIndex = 9
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'Subject_c
        '
        Me.Subject_c.Text = "Subject"
        Me.Subject_c.Width = 208
        '
        'Issuer_c
        '
        Me.Issuer_c.Text = "Issuer"
        Me.Issuer_c.Width = 176
        '
        'Expiration_c
        '
        Me.Expiration_c.Text = "Expiration"
        Me.Expiration_c.Width = 123
        '
        'Thumbprint_c
        '
        Me.Thumbprint_c.Text = "Thumbprint"
        Me.Thumbprint_c.Width = 0
        '
        'SerialNumber_c
        '
        Me.SerialNumber_c.Text = "Serial Number"
        Me.SerialNumber_c.Width = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReLoadListToolStripMenuItem, Me.ExportToTargetFolderToolStripMenuItem, Me.ToolStripMenuItem1, Me.BindToThisCertificateToolStripMenuItem, Me.ToolStripMenuItem2, Me.DeleteSelectedCertificatesToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(225, 104)
        '
        'ReLoadListToolStripMenuItem
        '
        Me.ReLoadListToolStripMenuItem.Name = "ReLoadListToolStripMenuItem"
        Me.ReLoadListToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.ReLoadListToolStripMenuItem.Text = "ReLoad List"
        '
        'ExportToTargetFolderToolStripMenuItem
        '
        Me.ExportToTargetFolderToolStripMenuItem.Name = "ExportToTargetFolderToolStripMenuItem"
        Me.ExportToTargetFolderToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.ExportToTargetFolderToolStripMenuItem.Text = "Export To Target Folder"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(221, 6)
        '
        'BindToThisCertificateToolStripMenuItem
        '
        Me.BindToThisCertificateToolStripMenuItem.Name = "BindToThisCertificateToolStripMenuItem"
        Me.BindToThisCertificateToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.BindToThisCertificateToolStripMenuItem.Text = "Bind To This Certificate"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(221, 6)
        '
        'DeleteSelectedCertificatesToolStripMenuItem
        '
        Me.DeleteSelectedCertificatesToolStripMenuItem.Name = "DeleteSelectedCertificatesToolStripMenuItem"
        Me.DeleteSelectedCertificatesToolStripMenuItem.Size = New System.Drawing.Size(224, 22)
        Me.DeleteSelectedCertificatesToolStripMenuItem.Text = "Delete Selected Certificate(s)"
        '
        'cmdSelectCertificateFile
        '
        Me.cmdSelectCertificateFile.Location = New System.Drawing.Point(478, 17)
        Me.cmdSelectCertificateFile.Name = "cmdSelectCertificateFile"
        Me.cmdSelectCertificateFile.Size = New System.Drawing.Size(135, 23)
        Me.cmdSelectCertificateFile.TabIndex = 10
        Me.cmdSelectCertificateFile.Text = "Select Certificate File"
        Me.cmdSelectCertificateFile.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Certificate Name"
        '
        'lblCertSubject
        '
        Me.lblCertSubject.AutoSize = True
        Me.lblCertSubject.Location = New System.Drawing.Point(126, 52)
        Me.lblCertSubject.Name = "lblCertSubject"
        Me.lblCertSubject.Size = New System.Drawing.Size(27, 13)
        Me.lblCertSubject.TabIndex = 12
        Me.lblCertSubject.Text = "N/A"
        '
        'lblCertIssuer
        '
        Me.lblCertIssuer.AutoSize = True
        Me.lblCertIssuer.Location = New System.Drawing.Point(126, 67)
        Me.lblCertIssuer.Name = "lblCertIssuer"
        Me.lblCertIssuer.Size = New System.Drawing.Size(27, 13)
        Me.lblCertIssuer.TabIndex = 14
        Me.lblCertIssuer.Text = "N/A"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 67)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Certificate Issuer"
        '
        'lblCertExpiration
        '
        Me.lblCertExpiration.AutoSize = True
        Me.lblCertExpiration.Location = New System.Drawing.Point(126, 82)
        Me.lblCertExpiration.Name = "lblCertExpiration"
        Me.lblCertExpiration.Size = New System.Drawing.Size(27, 13)
        Me.lblCertExpiration.TabIndex = 16
        Me.lblCertExpiration.Text = "N/A"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(13, 82)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(103, 13)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "Certificate Expiration"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ListView1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(624, 182)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Installed Certificates"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdReload)
        Me.GroupBox2.Controls.Add(Me.txtCertificatePath)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.lblCertExpiration)
        Me.GroupBox2.Controls.Add(Me.cmdSelectCertificateFile)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.lblCertIssuer)
        Me.GroupBox2.Controls.Add(Me.lblCertSubject)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 322)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(624, 107)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select a Certificate File"
        '
        'cmdReload
        '
        Me.cmdReload.Location = New System.Drawing.Point(478, 62)
        Me.cmdReload.Name = "cmdReload"
        Me.cmdReload.Size = New System.Drawing.Size(135, 23)
        Me.cmdReload.TabIndex = 17
        Me.cmdReload.Text = "Reload Select Certificate"
        Me.cmdReload.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdBind)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.txtNewThumbprint)
        Me.GroupBox3.Controls.Add(Me.cmdInstallCertificate)
        Me.GroupBox3.Controls.Add(Me.cboIisSite)
        Me.GroupBox3.Controls.Add(Me.txtHostName)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 435)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(624, 111)
        Me.GroupBox3.TabIndex = 19
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Install Certificate From File"
        '
        'cmdBind
        '
        Me.cmdBind.Location = New System.Drawing.Point(478, 69)
        Me.cmdBind.Name = "cmdBind"
        Me.cmdBind.Size = New System.Drawing.Size(135, 23)
        Me.cmdBind.TabIndex = 15
        Me.cmdBind.Text = "Bind HTTPs"
        Me.cmdBind.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "New Thumbprint"
        '
        'txtNewThumbprint
        '
        Me.txtNewThumbprint.Location = New System.Drawing.Point(129, 45)
        Me.txtNewThumbprint.Name = "txtNewThumbprint"
        Me.txtNewThumbprint.ReadOnly = True
        Me.txtNewThumbprint.Size = New System.Drawing.Size(343, 20)
        Me.txtNewThumbprint.TabIndex = 13
        Me.txtNewThumbprint.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdInstallCertificate
        '
        Me.cmdInstallCertificate.Location = New System.Drawing.Point(478, 43)
        Me.cmdInstallCertificate.Name = "cmdInstallCertificate"
        Me.cmdInstallCertificate.Size = New System.Drawing.Size(135, 23)
        Me.cmdInstallCertificate.TabIndex = 11
        Me.cmdInstallCertificate.Text = "Install Certificate"
        Me.cmdInstallCertificate.UseVisualStyleBackColor = True
        '
        'cboIisSite
        '
        Me.cboIisSite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIisSite.FormattingEnabled = True
        Me.cboIisSite.Location = New System.Drawing.Point(129, 71)
        Me.cboIisSite.Name = "cboIisSite"
        Me.cboIisSite.Size = New System.Drawing.Size(343, 21)
        Me.cboIisSite.TabIndex = 8
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txtTargetFolder)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.cmdTargetFolder)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 200)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(624, 55)
        Me.GroupBox4.TabIndex = 20
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Export Folder"
        '
        'txtTargetFolder
        '
        Me.txtTargetFolder.Location = New System.Drawing.Point(129, 19)
        Me.txtTargetFolder.Name = "txtTargetFolder"
        Me.txtTargetFolder.Size = New System.Drawing.Size(343, 20)
        Me.txtTargetFolder.TabIndex = 12
        Me.txtTargetFolder.Text = "C:\Certificates"
        Me.txtTargetFolder.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 13)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Folder for Export"
        '
        'cmdTargetFolder
        '
        Me.cmdTargetFolder.Location = New System.Drawing.Point(478, 17)
        Me.cmdTargetFolder.Name = "cmdTargetFolder"
        Me.cmdTargetFolder.Size = New System.Drawing.Size(135, 23)
        Me.cmdTargetFolder.TabIndex = 13
        Me.cmdTargetFolder.Text = "Select Target Folder"
        Me.cmdTargetFolder.UseVisualStyleBackColor = True
        '
        'txtCertificatePassword
        '
        Me.txtCertificatePassword.Location = New System.Drawing.Point(129, 19)
        Me.txtCertificatePassword.Name = "txtCertificatePassword"
        Me.txtCertificatePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtCertificatePassword.Size = New System.Drawing.Size(343, 20)
        Me.txtCertificatePassword.TabIndex = 18
        Me.txtCertificatePassword.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPasswordLabel
        '
        Me.lblPasswordLabel.AutoSize = True
        Me.lblPasswordLabel.Location = New System.Drawing.Point(13, 22)
        Me.lblPasswordLabel.Name = "lblPasswordLabel"
        Me.lblPasswordLabel.Size = New System.Drawing.Size(103, 13)
        Me.lblPasswordLabel.TabIndex = 17
        Me.lblPasswordLabel.Text = "Certificate Password"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txtCertificatePassword)
        Me.GroupBox5.Controls.Add(Me.lblPasswordLabel)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 261)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(624, 55)
        Me.GroupBox5.TabIndex = 21
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Password To Use When Exporting And Importing"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'Exportable_c
        '
        Me.Exportable_c.Text = "Exportable"
        Me.Exportable_c.Width = 66
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(646, 558)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents txtCertificatePath As TextBox
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents txtHostName As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents ListView1 As ListView
    Friend WithEvents Subject_c As ColumnHeader
    Friend WithEvents Issuer_c As ColumnHeader
    Friend WithEvents Expiration_c As ColumnHeader
    Friend WithEvents Thumbprint_c As ColumnHeader
    Friend WithEvents SerialNumber_c As ColumnHeader
    Friend WithEvents cmdSelectCertificateFile As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents lblCertSubject As Label
    Friend WithEvents lblCertIssuer As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents lblCertExpiration As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents txtTargetFolder As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents cmdTargetFolder As Button
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ExportToTargetFolderToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents txtCertificatePassword As TextBox
    Friend WithEvents lblPasswordLabel As Label
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents cboIisSite As ComboBox
    Friend WithEvents cmdInstallCertificate As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents txtNewThumbprint As TextBox
    Friend WithEvents ReLoadListToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents cmdBind As Button
    Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Friend WithEvents BindToThisCertificateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents cmdReload As Button
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents DeleteSelectedCertificatesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Exportable_c As ColumnHeader
End Class
