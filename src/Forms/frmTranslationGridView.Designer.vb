<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTranslationGridView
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblCritical = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.colModel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElementType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLevel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElementID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFile = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblCritical)
        Me.Panel1.Controls.Add(Me.lblStatus)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(900, 64)
        Me.Panel1.TabIndex = 0
        '
        'lblCritical
        '
        Me.lblCritical.AutoSize = True
        Me.lblCritical.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCritical.Location = New System.Drawing.Point(12, 8)
        Me.lblCritical.Name = "lblCritical"
        Me.lblCritical.TabIndex = 0
        Me.lblCritical.Text = "Critical File Status:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 30)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Legacy Levels:"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colModel, Me.colElementType, Me.colLevel, Me.colElementID, Me.colFile})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 64)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(900, 436)
        Me.DataGridView1.TabIndex = 1
        '
        'colModel
        '
        Me.colModel.HeaderText = "Model"
        Me.colModel.Name = "colModel"
        Me.colModel.ReadOnly = True
        Me.colModel.Width = 120
        '
        'colElementType
        '
        Me.colElementType.HeaderText = "Element Type"
        Me.colElementType.Name = "colElementType"
        Me.colElementType.ReadOnly = True
        Me.colElementType.Width = 200
        '
        'colLevel
        '
        Me.colLevel.HeaderText = "Level"
        Me.colLevel.Name = "colLevel"
        Me.colLevel.ReadOnly = True
        Me.colLevel.Width = 150
        '
        'colElementID
        '
        Me.colElementID.HeaderText = "Element ID"
        Me.colElementID.Name = "colElementID"
        Me.colElementID.ReadOnly = True
        Me.colElementID.Width = 80
        '
        'colFile
        '
        Me.colFile.HeaderText = "File"
        Me.colFile.Name = "colFile"
        Me.colFile.ReadOnly = True
        Me.colFile.Width = 300
        '
        'frmTranslationGridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 500)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmTranslationGridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QC Inspector"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCritical As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents colModel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colElementType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLevel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colElementID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFile As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
