Namespace RenroVo.Sydarel.CoreUI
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
        Me.lvwStations = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colIPAddress = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colActivationKey = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colLicense = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colOnLine = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colEnabled = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRunning = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colLastTransaction = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.stsMain = New System.Windows.Forms.StatusStrip()
        Me.lblDatabaseStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pnlButtons.SuspendLayout()
        Me.stsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwStations
        '
        Me.lvwStations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colDescription, Me.colIPAddress, Me.colActivationKey, Me.colLicense, Me.colOnLine, Me.colEnabled, Me.colRunning, Me.colLastTransaction})
        Me.lvwStations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvwStations.FullRowSelect = True
        Me.lvwStations.GridLines = True
        Me.lvwStations.HideSelection = False
        Me.lvwStations.Location = New System.Drawing.Point(0, 40)
        Me.lvwStations.MultiSelect = False
        Me.lvwStations.Name = "lvwStations"
        Me.lvwStations.Size = New System.Drawing.Size(884, 399)
        Me.lvwStations.TabIndex = 1
        Me.lvwStations.UseCompatibleStateImageBehavior = False
        Me.lvwStations.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Name"
        Me.colName.Width = 100
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 160
        '
        'colIPAddress
        '
        Me.colIPAddress.Text = "IP Address"
        Me.colIPAddress.Width = 100
        '
        'colActivationKey
        '
        Me.colActivationKey.Text = "Activation Key"
        Me.colActivationKey.Width = 120
        '
        'colLicense
        '
        Me.colLicense.Text = "License"
        Me.colLicense.Width = 55
        '
        'colOnLine
        '
        Me.colOnLine.Text = "On Line"
        Me.colOnLine.Width = 55
        '
        'colEnabled
        '
        Me.colEnabled.Text = "Enabled"
        Me.colEnabled.Width = 55
        '
        'colRunning
        '
        Me.colRunning.Text = "Running"
        Me.colRunning.Width = 55
        '
        'colLastTransaction
        '
        Me.colLastTransaction.Text = "Last Transaction"
        Me.colLastTransaction.Width = 180
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnAdd)
        Me.pnlButtons.Controls.Add(Me.btnEdit)
        Me.pnlButtons.Controls.Add(Me.btnDelete)
        Me.pnlButtons.Controls.Add(Me.btnOptions)
        Me.pnlButtons.Controls.Add(Me.btnRefresh)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlButtons.Location = New System.Drawing.Point(0, 0)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(884, 40)
        Me.pnlButtons.TabIndex = 0
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(8, 8)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 0
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Location = New System.Drawing.Point(89, 8)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(75, 23)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(170, 8)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnOptions
        '
        Me.btnOptions.Location = New System.Drawing.Point(251, 8)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(75, 23)
        Me.btnOptions.TabIndex = 3
        Me.btnOptions.Text = "Options"
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(332, 8)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 4
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'stsMain
        '
        Me.stsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblDatabaseStatus})
        Me.stsMain.Location = New System.Drawing.Point(0, 439)
        Me.stsMain.Name = "stsMain"
        Me.stsMain.Size = New System.Drawing.Size(884, 22)
        Me.stsMain.TabIndex = 2
        '
        'lblDatabaseStatus
        '
        Me.lblDatabaseStatus.Name = "lblDatabaseStatus"
        Me.lblDatabaseStatus.Size = New System.Drawing.Size(869, 17)
        Me.lblDatabaseStatus.Spring = True
        Me.lblDatabaseStatus.Text = "Database: unknown"
        Me.lblDatabaseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 461)
        Me.Controls.Add(Me.lvwStations)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.stsMain)
        Me.Name = "frmMain"
        Me.Text = "GalaxyTrack Sydarel CoreUI"
        Me.pnlButtons.ResumeLayout(False)
        Me.stsMain.ResumeLayout(False)
        Me.stsMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lvwStations As ListView
    Friend WithEvents colName As ColumnHeader
    Friend WithEvents colDescription As ColumnHeader
    Friend WithEvents colIPAddress As ColumnHeader
    Friend WithEvents colActivationKey As ColumnHeader
    Friend WithEvents colLicense As ColumnHeader
    Friend WithEvents colOnLine As ColumnHeader
    Friend WithEvents colEnabled As ColumnHeader
    Friend WithEvents colRunning As ColumnHeader
    Friend WithEvents colLastTransaction As ColumnHeader
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnEdit As Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnOptions As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents stsMain As StatusStrip
    Friend WithEvents lblDatabaseStatus As ToolStripStatusLabel
End Class
End Namespace
