Namespace acoMaster
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MasterFrom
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MasterFrom))
        Me.tabPage1 = New System.Windows.Forms.TabPage()
        Me.m_list = New System.Windows.Forms.ListBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.tabControl1 = New System.Windows.Forms.TabControl()
        Me.tabPage2 = New System.Windows.Forms.TabPage()
        Me.grpRead = New System.Windows.Forms.GroupBox()
        Me.txtIndex = New System.Windows.Forms.TextBox()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.txtSubIndex = New System.Windows.Forms.TextBox()
        Me.label14 = New System.Windows.Forms.Label()
        Me.cbDataType = New System.Windows.Forms.ComboBox()
        Me.label11 = New System.Windows.Forms.Label()
        Me.lDataType = New System.Windows.Forms.Label()
        Me.label7 = New System.Windows.Forms.Label()
        Me.ckIsAsyncRead = New System.Windows.Forms.CheckBox()
        Me.btnReadValue = New System.Windows.Forms.Button()
        Me.label12 = New System.Windows.Forms.Label()
        Me.label13 = New System.Windows.Forms.Label()
        Me.tabPage3 = New System.Windows.Forms.TabPage()
        Me.grpWrite = New System.Windows.Forms.GroupBox()
        Me.cbWriteDataType = New System.Windows.Forms.ComboBox()
        Me.lWriteDataType = New System.Windows.Forms.Label()
        Me.ckIsAsyncWrite = New System.Windows.Forms.CheckBox()
        Me.txtWriteValue = New System.Windows.Forms.TextBox()
        Me.txtWriteIndex = New System.Windows.Forms.TextBox()
        Me.txtWriteSubIndex = New System.Windows.Forms.TextBox()
        Me.label15 = New System.Windows.Forms.Label()
        Me.label16 = New System.Windows.Forms.Label()
        Me.btnWriteValue = New System.Windows.Forms.Button()
        Me.label17 = New System.Windows.Forms.Label()
        Me.label18 = New System.Windows.Forms.Label()
        Me.label19 = New System.Windows.Forms.Label()
        Me.tabPage4 = New System.Windows.Forms.TabPage()
        Me.txtCobID = New System.Windows.Forms.TextBox()
        Me.cmlength = New System.Windows.Forms.ComboBox()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.txtdata7 = New System.Windows.Forms.TextBox()
        Me.txtdata6 = New System.Windows.Forms.TextBox()
        Me.txtdata5 = New System.Windows.Forms.TextBox()
        Me.txtdata4 = New System.Windows.Forms.TextBox()
        Me.txtdata3 = New System.Windows.Forms.TextBox()
        Me.txtdata2 = New System.Windows.Forms.TextBox()
        Me.txtdata1 = New System.Windows.Forms.TextBox()
        Me.txtdata0 = New System.Windows.Forms.TextBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.ckIsRTR = New System.Windows.Forms.CheckBox()
        Me.label9 = New System.Windows.Forms.Label()
        Me.label10 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.treeViewNetwork = New System.Windows.Forms.TreeView()
        Me.stateImage = New System.Windows.Forms.ImageList(Me.components)
        Me.label5 = New System.Windows.Forms.Label()
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lbEdsFile = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.btnAddSlave = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.cbBaudRate = New System.Windows.Forms.ComboBox()
        Me.cbDevice = New System.Windows.Forms.ComboBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.masterState = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnRemoveSlave = New System.Windows.Forms.Button()
        Me.tabPage1.SuspendLayout()
        Me.tabControl1.SuspendLayout()
        Me.tabPage2.SuspendLayout()
        Me.grpRead.SuspendLayout()
        Me.tabPage3.SuspendLayout()
        Me.grpWrite.SuspendLayout()
        Me.tabPage4.SuspendLayout()
        Me.splitContainer1.Panel1.SuspendLayout()
        Me.splitContainer1.Panel2.SuspendLayout()
        Me.splitContainer1.SuspendLayout()
        Me.groupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabPage1
        '
        Me.tabPage1.Controls.Add(Me.m_list)
        Me.tabPage1.Location = New System.Drawing.Point(4, 22)
        Me.tabPage1.Name = "tabPage1"
        Me.tabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPage1.Size = New System.Drawing.Size(263, 141)
        Me.tabPage1.TabIndex = 0
        Me.tabPage1.Text = "Monitor"
        Me.tabPage1.UseVisualStyleBackColor = True
        '
        'm_list
        '
        Me.m_list.Dock = System.Windows.Forms.DockStyle.Fill
        Me.m_list.FormattingEnabled = True
        Me.m_list.Location = New System.Drawing.Point(3, 3)
        Me.m_list.Name = "m_list"
        Me.m_list.Size = New System.Drawing.Size(257, 134)
        Me.m_list.TabIndex = 0
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(3, 114)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(40, 13)
        Me.label4.TabIndex = 24
        Me.label4.Text = "Status:"
        '
        'tabControl1
        '
        Me.tabControl1.Controls.Add(Me.tabPage1)
        Me.tabControl1.Controls.Add(Me.tabPage2)
        Me.tabControl1.Controls.Add(Me.tabPage3)
        Me.tabControl1.Controls.Add(Me.tabPage4)
        Me.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControl1.Location = New System.Drawing.Point(0, 0)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.SelectedIndex = 0
        Me.tabControl1.Size = New System.Drawing.Size(271, 167)
        Me.tabControl1.TabIndex = 0
        '
        'tabPage2
        '
        Me.tabPage2.Controls.Add(Me.grpRead)
        Me.tabPage2.Location = New System.Drawing.Point(4, 22)
        Me.tabPage2.Name = "tabPage2"
        Me.tabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPage2.Size = New System.Drawing.Size(263, 141)
        Me.tabPage2.TabIndex = 1
        Me.tabPage2.Text = "Read"
        Me.tabPage2.UseVisualStyleBackColor = True
        '
        'grpRead
        '
        Me.grpRead.Controls.Add(Me.txtIndex)
        Me.grpRead.Controls.Add(Me.txtValue)
        Me.grpRead.Controls.Add(Me.txtSubIndex)
        Me.grpRead.Controls.Add(Me.label14)
        Me.grpRead.Controls.Add(Me.cbDataType)
        Me.grpRead.Controls.Add(Me.label11)
        Me.grpRead.Controls.Add(Me.lDataType)
        Me.grpRead.Controls.Add(Me.label7)
        Me.grpRead.Controls.Add(Me.ckIsAsyncRead)
        Me.grpRead.Controls.Add(Me.btnReadValue)
        Me.grpRead.Controls.Add(Me.label12)
        Me.grpRead.Controls.Add(Me.label13)
        Me.grpRead.Location = New System.Drawing.Point(6, 7)
        Me.grpRead.Name = "grpRead"
        Me.grpRead.Size = New System.Drawing.Size(251, 104)
        Me.grpRead.TabIndex = 44
        Me.grpRead.TabStop = False
        Me.grpRead.Text = "CAN1"
        '
        'txtIndex
        '
        Me.txtIndex.Location = New System.Drawing.Point(42, 16)
        Me.txtIndex.Name = "txtIndex"
        Me.txtIndex.Size = New System.Drawing.Size(56, 20)
        Me.txtIndex.TabIndex = 31
        Me.txtIndex.Text = "2001"
        '
        'txtValue
        '
        Me.txtValue.Enabled = False
        Me.txtValue.Location = New System.Drawing.Point(42, 43)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(123, 20)
        Me.txtValue.TabIndex = 33
        '
        'txtSubIndex
        '
        Me.txtSubIndex.Location = New System.Drawing.Point(171, 16)
        Me.txtSubIndex.Name = "txtSubIndex"
        Me.txtSubIndex.Size = New System.Drawing.Size(59, 20)
        Me.txtSubIndex.TabIndex = 32
        Me.txtSubIndex.Text = "1"
        '
        'label14
        '
        Me.label14.Location = New System.Drawing.Point(8, 21)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(40, 20)
        Me.label14.TabIndex = 38
        Me.label14.Text = "Index"
        '
        'cbDataType
        '
        Me.cbDataType.FormattingEnabled = True
        Me.cbDataType.Items.AddRange(New Object() {"sbyte", "short", "int", "int64", "byte", "ushort", "uint", "uint64", "single", "double"})
        Me.cbDataType.Location = New System.Drawing.Point(171, 68)
        Me.cbDataType.Name = "cbDataType"
        Me.cbDataType.Size = New System.Drawing.Size(74, 21)
        Me.cbDataType.TabIndex = 43
        Me.cbDataType.Visible = False
        '
        'label11
        '
        Me.label11.Location = New System.Drawing.Point(117, 21)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(64, 20)
        Me.label11.TabIndex = 37
        Me.label11.Text = "SubIndex"
        '
        'lDataType
        '
        Me.lDataType.AutoSize = True
        Me.lDataType.Location = New System.Drawing.Point(118, 68)
        Me.lDataType.Name = "lDataType"
        Me.lDataType.Size = New System.Drawing.Size(54, 13)
        Me.lDataType.TabIndex = 42
        Me.lDataType.Text = "DataType"
        Me.lDataType.Visible = False
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(8, 46)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(41, 18)
        Me.label7.TabIndex = 36
        Me.label7.Text = "Value"
        '
        'ckIsAsyncRead
        '
        Me.ckIsAsyncRead.AutoSize = True
        Me.ckIsAsyncRead.Location = New System.Drawing.Point(13, 68)
        Me.ckIsAsyncRead.Name = "ckIsAsyncRead"
        Me.ckIsAsyncRead.Size = New System.Drawing.Size(54, 17)
        Me.ckIsAsyncRead.TabIndex = 39
        Me.ckIsAsyncRead.Text = "async"
        Me.ckIsAsyncRead.UseVisualStyleBackColor = True
        '
        'btnReadValue
        '
        Me.btnReadValue.Location = New System.Drawing.Point(170, 42)
        Me.btnReadValue.Name = "btnReadValue"
        Me.btnReadValue.Size = New System.Drawing.Size(74, 24)
        Me.btnReadValue.TabIndex = 30
        Me.btnReadValue.Text = "Read"
        '
        'label12
        '
        Me.label12.Location = New System.Drawing.Point(97, 21)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(16, 21)
        Me.label12.TabIndex = 35
        Me.label12.Text = "H"
        '
        'label13
        '
        Me.label13.Location = New System.Drawing.Point(229, 21)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(21, 21)
        Me.label13.TabIndex = 34
        Me.label13.Text = "H"
        '
        'tabPage3
        '
        Me.tabPage3.Controls.Add(Me.grpWrite)
        Me.tabPage3.Location = New System.Drawing.Point(4, 22)
        Me.tabPage3.Name = "tabPage3"
        Me.tabPage3.Size = New System.Drawing.Size(263, 141)
        Me.tabPage3.TabIndex = 2
        Me.tabPage3.Text = "Write"
        Me.tabPage3.UseVisualStyleBackColor = True
        '
        'grpWrite
        '
        Me.grpWrite.Controls.Add(Me.cbWriteDataType)
        Me.grpWrite.Controls.Add(Me.lWriteDataType)
        Me.grpWrite.Controls.Add(Me.ckIsAsyncWrite)
        Me.grpWrite.Controls.Add(Me.txtWriteValue)
        Me.grpWrite.Controls.Add(Me.txtWriteIndex)
        Me.grpWrite.Controls.Add(Me.txtWriteSubIndex)
        Me.grpWrite.Controls.Add(Me.label15)
        Me.grpWrite.Controls.Add(Me.label16)
        Me.grpWrite.Controls.Add(Me.btnWriteValue)
        Me.grpWrite.Controls.Add(Me.label17)
        Me.grpWrite.Controls.Add(Me.label18)
        Me.grpWrite.Controls.Add(Me.label19)
        Me.grpWrite.Location = New System.Drawing.Point(6, 7)
        Me.grpWrite.Name = "grpWrite"
        Me.grpWrite.Size = New System.Drawing.Size(234, 101)
        Me.grpWrite.TabIndex = 49
        Me.grpWrite.TabStop = False
        Me.grpWrite.Text = "CAN1"
        '
        'cbWriteDataType
        '
        Me.cbWriteDataType.FormattingEnabled = True
        Me.cbWriteDataType.Items.AddRange(New Object() {"sbyte", "short", "int", "int64", "byte", "ushort", "uint", "uint64", "single", "double"})
        Me.cbWriteDataType.Location = New System.Drawing.Point(160, 42)
        Me.cbWriteDataType.Name = "cbWriteDataType"
        Me.cbWriteDataType.Size = New System.Drawing.Size(60, 21)
        Me.cbWriteDataType.TabIndex = 61
        Me.cbWriteDataType.Visible = False
        '
        'lWriteDataType
        '
        Me.lWriteDataType.AutoSize = True
        Me.lWriteDataType.Location = New System.Drawing.Point(108, 46)
        Me.lWriteDataType.Name = "lWriteDataType"
        Me.lWriteDataType.Size = New System.Drawing.Size(54, 13)
        Me.lWriteDataType.TabIndex = 60
        Me.lWriteDataType.Text = "DataType"
        Me.lWriteDataType.Visible = False
        '
        'ckIsAsyncWrite
        '
        Me.ckIsAsyncWrite.AutoSize = True
        Me.ckIsAsyncWrite.Location = New System.Drawing.Point(87, 68)
        Me.ckIsAsyncWrite.Name = "ckIsAsyncWrite"
        Me.ckIsAsyncWrite.Size = New System.Drawing.Size(54, 17)
        Me.ckIsAsyncWrite.TabIndex = 59
        Me.ckIsAsyncWrite.Text = "async"
        Me.ckIsAsyncWrite.UseVisualStyleBackColor = True
        '
        'txtWriteValue
        '
        Me.txtWriteValue.Location = New System.Drawing.Point(39, 42)
        Me.txtWriteValue.Name = "txtWriteValue"
        Me.txtWriteValue.Size = New System.Drawing.Size(56, 20)
        Me.txtWriteValue.TabIndex = 54
        Me.txtWriteValue.Text = "1"
        '
        'txtWriteIndex
        '
        Me.txtWriteIndex.Location = New System.Drawing.Point(39, 16)
        Me.txtWriteIndex.Name = "txtWriteIndex"
        Me.txtWriteIndex.Size = New System.Drawing.Size(56, 20)
        Me.txtWriteIndex.TabIndex = 50
        Me.txtWriteIndex.Text = "2001"
        '
        'txtWriteSubIndex
        '
        Me.txtWriteSubIndex.Location = New System.Drawing.Point(160, 16)
        Me.txtWriteSubIndex.Name = "txtWriteSubIndex"
        Me.txtWriteSubIndex.Size = New System.Drawing.Size(60, 20)
        Me.txtWriteSubIndex.TabIndex = 51
        Me.txtWriteSubIndex.Text = "1"
        '
        'label15
        '
        Me.label15.Location = New System.Drawing.Point(220, 21)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(18, 18)
        Me.label15.TabIndex = 52
        Me.label15.Text = "H"
        '
        'label16
        '
        Me.label16.Location = New System.Drawing.Point(94, 20)
        Me.label16.Name = "label16"
        Me.label16.Size = New System.Drawing.Size(16, 18)
        Me.label16.TabIndex = 53
        Me.label16.Text = "H"
        '
        'btnWriteValue
        '
        Me.btnWriteValue.Location = New System.Drawing.Point(10, 68)
        Me.btnWriteValue.Name = "btnWriteValue"
        Me.btnWriteValue.Size = New System.Drawing.Size(60, 23)
        Me.btnWriteValue.TabIndex = 49
        Me.btnWriteValue.Text = "Write"
        '
        'label17
        '
        Me.label17.Location = New System.Drawing.Point(3, 43)
        Me.label17.Name = "label17"
        Me.label17.Size = New System.Drawing.Size(46, 18)
        Me.label17.TabIndex = 55
        Me.label17.Text = "Value"
        '
        'label18
        '
        Me.label18.Location = New System.Drawing.Point(109, 20)
        Me.label18.Name = "label18"
        Me.label18.Size = New System.Drawing.Size(63, 23)
        Me.label18.TabIndex = 56
        Me.label18.Text = "SubIndex"
        '
        'label19
        '
        Me.label19.Location = New System.Drawing.Point(3, 20)
        Me.label19.Name = "label19"
        Me.label19.Size = New System.Drawing.Size(54, 20)
        Me.label19.TabIndex = 57
        Me.label19.Text = "Index"
        '
        'tabPage4
        '
        Me.tabPage4.Controls.Add(Me.txtCobID)
        Me.tabPage4.Controls.Add(Me.cmlength)
        Me.tabPage4.Controls.Add(Me.btnSend)
        Me.tabPage4.Controls.Add(Me.txtdata7)
        Me.tabPage4.Controls.Add(Me.txtdata6)
        Me.tabPage4.Controls.Add(Me.txtdata5)
        Me.tabPage4.Controls.Add(Me.txtdata4)
        Me.tabPage4.Controls.Add(Me.txtdata3)
        Me.tabPage4.Controls.Add(Me.txtdata2)
        Me.tabPage4.Controls.Add(Me.txtdata1)
        Me.tabPage4.Controls.Add(Me.txtdata0)
        Me.tabPage4.Controls.Add(Me.label8)
        Me.tabPage4.Controls.Add(Me.ckIsRTR)
        Me.tabPage4.Controls.Add(Me.label9)
        Me.tabPage4.Controls.Add(Me.label10)
        Me.tabPage4.Controls.Add(Me.Label20)
        Me.tabPage4.Location = New System.Drawing.Point(4, 22)
        Me.tabPage4.Name = "tabPage4"
        Me.tabPage4.Size = New System.Drawing.Size(263, 141)
        Me.tabPage4.TabIndex = 3
        Me.tabPage4.Text = "Send"
        Me.tabPage4.UseVisualStyleBackColor = True
        '
        'txtCobID
        '
        Me.txtCobID.Location = New System.Drawing.Point(41, 3)
        Me.txtCobID.Name = "txtCobID"
        Me.txtCobID.Size = New System.Drawing.Size(35, 20)
        Me.txtCobID.TabIndex = 52
        Me.txtCobID.Text = "0"
        '
        'cmlength
        '
        Me.cmlength.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8"})
        Me.cmlength.Location = New System.Drawing.Point(125, 4)
        Me.cmlength.Name = "cmlength"
        Me.cmlength.Size = New System.Drawing.Size(41, 21)
        Me.cmlength.TabIndex = 51
        '
        'btnSend
        '
        Me.btnSend.Location = New System.Drawing.Point(159, 69)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(44, 23)
        Me.btnSend.TabIndex = 50
        Me.btnSend.Text = "Send"
        '
        'txtdata7
        '
        Me.txtdata7.Location = New System.Drawing.Point(180, 43)
        Me.txtdata7.Name = "txtdata7"
        Me.txtdata7.Size = New System.Drawing.Size(20, 20)
        Me.txtdata7.TabIndex = 49
        Me.txtdata7.Text = "0"
        '
        'txtdata6
        '
        Me.txtdata6.Location = New System.Drawing.Point(155, 43)
        Me.txtdata6.Name = "txtdata6"
        Me.txtdata6.Size = New System.Drawing.Size(20, 20)
        Me.txtdata6.TabIndex = 48
        Me.txtdata6.Text = "0"
        '
        'txtdata5
        '
        Me.txtdata5.Location = New System.Drawing.Point(130, 43)
        Me.txtdata5.Name = "txtdata5"
        Me.txtdata5.Size = New System.Drawing.Size(20, 20)
        Me.txtdata5.TabIndex = 47
        Me.txtdata5.Text = "0"
        '
        'txtdata4
        '
        Me.txtdata4.Location = New System.Drawing.Point(106, 43)
        Me.txtdata4.Name = "txtdata4"
        Me.txtdata4.Size = New System.Drawing.Size(20, 20)
        Me.txtdata4.TabIndex = 46
        Me.txtdata4.Text = "0"
        '
        'txtdata3
        '
        Me.txtdata3.Location = New System.Drawing.Point(81, 43)
        Me.txtdata3.Name = "txtdata3"
        Me.txtdata3.Size = New System.Drawing.Size(20, 20)
        Me.txtdata3.TabIndex = 45
        Me.txtdata3.Text = "0"
        '
        'txtdata2
        '
        Me.txtdata2.Location = New System.Drawing.Point(56, 43)
        Me.txtdata2.Name = "txtdata2"
        Me.txtdata2.Size = New System.Drawing.Size(20, 20)
        Me.txtdata2.TabIndex = 44
        Me.txtdata2.Text = "0"
        '
        'txtdata1
        '
        Me.txtdata1.Location = New System.Drawing.Point(31, 43)
        Me.txtdata1.Name = "txtdata1"
        Me.txtdata1.Size = New System.Drawing.Size(20, 20)
        Me.txtdata1.TabIndex = 43
        Me.txtdata1.Text = "0"
        '
        'txtdata0
        '
        Me.txtdata0.Location = New System.Drawing.Point(7, 43)
        Me.txtdata0.Name = "txtdata0"
        Me.txtdata0.Size = New System.Drawing.Size(20, 20)
        Me.txtdata0.TabIndex = 42
        Me.txtdata0.Text = "0"
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(3, 27)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(70, 13)
        Me.label8.TabIndex = 53
        Me.label8.Text = "Data(Hex)"
        '
        'ckIsRTR
        '
        Me.ckIsRTR.Location = New System.Drawing.Point(172, 7)
        Me.ckIsRTR.Name = "ckIsRTR"
        Me.ckIsRTR.Size = New System.Drawing.Size(64, 20)
        Me.ckIsRTR.TabIndex = 41
        Me.ckIsRTR.Text = "RTR"
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(86, 8)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(52, 17)
        Me.label9.TabIndex = 54
        Me.label9.Text = "Length"
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(3, 8)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(60, 18)
        Me.label10.TabIndex = 55
        Me.label10.Text = "Cob ID"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(74, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(15, 13)
        Me.Label20.TabIndex = 56
        Me.Label20.Text = "H"
        '
        'treeViewNetwork
        '
        Me.treeViewNetwork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeViewNetwork.ImageIndex = 3
        Me.treeViewNetwork.ImageList = Me.stateImage
        Me.treeViewNetwork.Location = New System.Drawing.Point(0, 0)
        Me.treeViewNetwork.Name = "treeViewNetwork"
        Me.treeViewNetwork.SelectedImageIndex = 3
        Me.treeViewNetwork.Size = New System.Drawing.Size(94, 167)
        Me.treeViewNetwork.TabIndex = 0
        '
        'stateImage
        '
        Me.stateImage.ImageStream = CType(resources.GetObject("stateImage.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.stateImage.TransparentColor = System.Drawing.Color.Transparent
        Me.stateImage.Images.SetKeyName(0, "LedOn.ico")
        Me.stateImage.Images.SetKeyName(1, "LedOff.ico")
        Me.stateImage.Images.SetKeyName(2, "busy.ico")
        Me.stateImage.Images.SetKeyName(3, "1-0017-16.ico")
        '
        'label5
        '
        Me.label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label5.Location = New System.Drawing.Point(61, 66)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(170, 22)
        Me.label5.TabIndex = 21
        Me.label5.Text = "1"
        '
        'splitContainer1
        '
        Me.splitContainer1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitContainer1.Location = New System.Drawing.Point(0, 157)
        Me.splitContainer1.Name = "splitContainer1"
        '
        'splitContainer1.Panel1
        '
        Me.splitContainer1.Panel1.Controls.Add(Me.treeViewNetwork)
        '
        'splitContainer1.Panel2
        '
        Me.splitContainer1.Panel2.Controls.Add(Me.tabControl1)
        Me.splitContainer1.Size = New System.Drawing.Size(369, 167)
        Me.splitContainer1.SplitterDistance = 94
        Me.splitContainer1.TabIndex = 23
        '
        'lbEdsFile
        '
        Me.lbEdsFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbEdsFile.Location = New System.Drawing.Point(61, 90)
        Me.lbEdsFile.Name = "lbEdsFile"
        Me.lbEdsFile.Size = New System.Drawing.Size(122, 22)
        Me.lbEdsFile.TabIndex = 20
        Me.lbEdsFile.Text = "MasterDict-1-OK.EDS"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(2, 90)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(51, 13)
        Me.label6.TabIndex = 19
        Me.label6.Text = "EDS File:"
        '
        'btnAddSlave
        '
        Me.btnAddSlave.Location = New System.Drawing.Point(259, 83)
        Me.btnAddSlave.Name = "btnAddSlave"
        Me.btnAddSlave.Size = New System.Drawing.Size(85, 24)
        Me.btnAddSlave.TabIndex = 25
        Me.btnAddSlave.TabStop = False
        Me.btnAddSlave.Text = "Add Slave"
        Me.btnAddSlave.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Enabled = False
        Me.btnStop.Location = New System.Drawing.Point(259, 39)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(85, 24)
        Me.btnStop.TabIndex = 21
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'cbBaudRate
        '
        Me.cbBaudRate.FormattingEnabled = True
        Me.cbBaudRate.Items.AddRange(New Object() {"10k", "20k", "50k", "100k", "125k", "250k", "500k", "800k", "1000k"})
        Me.cbBaudRate.Location = New System.Drawing.Point(61, 41)
        Me.cbBaudRate.Name = "cbBaudRate"
        Me.cbBaudRate.Size = New System.Drawing.Size(170, 21)
        Me.cbBaudRate.TabIndex = 18
        '
        'cbDevice
        '
        Me.cbDevice.FormattingEnabled = True
        Me.cbDevice.Items.AddRange(New Object() {"CAN1", "CAN2"})
        Me.cbDevice.Location = New System.Drawing.Point(61, 16)
        Me.cbDevice.Name = "cbDevice"
        Me.cbDevice.Size = New System.Drawing.Size(170, 21)
        Me.cbDevice.TabIndex = 17
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(3, 41)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(53, 13)
        Me.label3.TabIndex = 16
        Me.label3.Text = "Baudrate:"
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.btnOpen)
        Me.groupBox1.Controls.Add(Me.masterState)
        Me.groupBox1.Controls.Add(Me.label5)
        Me.groupBox1.Controls.Add(Me.label4)
        Me.groupBox1.Controls.Add(Me.lbEdsFile)
        Me.groupBox1.Controls.Add(Me.label6)
        Me.groupBox1.Controls.Add(Me.cbBaudRate)
        Me.groupBox1.Controls.Add(Me.cbDevice)
        Me.groupBox1.Controls.Add(Me.label3)
        Me.groupBox1.Controls.Add(Me.label2)
        Me.groupBox1.Controls.Add(Me.label1)
        Me.groupBox1.Location = New System.Drawing.Point(12, 7)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(241, 145)
        Me.groupBox1.TabIndex = 22
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Master Node"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(189, 90)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(42, 21)
        Me.btnOpen.TabIndex = 26
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'masterState
        '
        Me.masterState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.masterState.Location = New System.Drawing.Point(61, 114)
        Me.masterState.Name = "masterState"
        Me.masterState.Size = New System.Drawing.Size(170, 22)
        Me.masterState.TabIndex = 25
        Me.masterState.Text = "Unknown"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(3, 66)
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
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(259, 13)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(85, 22)
        Me.btnStart.TabIndex = 20
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnRemoveSlave
        '
        Me.btnRemoveSlave.Location = New System.Drawing.Point(259, 113)
        Me.btnRemoveSlave.Name = "btnRemoveSlave"
        Me.btnRemoveSlave.Size = New System.Drawing.Size(85, 27)
        Me.btnRemoveSlave.TabIndex = 26
        Me.btnRemoveSlave.Text = "Remove Slave"
        Me.btnRemoveSlave.UseVisualStyleBackColor = True
        '
        'MasterFrom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(369, 324)
        Me.Controls.Add(Me.btnRemoveSlave)
        Me.Controls.Add(Me.splitContainer1)
        Me.Controls.Add(Me.btnAddSlave)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.groupBox1)
        Me.Controls.Add(Me.btnStart)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MasterFrom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Master Node"
        Me.tabPage1.ResumeLayout(False)
        Me.tabControl1.ResumeLayout(False)
        Me.tabPage2.ResumeLayout(False)
        Me.grpRead.ResumeLayout(False)
        Me.grpRead.PerformLayout()
        Me.tabPage3.ResumeLayout(False)
        Me.grpWrite.ResumeLayout(False)
        Me.grpWrite.PerformLayout()
        Me.tabPage4.ResumeLayout(False)
        Me.tabPage4.PerformLayout()
        Me.splitContainer1.Panel1.ResumeLayout(False)
        Me.splitContainer1.Panel2.ResumeLayout(False)
        Me.splitContainer1.ResumeLayout(False)
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents tabPage1 As System.Windows.Forms.TabPage
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents tabControl1 As System.Windows.Forms.TabControl
    Private WithEvents tabPage2 As System.Windows.Forms.TabPage
    Private WithEvents tabPage3 As System.Windows.Forms.TabPage
    Private WithEvents tabPage4 As System.Windows.Forms.TabPage
    Private WithEvents treeViewNetwork As System.Windows.Forms.TreeView
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents splitContainer1 As System.Windows.Forms.SplitContainer
    Private WithEvents lbEdsFile As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents btnAddSlave As System.Windows.Forms.Button
    Private WithEvents btnStop As System.Windows.Forms.Button
    Private WithEvents cbBaudRate As System.Windows.Forms.ComboBox
    Public WithEvents cbDevice As System.Windows.Forms.ComboBox
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents btnStart As System.Windows.Forms.Button
    Private WithEvents btnRemoveSlave As System.Windows.Forms.Button
    Friend WithEvents masterState As System.Windows.Forms.Label
    Private WithEvents txtSubIndex As System.Windows.Forms.TextBox
    Private WithEvents txtValue As System.Windows.Forms.TextBox
    Private WithEvents label13 As System.Windows.Forms.Label
    Private WithEvents txtIndex As System.Windows.Forms.TextBox
    Private WithEvents label12 As System.Windows.Forms.Label
    Private WithEvents btnReadValue As System.Windows.Forms.Button
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents label14 As System.Windows.Forms.Label
    Private WithEvents txtCobID As System.Windows.Forms.TextBox
    Private WithEvents cmlength As System.Windows.Forms.ComboBox
    Private WithEvents btnSend As System.Windows.Forms.Button
    Private WithEvents txtdata7 As System.Windows.Forms.TextBox
    Private WithEvents txtdata6 As System.Windows.Forms.TextBox
    Private WithEvents txtdata5 As System.Windows.Forms.TextBox
    Private WithEvents txtdata4 As System.Windows.Forms.TextBox
    Private WithEvents txtdata3 As System.Windows.Forms.TextBox
    Private WithEvents txtdata2 As System.Windows.Forms.TextBox
    Private WithEvents txtdata1 As System.Windows.Forms.TextBox
    Private WithEvents txtdata0 As System.Windows.Forms.TextBox
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents ckIsRTR As System.Windows.Forms.CheckBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents label10 As System.Windows.Forms.Label
    Friend WithEvents m_list As System.Windows.Forms.ListBox
    Friend WithEvents ckIsAsyncRead As System.Windows.Forms.CheckBox
    Private WithEvents cbDataType As System.Windows.Forms.ComboBox
    Private WithEvents lDataType As System.Windows.Forms.Label
    Friend WithEvents grpRead As System.Windows.Forms.GroupBox
    Friend WithEvents grpWrite As System.Windows.Forms.GroupBox
    Private WithEvents cbWriteDataType As System.Windows.Forms.ComboBox
    Private WithEvents lWriteDataType As System.Windows.Forms.Label
    Friend WithEvents ckIsAsyncWrite As System.Windows.Forms.CheckBox
    Private WithEvents txtWriteValue As System.Windows.Forms.TextBox
    Private WithEvents txtWriteIndex As System.Windows.Forms.TextBox
    Private WithEvents txtWriteSubIndex As System.Windows.Forms.TextBox
    Private WithEvents label15 As System.Windows.Forms.Label
    Private WithEvents label16 As System.Windows.Forms.Label
    Private WithEvents btnWriteValue As System.Windows.Forms.Button
    Private WithEvents label17 As System.Windows.Forms.Label
    Private WithEvents label18 As System.Windows.Forms.Label
    Private WithEvents label19 As System.Windows.Forms.Label
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Private WithEvents stateImage As System.Windows.Forms.ImageList
    Friend WithEvents Label20 As System.Windows.Forms.Label

End Class
End Namespace
