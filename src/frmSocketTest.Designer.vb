<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSocketTest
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
        Me.btnSend = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtIP = New System.Windows.Forms.TextBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.btnDisconnect = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rbLinux = New System.Windows.Forms.RadioButton()
        Me.rbHP = New System.Windows.Forms.RadioButton()
        Me.rbTest = New System.Windows.Forms.RadioButton()
        Me.gbMulti = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btn_Multi = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOpt = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCmd = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTask = New System.Windows.Forms.TextBox()
        Me.txtModule = New System.Windows.Forms.TextBox()
        Me.txtApp = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.gbMulti.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(873, 4)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(219, 23)
        Me.btnSend.TabIndex = 1
        Me.btnSend.Text = "Connect"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Local IP address"
        '
        'txtIP
        '
        Me.txtIP.Location = New System.Drawing.Point(104, 4)
        Me.txtIP.Name = "txtIP"
        Me.txtIP.Size = New System.Drawing.Size(162, 20)
        Me.txtIP.TabIndex = 5
        '
        'ListBox1
        '
        Me.ListBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.HorizontalScrollbar = True
        Me.ListBox1.Location = New System.Drawing.Point(4, 173)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(1089, 303)
        Me.ListBox1.TabIndex = 8
        '
        'btnDisconnect
        '
        Me.btnDisconnect.Enabled = False
        Me.btnDisconnect.Location = New System.Drawing.Point(873, 29)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(219, 20)
        Me.btnDisconnect.TabIndex = 12
        Me.btnDisconnect.Text = "Disconnect"
        Me.btnDisconnect.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rbLinux)
        Me.GroupBox1.Controls.Add(Me.rbHP)
        Me.GroupBox1.Controls.Add(Me.rbTest)
        Me.GroupBox1.Location = New System.Drawing.Point(284, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(304, 42)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Server MF01"
        '
        'rbLinux
        '
        Me.rbLinux.AutoSize = True
        Me.rbLinux.Checked = True
        Me.rbLinux.Location = New System.Drawing.Point(6, 17)
        Me.rbLinux.Name = "rbLinux"
        Me.rbLinux.Size = New System.Drawing.Size(58, 17)
        Me.rbLinux.TabIndex = 14
        Me.rbLinux.TabStop = True
        Me.rbLinux.Text = "linux01"
        Me.rbLinux.UseVisualStyleBackColor = True
        '
        'rbHP
        '
        Me.rbHP.AutoSize = True
        Me.rbHP.Location = New System.Drawing.Point(110, 17)
        Me.rbHP.Name = "rbHP"
        Me.rbHP.Size = New System.Drawing.Size(49, 17)
        Me.rbHP.TabIndex = 13
        Me.rbHP.Text = "hp3k"
        Me.rbHP.UseVisualStyleBackColor = True
        '
        'rbTest
        '
        Me.rbTest.AutoSize = True
        Me.rbTest.Location = New System.Drawing.Point(200, 17)
        Me.rbTest.Name = "rbTest"
        Me.rbTest.Size = New System.Drawing.Size(80, 17)
        Me.rbTest.TabIndex = 12
        Me.rbTest.Text = "Test Server"
        Me.rbTest.UseVisualStyleBackColor = True
        '
        'gbMulti
        '
        Me.gbMulti.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMulti.Controls.Add(Me.Button1)
        Me.gbMulti.Controls.Add(Me.btn_Multi)
        Me.gbMulti.Controls.Add(Me.Label8)
        Me.gbMulti.Controls.Add(Me.txtStatus)
        Me.gbMulti.Controls.Add(Me.Label7)
        Me.gbMulti.Controls.Add(Me.txtOpt)
        Me.gbMulti.Controls.Add(Me.Label6)
        Me.gbMulti.Controls.Add(Me.txtCmd)
        Me.gbMulti.Controls.Add(Me.Label5)
        Me.gbMulti.Controls.Add(Me.Label4)
        Me.gbMulti.Controls.Add(Me.Label3)
        Me.gbMulti.Controls.Add(Me.txtTask)
        Me.gbMulti.Controls.Add(Me.txtModule)
        Me.gbMulti.Controls.Add(Me.txtApp)
        Me.gbMulti.Controls.Add(Me.Label2)
        Me.gbMulti.Controls.Add(Me.txtMessage)
        Me.gbMulti.Enabled = False
        Me.gbMulti.Location = New System.Drawing.Point(4, 66)
        Me.gbMulti.Name = "gbMulti"
        Me.gbMulti.Size = New System.Drawing.Size(1089, 101)
        Me.gbMulti.TabIndex = 35
        Me.gbMulti.TabStop = False
        Me.gbMulti.Text = "Multi packet receive"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(852, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(97, 35)
        Me.Button1.TabIndex = 53
        Me.Button1.Text = "Clear List"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btn_Multi
        '
        Me.btn_Multi.Location = New System.Drawing.Point(966, 16)
        Me.btn_Multi.Name = "btn_Multi"
        Me.btn_Multi.Size = New System.Drawing.Size(97, 35)
        Me.btn_Multi.TabIndex = 52
        Me.btn_Multi.Text = "Send to MF01"
        Me.btn_Multi.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(426, 41)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 13)
        Me.Label8.TabIndex = 48
        Me.Label8.Text = "STATUS"
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(431, 57)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(47, 20)
        Me.txtStatus.TabIndex = 47
        Me.txtStatus.Text = "00"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(373, 41)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 46
        Me.Label7.Text = "OPT"
        '
        'txtOpt
        '
        Me.txtOpt.Location = New System.Drawing.Point(376, 57)
        Me.txtOpt.Name = "txtOpt"
        Me.txtOpt.Size = New System.Drawing.Size(47, 20)
        Me.txtOpt.TabIndex = 45
        Me.txtOpt.Text = "01"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(318, 41)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "CMD"
        '
        'txtCmd
        '
        Me.txtCmd.Location = New System.Drawing.Point(321, 57)
        Me.txtCmd.Name = "txtCmd"
        Me.txtCmd.Size = New System.Drawing.Size(47, 20)
        Me.txtCmd.TabIndex = 43
        Me.txtCmd.Text = "20"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(213, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 42
        Me.Label5.Text = "TASK"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(114, 41)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 41
        Me.Label4.Text = "MODULE"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 41)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(28, 13)
        Me.Label3.TabIndex = 40
        Me.Label3.Text = "APP"
        '
        'txtTask
        '
        Me.txtTask.Location = New System.Drawing.Point(220, 57)
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Size = New System.Drawing.Size(93, 20)
        Me.txtTask.TabIndex = 39
        Me.txtTask.Text = "XDS"
        '
        'txtModule
        '
        Me.txtModule.Location = New System.Drawing.Point(119, 57)
        Me.txtModule.Name = "txtModule"
        Me.txtModule.Size = New System.Drawing.Size(93, 20)
        Me.txtModule.TabIndex = 38
        Me.txtModule.Text = "QCC"
        '
        'txtApp
        '
        Me.txtApp.Location = New System.Drawing.Point(18, 57)
        Me.txtApp.Name = "txtApp"
        Me.txtApp.Size = New System.Drawing.Size(93, 20)
        Me.txtApp.TabIndex = 37
        Me.txtApp.Text = "QQCC"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(483, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 13)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Message"
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(486, 57)
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(577, 20)
        Me.txtMessage.TabIndex = 35
        '
        'frmSocketTest
        '
        Me.AcceptButton = Me.btnSend
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1105, 501)
        Me.Controls.Add(Me.gbMulti)
        Me.Controls.Add(Me.btnDisconnect)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtIP)
        Me.Controls.Add(Me.btnSend)
        Me.Name = "frmSocketTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TELTANOR Test TCP Client"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbMulti.ResumeLayout(False)
        Me.gbMulti.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIP As System.Windows.Forms.TextBox
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbLinux As System.Windows.Forms.RadioButton
    Friend WithEvents rbHP As System.Windows.Forms.RadioButton
    Friend WithEvents rbTest As System.Windows.Forms.RadioButton
    Friend WithEvents gbMulti As System.Windows.Forms.GroupBox
    Friend WithEvents btn_Multi As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtOpt As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCmd As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTask As System.Windows.Forms.TextBox
    Friend WithEvents txtModule As System.Windows.Forms.TextBox
    Friend WithEvents txtApp As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button


End Class
