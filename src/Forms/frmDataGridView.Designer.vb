<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataGridView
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
        Me.LabelRulename = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.txtModelDetected = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.colModel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElementType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvalidLevel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvalidColor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvalidWeight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInvalidLineStyle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colElementID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFile = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFeatureDefinition = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblCritical)
        Me.Panel1.Controls.Add(Me.LabelRulename)
        Me.Panel1.Controls.Add(Me.lblStatus)
        Me.Panel1.Controls.Add(Me.txtModelDetected)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(900, 94)
        Me.Panel1.TabIndex = 0
        '
        'lblCritical
        '
        Me.lblCritical.AutoSize = True
        Me.lblCritical.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCritical.Location = New System.Drawing.Point(12, 8)
        Me.lblCritical.Name = "lblCritical"
        Me.lblCritical.TabIndex = 0
        Me.lblCritical.Text = "QC Status:"
        '
        'LabelRulename
        '
        Me.LabelRulename.AutoSize = True
        Me.LabelRulename.Location = New System.Drawing.Point(12, 30)
        Me.LabelRulename.Name = "LabelRulename"
        Me.LabelRulename.TabIndex = 1
        Me.LabelRulename.Text = "Rule:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 50)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "QC Compliance:"
        '
        'txtModelDetected
        '
        Me.txtModelDetected.AutoSize = True
        Me.txtModelDetected.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtModelDetected.Location = New System.Drawing.Point(12, 70)
        Me.txtModelDetected.Name = "txtModelDetected"
        Me.txtModelDetected.TabIndex = 3
        Me.txtModelDetected.Text = "3D model (-3d) detected: its rows are shown in orange"
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colModel, Me.colElementType, Me.colInvalidLevel, Me.colInvalidColor, Me.colInvalidWeight, Me.colInvalidLineStyle, Me.colElementID, Me.colFile, Me.colFeatureDefinition})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 94)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.Size = New System.Drawing.Size(900, 406)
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
        'colInvalidLevel
        '
        Me.colInvalidLevel.HeaderText = "Invalid Level"
        Me.colInvalidLevel.Name = "colInvalidLevel"
        Me.colInvalidLevel.ReadOnly = True
        Me.colInvalidLevel.Width = 120
        '
        'colInvalidColor
        '
        Me.colInvalidColor.HeaderText = "Invalid Color"
        Me.colInvalidColor.Name = "colInvalidColor"
        Me.colInvalidColor.ReadOnly = True
        Me.colInvalidColor.Width = 80
        '
        'colInvalidWeight
        '
        Me.colInvalidWeight.HeaderText = "Invalid Weight"
        Me.colInvalidWeight.Name = "colInvalidWeight"
        Me.colInvalidWeight.ReadOnly = True
        Me.colInvalidWeight.Width = 80
        '
        'colInvalidLineStyle
        '
        Me.colInvalidLineStyle.HeaderText = "Invalid Line Style"
        Me.colInvalidLineStyle.Name = "colInvalidLineStyle"
        Me.colInvalidLineStyle.ReadOnly = True
        Me.colInvalidLineStyle.Width = 100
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
        Me.colFile.Width = 250
        '
        'colFeatureDefinition
        '
        Me.colFeatureDefinition.HeaderText = "Feature Definition"
        Me.colFeatureDefinition.Name = "colFeatureDefinition"
        Me.colFeatureDefinition.ReadOnly = True
        Me.colFeatureDefinition.Width = 150
        '
        'frmDataGridView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 500)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmDataGridView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QC Inspector"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCritical As System.Windows.Forms.Label
    Friend WithEvents LabelRulename As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents txtModelDetected As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents colModel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colElementType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvalidLevel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvalidColor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvalidWeight As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInvalidLineStyle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colElementID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFile As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFeatureDefinition As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
