<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class SlaveForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbEdsFile = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.cbBaudRate = New System.Windows.Forms.ComboBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.nodeState = New System.Windows.Forms.Label()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnEMCY = New System.Windows.Forms.Button()
        Me.label4 = New System.Windows.Forms.Label()
        Me.m_list = New System.Windows.Forms.ListBox()
        Me.cbDevice = New System.Windows.Forms.ComboBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.groupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbEdsFile
        '
        Me.lbEdsFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbEdsFile.Location = New System.Drawing.Point(53, 89)
        Me.lbEdsFile.Name = "lbEdsFile"
        Me.lbEdsFile.Size = New System.Drawing.Size(109, 21)
        Me.lbEdsFile.TabIndex = 20
        Me.lbEdsFile.Text = "SlaveDict-1-OK.EDS"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(1, 90)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(51, 13)
        Me.label6.TabIndex = 19
        Me.label6.Text = "EDS File:"
        '
        'cbBaudRate
        '
        Me.cbBaudRate.FormattingEnabled = True
        Me.cbBaudRate.Items.AddRange(New Object() {"10k", "20k", "50k", "100k", "125k", "250k", "500k", "800k", "1000k"})
        Me.cbBaudRate.Location = New System.Drawing.Point(53, 40)
        Me.cbBaudRate.Name = "cbBaudRate"
        Me.cbBaudRate.Size = New System.Drawing.Size(155, 21)
        Me.cbBaudRate.TabIndex = 18
        '
        'label5
        '
        Me.label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label5.Location = New System.Drawing.Point(53, 65)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(155, 21)
        Me.label5.TabIndex = 21
        Me.label5.Text = "2"
        '
        'nodeState
        '
        Me.nodeState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.nodeState.Location = New System.Drawing.Point(53, 114)
        Me.nodeState.Name = "nodeState"
        Me.nodeState.Size = New System.Drawing.Size(155, 21)
        Me.nodeState.TabIndex = 23
        Me.nodeState.Text = "Unknown"
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(231, 37)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(70, 24)
        Me.btnStop.TabIndex = 25
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(231, 11)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(70, 22)
        Me.btnStart.TabIndex = 24
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnEMCY
        '
        Me.btnEMCY.Enabled = False
        Me.btnEMCY.Location = New System.Drawing.Point(231, 72)
        Me.btnEMCY.Name = "btnEMCY"
        Me.btnEMCY.Size = New System.Drawing.Size(70, 42)
        Me.btnEMCY.TabIndex = 26
        Me.btnEMCY.Text = "Produce EMCY"
        Me.btnEMCY.UseVisualStyleBackColor = True
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(3, 114)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(35, 13)
        Me.label4.TabIndex = 22
        Me.label4.Text = "State:"
        '
        'm_list
        '
        Me.m_list.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.m_list.FormattingEnabled = True
        Me.m_list.Location = New System.Drawing.Point(0, 165)
        Me.m_list.Name = "m_list"
        Me.m_list.Size = New System.Drawing.Size(307, 134)
        Me.m_list.TabIndex = 27
        '
        'cbDevice
        '
        Me.cbDevice.FormattingEnabled = True
        Me.cbDevice.Items.AddRange(New Object() {"CAN1", "CAN2"})
        Me.cbDevice.Location = New System.Drawing.Point(53, 16)
        Me.cbDevice.Name = "cbDevice"
        Me.cbDevice.Size = New System.Drawing.Size(155, 21)
        Me.cbDevice.TabIndex = 17
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(3, 40)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(53, 13)
        Me.label3.TabIndex = 16
        Me.label3.Text = "Baudrate:"
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.btnOpen)
        Me.groupBox1.Controls.Add(Me.nodeState)
        Me.groupBox1.Controls.Add(Me.label4)
        Me.groupBox1.Controls.Add(Me.label5)
        Me.groupBox1.Controls.Add(Me.lbEdsFile)
        Me.groupBox1.Controls.Add(Me.label6)
        Me.groupBox1.Controls.Add(Me.cbBaudRate)
        Me.groupBox1.Controls.Add(Me.cbDevice)
        Me.groupBox1.Controls.Add(Me.label3)
        Me.groupBox1.Controls.Add(Me.label2)
        Me.groupBox1.Controls.Add(Me.label1)
        Me.groupBox1.Location = New System.Drawing.Point(7, 4)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(218, 148)
        Me.groupBox1.TabIndex = 23
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Slave Node"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(166, 89)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(42, 22)
        Me.btnOpen.TabIndex = 24
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(3, 65)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(50, 13)
        Me.label2.TabIndex = 15
        Me.label2.Text = "Node ID:"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(3, 16)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(44, 13)
        Me.label1.TabIndex = 14
        Me.label1.Text = "Device:"
        '
        'btnTest
        '
        Me.btnTest.Enabled = False
        Me.btnTest.Location = New System.Drawing.Point(231, 120)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(69, 27)
        Me.btnTest.TabIndex = 28
        Me.btnTest.Text = "Test Dict"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'SlaveForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(307, 299)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnEMCY)
        Me.Controls.Add(Me.m_list)
        Me.Controls.Add(Me.groupBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SlaveForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Slave Node"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lbEdsFile As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents cbBaudRate As System.Windows.Forms.ComboBox
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents nodeState As System.Windows.Forms.Label
    Private WithEvents btnStop As System.Windows.Forms.Button
    Private WithEvents btnStart As System.Windows.Forms.Button
    Private WithEvents btnEMCY As System.Windows.Forms.Button
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents m_list As System.Windows.Forms.ListBox
    Public WithEvents cbDevice As System.Windows.Forms.ComboBox
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents btnOpen As System.Windows.Forms.Button
End Class
