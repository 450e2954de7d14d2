Namespace RenroVo.Sydarel.CoreUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.lblOptionName = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.GroupControl1 = New System.Windows.Forms.GroupBox()
        Me.chkGalaxyTrackUseSqlLogin = New System.Windows.Forms.CheckBox()
        Me.btnGalaxyTrackTestSqlConnectionString = New System.Windows.Forms.Button()
        Me.txtGalaxyTrackInitialCatalog = New System.Windows.Forms.TextBox()
        Me.pnlGalaxyTrackSQLLogin = New System.Windows.Forms.Panel()
        Me.txtGalaxyTrackSqlUser = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtGalaxyTrackSQLPassword = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtGalaxyTrackSQLDataSource = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupControl1.SuspendLayout()
        Me.pnlGalaxyTrackSQLLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblOptionName
        '
        Me.lblOptionName.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblOptionName.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptionName.Location = New System.Drawing.Point(39, 442)
        Me.lblOptionName.Margin = New System.Windows.Forms.Padding(3)
        Me.lblOptionName.Name = "lblOptionName"
        Me.lblOptionName.Size = New System.Drawing.Size(370, 24)
        Me.lblOptionName.TabIndex = 1
        Me.lblOptionName.Text = "Tool Notes"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(529, 442)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(610, 442)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(11, 426)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(674, 2)
        Me.lblSeparator.TabIndex = 3
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.chkGalaxyTrackUseSqlLogin)
        Me.GroupControl1.Controls.Add(Me.btnGalaxyTrackTestSqlConnectionString)
        Me.GroupControl1.Controls.Add(Me.txtGalaxyTrackInitialCatalog)
        Me.GroupControl1.Controls.Add(Me.pnlGalaxyTrackSQLLogin)
        Me.GroupControl1.Controls.Add(Me.Label10)
        Me.GroupControl1.Controls.Add(Me.txtGalaxyTrackSQLDataSource)
        Me.GroupControl1.Controls.Add(Me.Label2)
        Me.GroupControl1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl1.Location = New System.Drawing.Point(144, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(541, 119)
        Me.GroupControl1.TabIndex = 12
        Me.GroupControl1.TabStop = False
        Me.GroupControl1.Text = "CoreUI Database Settings"
        '
        'chkGalaxyTrackUseSqlLogin
        '
        Me.chkGalaxyTrackUseSqlLogin.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGalaxyTrackUseSqlLogin.Location = New System.Drawing.Point(287, 26)
        Me.chkGalaxyTrackUseSqlLogin.Name = "chkGalaxyTrackUseSqlLogin"
        Me.chkGalaxyTrackUseSqlLogin.Size = New System.Drawing.Size(114, 19)
        Me.chkGalaxyTrackUseSqlLogin.TabIndex = 13
        Me.chkGalaxyTrackUseSqlLogin.Text = "Use SQL Login"
        '
        'btnGalaxyTrackTestSqlConnectionString
        '
        Me.btnGalaxyTrackTestSqlConnectionString.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGalaxyTrackTestSqlConnectionString.Location = New System.Drawing.Point(5, 82)
        Me.btnGalaxyTrackTestSqlConnectionString.Name = "btnGalaxyTrackTestSqlConnectionString"
        Me.btnGalaxyTrackTestSqlConnectionString.Size = New System.Drawing.Size(170, 32)
        Me.btnGalaxyTrackTestSqlConnectionString.TabIndex = 9
        Me.btnGalaxyTrackTestSqlConnectionString.Text = "Test Database Connection"
        Me.btnGalaxyTrackTestSqlConnectionString.UseVisualStyleBackColor = True
        '
        'txtGalaxyTrackInitialCatalog
        '
        Me.txtGalaxyTrackInitialCatalog.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackInitialCatalog.Location = New System.Drawing.Point(94, 54)
        Me.txtGalaxyTrackInitialCatalog.Name = "txtGalaxyTrackInitialCatalog"
        Me.txtGalaxyTrackInitialCatalog.Size = New System.Drawing.Size(174, 23)
        Me.txtGalaxyTrackInitialCatalog.TabIndex = 3
        '
        'pnlGalaxyTrackSQLLogin
        '
        Me.pnlGalaxyTrackSQLLogin.Controls.Add(Me.txtGalaxyTrackSqlUser)
        Me.pnlGalaxyTrackSQLLogin.Controls.Add(Me.Label11)
        Me.pnlGalaxyTrackSQLLogin.Controls.Add(Me.Label12)
        Me.pnlGalaxyTrackSQLLogin.Controls.Add(Me.txtGalaxyTrackSQLPassword)
        Me.pnlGalaxyTrackSQLLogin.Location = New System.Drawing.Point(289, 48)
        Me.pnlGalaxyTrackSQLLogin.Name = "pnlGalaxyTrackSQLLogin"
        Me.pnlGalaxyTrackSQLLogin.Size = New System.Drawing.Size(242, 60)
        Me.pnlGalaxyTrackSQLLogin.TabIndex = 10
        '
        'txtGalaxyTrackSqlUser
        '
        Me.txtGalaxyTrackSqlUser.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSqlUser.Location = New System.Drawing.Point(76, 4)
        Me.txtGalaxyTrackSqlUser.Name = "txtGalaxyTrackSqlUser"
        Me.txtGalaxyTrackSqlUser.Size = New System.Drawing.Size(157, 23)
        Me.txtGalaxyTrackSqlUser.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(24, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(46, 15)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "User ID"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(10, 35)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 15)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Password"
        '
        'txtGalaxyTrackSQLPassword
        '
        Me.txtGalaxyTrackSQLPassword.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSQLPassword.Location = New System.Drawing.Point(76, 32)
        Me.txtGalaxyTrackSQLPassword.Name = "txtGalaxyTrackSQLPassword"
        Me.txtGalaxyTrackSQLPassword.Size = New System.Drawing.Size(157, 23)
        Me.txtGalaxyTrackSQLPassword.TabIndex = 7
        Me.txtGalaxyTrackSQLPassword.UseSystemPasswordChar = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 57)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(83, 15)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Database ->"
        '
        'txtGalaxyTrackSQLDataSource
        '
        Me.txtGalaxyTrackSQLDataSource.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGalaxyTrackSQLDataSource.Location = New System.Drawing.Point(94, 28)
        Me.txtGalaxyTrackSQLDataSource.Name = "txtGalaxyTrackSQLDataSource"
        Me.txtGalaxyTrackSQLDataSource.Size = New System.Drawing.Size(174, 23)
        Me.txtGalaxyTrackSQLDataSource.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(15, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Data Source"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(696, 477)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.lblOptionName)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.pnlGalaxyTrackSQLLogin.ResumeLayout(False)
        Me.pnlGalaxyTrackSQLLogin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblOptionName As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblSeparator As Label
    Friend WithEvents GroupControl1 As GroupBox
    Friend WithEvents btnGalaxyTrackTestSqlConnectionString As Button
    Friend WithEvents txtGalaxyTrackInitialCatalog As TextBox
    Friend WithEvents pnlGalaxyTrackSQLLogin As Panel
    Friend WithEvents txtGalaxyTrackSqlUser As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtGalaxyTrackSQLPassword As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents txtGalaxyTrackSQLDataSource As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents chkGalaxyTrackUseSqlLogin As CheckBox
End Class
End Namespace
