<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDataLoader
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDataLoader))
        Me.DGView = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.BtnSave = New System.Windows.Forms.Button()
        Me.Tbx_Instructions = New System.Windows.Forms.TextBox()
        Me.LblVersion = New System.Windows.Forms.Label()
        Me.LblLastUpdate = New System.Windows.Forms.Label()
        Me.LblSchool = New System.Windows.Forms.Label()
        Me.ColDisplay = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColDecValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColSortOrder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColToolTip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PrimaryKeyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserDefinedDataIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TargetIdDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TxtValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DatValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BooValueDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataClassDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IsDirtyDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.IsInEditDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.IsNewDataGridViewCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.UserDefinedDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UserDefinedDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGView
        '
        Me.DGView.AllowUserToAddRows = False
        Me.DGView.AllowUserToDeleteRows = False
        Me.DGView.AllowUserToResizeColumns = False
        Me.DGView.AllowUserToResizeRows = False
        Me.DGView.AutoGenerateColumns = False
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.DGView.ColumnHeadersHeight = 25
        Me.DGView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DGView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColDisplay, Me.ColDecValue, Me.ColSortOrder, Me.ColToolTip, Me.PrimaryKeyDataGridViewTextBoxColumn, Me.UserDefinedDataIdDataGridViewTextBoxColumn, Me.UserDefinedFieldIdDataGridViewTextBoxColumn, Me.TargetIdDataGridViewTextBoxColumn, Me.TxtValueDataGridViewTextBoxColumn, Me.DatValueDataGridViewTextBoxColumn, Me.BooValueDataGridViewTextBoxColumn, Me.DataClassDataGridViewTextBoxColumn, Me.IsDirtyDataGridViewCheckBoxColumn, Me.IsInEditDataGridViewCheckBoxColumn, Me.IsNewDataGridViewCheckBoxColumn})
        Me.DGView.DataSource = Me.UserDefinedDataBindingSource
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGView.DefaultCellStyle = DataGridViewCellStyle9
        Me.DGView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.DGView.Location = New System.Drawing.Point(16, 153)
        Me.DGView.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.DGView.Name = "DGView"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGView.RowHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGView.RowHeadersWidth = 25
        Me.DGView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.Black
        Me.DGView.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DGView.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White
        Me.DGView.RowTemplate.DefaultCellStyle.ForeColor = System.Drawing.Color.Black
        Me.DGView.RowTemplate.DefaultCellStyle.SelectionBackColor = System.Drawing.Color.White
        Me.DGView.RowTemplate.DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
        Me.DGView.RowTemplate.Height = 25
        Me.DGView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DGView.Size = New System.Drawing.Size(541, 380)
        Me.DGView.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label1.Location = New System.Drawing.Point(16, 34)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 14)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Instructions"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(15, 133)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(253, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Numeric Information Requested"
        '
        'BtnExit
        '
        Me.BtnExit.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnExit.Image = My.Resources.Resources.ExitForm_24
        Me.BtnExit.Location = New System.Drawing.Point(481, 541)
        Me.BtnExit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(77, 76)
        Me.BtnExit.TabIndex = 8
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'BtnSave
        '
        Me.BtnSave.Enabled = False
        Me.BtnSave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSave.Image = My.Resources.Resources.GreenCheckmark
        Me.BtnSave.Location = New System.Drawing.Point(395, 540)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(77, 76)
        Me.BtnSave.TabIndex = 7
        Me.BtnSave.Text = "Save"
        Me.BtnSave.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.BtnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnSave.UseVisualStyleBackColor = True
        '
        'Tbx_Instructions
        '
        Me.Tbx_Instructions.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Tbx_Instructions.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tbx_Instructions.ForeColor = System.Drawing.Color.Black
        Me.Tbx_Instructions.Location = New System.Drawing.Point(16, 53)
        Me.Tbx_Instructions.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Tbx_Instructions.Multiline = True
        Me.Tbx_Instructions.Name = "Tbx_Instructions"
        Me.Tbx_Instructions.ReadOnly = True
        Me.Tbx_Instructions.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Tbx_Instructions.Size = New System.Drawing.Size(540, 72)
        Me.Tbx_Instructions.TabIndex = 13
        Me.Tbx_Instructions.TabStop = False
        '
        'LblVersion
        '
        Me.LblVersion.AutoSize = True
        Me.LblVersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblVersion.Location = New System.Drawing.Point(16, 596)
        Me.LblVersion.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblVersion.Name = "LblVersion"
        Me.LblVersion.Size = New System.Drawing.Size(42, 13)
        Me.LblVersion.TabIndex = 14
        Me.LblVersion.Text = "Version"
        '
        'LblLastUpdate
        '
        Me.LblLastUpdate.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.LblLastUpdate.Location = New System.Drawing.Point(289, 133)
        Me.LblLastUpdate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblLastUpdate.Name = "LblLastUpdate"
        Me.LblLastUpdate.Size = New System.Drawing.Size(268, 16)
        Me.LblLastUpdate.TabIndex = 12
        Me.LblLastUpdate.Text = "Last Modified:       "
        Me.LblLastUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblSchool
        '
        Me.LblSchool.BackColor = System.Drawing.SystemColors.Control
        Me.LblSchool.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSchool.Location = New System.Drawing.Point(17, 5)
        Me.LblSchool.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblSchool.Name = "LblSchool"
        Me.LblSchool.Size = New System.Drawing.Size(541, 32)
        Me.LblSchool.TabIndex = 15
        Me.LblSchool.Text = "School Name Here"
        Me.LblSchool.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ColDisplay
        '
        Me.ColDisplay.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.ColDisplay.DataPropertyName = "DisplayText"
        DataGridViewCellStyle3.Padding = New System.Windows.Forms.Padding(4)
        Me.ColDisplay.DefaultCellStyle = DataGridViewCellStyle3
        Me.ColDisplay.HeaderText = "Field Name"
        Me.ColDisplay.Name = "ColDisplay"
        Me.ColDisplay.ReadOnly = True
        Me.ColDisplay.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'ColDecValue
        '
        Me.ColDecValue.DataPropertyName = "DecValue"
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = "0"
        Me.ColDecValue.DefaultCellStyle = DataGridViewCellStyle4
        Me.ColDecValue.HeaderText = "Value"
        Me.ColDecValue.MaxInputLength = 19
        Me.ColDecValue.MinimumWidth = 150
        Me.ColDecValue.Name = "ColDecValue"
        Me.ColDecValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColDecValue.Width = 150
        '
        'ColSortOrder
        '
        Me.ColSortOrder.DataPropertyName = "SortOrder"
        Me.ColSortOrder.HeaderText = "SortOrder"
        Me.ColSortOrder.Name = "ColSortOrder"
        Me.ColSortOrder.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.ColSortOrder.Visible = False
        Me.ColSortOrder.Width = 50
        '
        'ColToolTip
        '
        Me.ColToolTip.DataPropertyName = "Tooltip"
        Me.ColToolTip.HeaderText = "Tooltip"
        Me.ColToolTip.Name = "ColToolTip"
        Me.ColToolTip.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColToolTip.Visible = False
        '
        'PrimaryKeyDataGridViewTextBoxColumn
        '
        Me.PrimaryKeyDataGridViewTextBoxColumn.DataPropertyName = "PrimaryKey"
        Me.PrimaryKeyDataGridViewTextBoxColumn.HeaderText = "PrimaryKey"
        Me.PrimaryKeyDataGridViewTextBoxColumn.Name = "PrimaryKeyDataGridViewTextBoxColumn"
        Me.PrimaryKeyDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PrimaryKeyDataGridViewTextBoxColumn.Visible = False
        '
        'UserDefinedDataIdDataGridViewTextBoxColumn
        '
        Me.UserDefinedDataIdDataGridViewTextBoxColumn.DataPropertyName = "UserDefinedDataId"
        Me.UserDefinedDataIdDataGridViewTextBoxColumn.HeaderText = "UserDefinedDataId"
        Me.UserDefinedDataIdDataGridViewTextBoxColumn.Name = "UserDefinedDataIdDataGridViewTextBoxColumn"
        Me.UserDefinedDataIdDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.UserDefinedDataIdDataGridViewTextBoxColumn.Visible = False
        '
        'UserDefinedFieldIdDataGridViewTextBoxColumn
        '
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn.DataPropertyName = "UserDefinedFieldId"
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn.HeaderText = "UserDefinedFieldId"
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn.Name = "UserDefinedFieldIdDataGridViewTextBoxColumn"
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.UserDefinedFieldIdDataGridViewTextBoxColumn.Visible = False
        '
        'TargetIdDataGridViewTextBoxColumn
        '
        Me.TargetIdDataGridViewTextBoxColumn.DataPropertyName = "TargetId"
        Me.TargetIdDataGridViewTextBoxColumn.HeaderText = "TargetId"
        Me.TargetIdDataGridViewTextBoxColumn.Name = "TargetIdDataGridViewTextBoxColumn"
        Me.TargetIdDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TargetIdDataGridViewTextBoxColumn.Visible = False
        '
        'TxtValueDataGridViewTextBoxColumn
        '
        Me.TxtValueDataGridViewTextBoxColumn.DataPropertyName = "TxtValue"
        Me.TxtValueDataGridViewTextBoxColumn.HeaderText = "TxtValue"
        Me.TxtValueDataGridViewTextBoxColumn.Name = "TxtValueDataGridViewTextBoxColumn"
        Me.TxtValueDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.TxtValueDataGridViewTextBoxColumn.Visible = False
        '
        'DatValueDataGridViewTextBoxColumn
        '
        Me.DatValueDataGridViewTextBoxColumn.DataPropertyName = "DatValue"
        Me.DatValueDataGridViewTextBoxColumn.HeaderText = "DatValue"
        Me.DatValueDataGridViewTextBoxColumn.MaxInputLength = 19
        Me.DatValueDataGridViewTextBoxColumn.MinimumWidth = 100
        Me.DatValueDataGridViewTextBoxColumn.Name = "DatValueDataGridViewTextBoxColumn"
        Me.DatValueDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DatValueDataGridViewTextBoxColumn.Visible = False
        '
        'BooValueDataGridViewTextBoxColumn
        '
        Me.BooValueDataGridViewTextBoxColumn.DataPropertyName = "BooValue"
        Me.BooValueDataGridViewTextBoxColumn.HeaderText = "BooValue"
        Me.BooValueDataGridViewTextBoxColumn.Name = "BooValueDataGridViewTextBoxColumn"
        Me.BooValueDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.BooValueDataGridViewTextBoxColumn.Visible = False
        '
        'DataClassDataGridViewTextBoxColumn
        '
        Me.DataClassDataGridViewTextBoxColumn.DataPropertyName = "DataClass"
        Me.DataClassDataGridViewTextBoxColumn.HeaderText = "DataClass"
        Me.DataClassDataGridViewTextBoxColumn.Name = "DataClassDataGridViewTextBoxColumn"
        Me.DataClassDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataClassDataGridViewTextBoxColumn.Visible = False
        '
        'IsDirtyDataGridViewCheckBoxColumn
        '
        Me.IsDirtyDataGridViewCheckBoxColumn.DataPropertyName = "IsDirty"
        Me.IsDirtyDataGridViewCheckBoxColumn.HeaderText = "IsDirty"
        Me.IsDirtyDataGridViewCheckBoxColumn.Name = "IsDirtyDataGridViewCheckBoxColumn"
        Me.IsDirtyDataGridViewCheckBoxColumn.ReadOnly = True
        Me.IsDirtyDataGridViewCheckBoxColumn.Visible = False
        '
        'IsInEditDataGridViewCheckBoxColumn
        '
        Me.IsInEditDataGridViewCheckBoxColumn.DataPropertyName = "IsInEdit"
        Me.IsInEditDataGridViewCheckBoxColumn.HeaderText = "IsInEdit"
        Me.IsInEditDataGridViewCheckBoxColumn.Name = "IsInEditDataGridViewCheckBoxColumn"
        Me.IsInEditDataGridViewCheckBoxColumn.ReadOnly = True
        Me.IsInEditDataGridViewCheckBoxColumn.Visible = False
        '
        'IsNewDataGridViewCheckBoxColumn
        '
        Me.IsNewDataGridViewCheckBoxColumn.DataPropertyName = "IsNew"
        Me.IsNewDataGridViewCheckBoxColumn.HeaderText = "IsNew"
        Me.IsNewDataGridViewCheckBoxColumn.Name = "IsNewDataGridViewCheckBoxColumn"
        Me.IsNewDataGridViewCheckBoxColumn.ReadOnly = True
        Me.IsNewDataGridViewCheckBoxColumn.Visible = False
        '
        'UserDefinedDataBindingSource
        '
        Me.UserDefinedDataBindingSource.DataSource = GetType(Global.CorporateOrganizerOperationValueLoader.Data.UserDefinedData)
        '
        'FrmDataLoader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(571, 630)
        Me.Controls.Add(Me.LblSchool)
        Me.Controls.Add(Me.LblVersion)
        Me.Controls.Add(Me.Tbx_Instructions)
        Me.Controls.Add(Me.LblLastUpdate)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.DGView)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmDataLoader"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Corporate Operations Data"
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UserDefinedDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents BtnSave As System.Windows.Forms.Button
    Friend WithEvents DGView As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UserDefinedDataBindingSource As BindingSource
    Friend WithEvents ColDisplay As DataGridViewTextBoxColumn
    Friend WithEvents ColDecValue As DataGridViewTextBoxColumn
    Friend WithEvents ColSortOrder As DataGridViewTextBoxColumn
    Friend WithEvents ColToolTip As DataGridViewTextBoxColumn
    Friend WithEvents PrimaryKeyDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents UserDefinedDataIdDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents UserDefinedFieldIdDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents TargetIdDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents TxtValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DatValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents BooValueDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DataClassDataGridViewTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents IsDirtyDataGridViewCheckBoxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents IsInEditDataGridViewCheckBoxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents IsNewDataGridViewCheckBoxColumn As DataGridViewCheckBoxColumn
    Friend WithEvents Tbx_Instructions As TextBox
    Friend WithEvents LblVersion As Label
    Friend WithEvents LblLastUpdate As System.Windows.Forms.Label
    Friend WithEvents LblSchool As Label
End Class
