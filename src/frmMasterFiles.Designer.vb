<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasterFiles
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
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.label123 = New System.Windows.Forms.Label()
        Me.cboYear = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboDist = New System.Windows.Forms.ComboBox()
        Me.btnCode = New System.Windows.Forms.Button()
        Me.btnDist = New System.Windows.Forms.Button()
        Me.btnDistFY = New System.Windows.Forms.Button()
        Me.chkClear = New System.Windows.Forms.CheckBox()
        Me.btnYear = New System.Windows.Forms.Button()
        Me.cboDatabase = New System.Windows.Forms.ComboBox()
        Me.cboRecord = New System.Windows.Forms.ComboBox()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(12, 157)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(1400, 559)
        Me.DataGridView1.TabIndex = 10
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(164, 94)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(188, 31)
        Me.btnClear.TabIndex = 4
        Me.btnClear.Text = "Clear Master File"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(405, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Database:"
        '
        'label123
        '
        Me.label123.AutoSize = True
        Me.label123.Location = New System.Drawing.Point(748, 30)
        Me.label123.Name = "label123"
        Me.label123.Size = New System.Drawing.Size(45, 13)
        Me.label123.TabIndex = 29
        Me.label123.Text = "Record:"
        '
        'cboYear
        '
        Me.cboYear.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboYear.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboYear.FormattingEnabled = True
        Me.cboYear.Location = New System.Drawing.Point(806, 59)
        Me.cboYear.Name = "cboYear"
        Me.cboYear.Size = New System.Drawing.Size(45, 21)
        Me.cboYear.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(768, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Year:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(573, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "Dist:"
        '
        'cboDist
        '
        Me.cboDist.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboDist.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboDist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDist.FormattingEnabled = True
        Me.cboDist.Location = New System.Drawing.Point(611, 59)
        Me.cboDist.Name = "cboDist"
        Me.cboDist.Size = New System.Drawing.Size(45, 21)
        Me.cboDist.TabIndex = 2
        '
        'btnCode
        '
        Me.btnCode.Location = New System.Drawing.Point(391, 94)
        Me.btnCode.Name = "btnCode"
        Me.btnCode.Size = New System.Drawing.Size(188, 31)
        Me.btnCode.TabIndex = 5
        Me.btnCode.Text = "No Filtering"
        Me.btnCode.UseVisualStyleBackColor = True
        '
        'btnDist
        '
        Me.btnDist.Location = New System.Drawing.Point(618, 94)
        Me.btnDist.Name = "btnDist"
        Me.btnDist.Size = New System.Drawing.Size(188, 31)
        Me.btnDist.TabIndex = 6
        Me.btnDist.Text = "Filter By District"
        Me.btnDist.UseVisualStyleBackColor = True
        '
        'btnDistFY
        '
        Me.btnDistFY.Location = New System.Drawing.Point(1072, 94)
        Me.btnDistFY.Name = "btnDistFY"
        Me.btnDistFY.Size = New System.Drawing.Size(188, 31)
        Me.btnDistFY.TabIndex = 8
        Me.btnDistFY.Text = "Filter By Dist/FY"
        Me.btnDistFY.UseVisualStyleBackColor = True
        '
        'chkClear
        '
        Me.chkClear.AutoSize = True
        Me.chkClear.Checked = True
        Me.chkClear.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkClear.Location = New System.Drawing.Point(620, 134)
        Me.chkClear.Name = "chkClear"
        Me.chkClear.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkClear.Size = New System.Drawing.Size(184, 17)
        Me.chkClear.TabIndex = 9
        Me.chkClear.Text = "Always get fresh copy from server"
        Me.chkClear.UseVisualStyleBackColor = True
        '
        'btnYear
        '
        Me.btnYear.Location = New System.Drawing.Point(845, 94)
        Me.btnYear.Name = "btnYear"
        Me.btnYear.Size = New System.Drawing.Size(188, 31)
        Me.btnYear.TabIndex = 7
        Me.btnYear.Text = "Filter By Year"
        Me.btnYear.UseVisualStyleBackColor = True
        '
        'cboDatabase
        '
        Me.cboDatabase.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboDatabase.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboDatabase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDatabase.FormattingEnabled = True
        Me.cboDatabase.Location = New System.Drawing.Point(467, 27)
        Me.cboDatabase.Name = "cboDatabase"
        Me.cboDatabase.Size = New System.Drawing.Size(213, 21)
        Me.cboDatabase.TabIndex = 0
        '
        'cboRecord
        '
        Me.cboRecord.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.cboRecord.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboRecord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRecord.FormattingEnabled = True
        Me.cboRecord.Location = New System.Drawing.Point(799, 25)
        Me.cboRecord.Name = "cboRecord"
        Me.cboRecord.Size = New System.Drawing.Size(213, 21)
        Me.cboRecord.TabIndex = 1
        '
        'frmMasterFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1424, 728)
        Me.Controls.Add(Me.cboRecord)
        Me.Controls.Add(Me.cboDatabase)
        Me.Controls.Add(Me.btnYear)
        Me.Controls.Add(Me.chkClear)
        Me.Controls.Add(Me.btnDistFY)
        Me.Controls.Add(Me.btnDist)
        Me.Controls.Add(Me.btnCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboDist)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboYear)
        Me.Controls.Add(Me.label123)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.DataGridView1)
        Me.Name = "frmMasterFiles"
        Me.Text = " Master File Testing"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents label123 As System.Windows.Forms.Label
    Friend WithEvents cboYear As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboDist As System.Windows.Forms.ComboBox
    Friend WithEvents btnCode As System.Windows.Forms.Button
    Friend WithEvents btnDist As System.Windows.Forms.Button
    Friend WithEvents btnDistFY As System.Windows.Forms.Button
    Friend WithEvents chkClear As System.Windows.Forms.CheckBox
    Friend WithEvents btnYear As System.Windows.Forms.Button
    Friend WithEvents cboDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents cboRecord As System.Windows.Forms.ComboBox
End Class
