' Runs a CANopen slave node from a Windows form through the aco library functions. Load picks the
' default port, baud rate, node ID and EDS path. Start then creates a node handle, imports the EDS
' dictionary, opens the CAN port, registers the state callbacks and starts the node, freeing the
' handle if any step fails. Every button handler shares hSlave, and Start enables the Stop, EMCY
' and Test buttons only after the whole sequence succeeds. The state callbacks write the current
' node state into a label.
Imports System.Runtime.InteropServices

Public Class SlaveForm
    ''' <summary>
    ''' Node handle returned by acoCreateNode, where 0 means no node was created; it is released
    ''' with acoFreeNode by Stop or by a failed start step.
    ''' </summary>
    Private hSlave As UInteger = 0

    Dim portName As String
    Dim baudRate As Integer
    Dim nodeId As Byte
    Dim edsFileName As String
    Dim testValue As Byte

    ''' <summary>
    ''' The delegates are kept in fields so they stay referenced while the native library may still
    ''' call them; a delegate held only in a local could be garbage-collected while still
    ''' registered.
    ''' </summary>
    Private InitializeEventCallBack As TCOnGeneralEvent
    Private PreOperationEventCallBack As TCOnGeneralEvent
    Private OperationEventCallBack As TCOnGeneralEvent
    Private StopCallBack As TCOnGeneralEvent
    Private PDOCallBack As TCOnGeneralEvent

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim ret As UInteger = 0

        m_list.Items.Clear()
        hSlave = acoCreateNode(Nothing)
        ' hSlave is unsigned, so this test is true only when the handle is 0.
        If (hSlave <= 0) Then
            m_list.Items.Add("Create node failed!")
            Return
        End If

        m_list.Items.Insert(0, "Create node successes!")
        ' A nonzero return means failure, and the handle is freed before returning so a failed
        ' start leaves no node allocated.
        ret = acoNodeImportEDS(hSlave, edsFileName, nodeId)
        If (ret <> 0) Then
            m_list.Items.Add("Import EDS file failed!")
            acoFreeNode(hSlave)
            Return
        End If

        m_list.Items.Add("Import EDS file successes!")
        ret = acoOpenCANPort(hSlave, portName, baudRate)
        If (ret <> 0) Then
            m_list.Items.Add("Open " + cbDevice.Text + " failed!")
            acoFreeNode(hSlave)
            Return
        End If

        m_list.Items.Add("Open " + cbDevice.Text + " successes!")

        ' The callbacks are registered before acoStartNode so they are already in place when the
        ' node begins changing state.
        InitializeEventCallBack = New TCOnGeneralEvent(AddressOf OnInitialize)
        PreOperationEventCallBack = New TCOnGeneralEvent(AddressOf OnPreOperationEvent)
        OperationEventCallBack = New TCOnGeneralEvent(AddressOf OnOperationEvent)
        StopCallBack = New TCOnGeneralEvent(AddressOf OnStopEvent)
        PDOCallBack = New TCOnGeneralEvent(AddressOf OnPDOCallBack)

        ' IntPtr.Zero is the user argument, which arrives as pvArg in each handler; no handler
        ' reads it.
        acoRegGeneralEvent(hSlave, _
                           e_GeneralEventType.et_STATE_INITIALIZE, _
                           InitializeEventCallBack, _
                           IntPtr.Zero)

        acoRegGeneralEvent(hSlave, _
                           e_GeneralEventType.et_STATE_PREOPERATIONAL, _
                           PreOperationEventCallBack, _
                           IntPtr.Zero)

        acoRegGeneralEvent(hSlave, _
                           e_GeneralEventType.et_STATE_OPERATIONAL, _
                           OperationEventCallBack, _
                           IntPtr.Zero)

        acoRegGeneralEvent(hSlave, _
                           e_GeneralEventType.et_STATE_STOPPED, _
                           StopCallBack, _
                           IntPtr.Zero)

        acoRegGeneralEvent(hSlave, _
                           e_GeneralEventType.et_POST_PDO, _
                           PDOCallBack, _
                           IntPtr.Zero)

        'Start node
        ret = acoStartNode(hSlave)
        If (ret <> 0) Then
            m_list.Items.Add("Start " + cbDevice.Text + " failed!")
            acoFreeNode(hSlave)
            Return
        End If
        m_list.Items.Add("Start " + cbDevice.Text + " successes!")

        btnEMCY.Enabled = True
        btnTest.Enabled = True
        btnStart.Enabled = False
        btnStop.Enabled = True
        cbDevice.Enabled = False
        cbBaudRate.Enabled = False

    End Sub

    ''' <summary>
    ''' Called with the node handle when the node enters the state this handler was registered for;
    ''' it sets the state label.
    ''' </summary>
    Private Sub OnInitialize(ByVal hNode As UInt32, ByVal pvArg As IntPtr)
        nodeState.Text = "Initialize"
    End Sub

    Private Sub OnPreOperationEvent(ByVal hNode As UInt32, ByVal pvArg As IntPtr)
        nodeState.Text = "PreOperation"
    End Sub

    Private Sub OnOperationEvent(ByVal hNode As UInt32, ByVal pvArg As IntPtr)
        nodeState.Text = "Operation"
    End Sub

    Private Sub OnStopEvent(ByVal hNode As UInt32, ByVal pvArg As IntPtr)
        nodeState.Text = "Stop"
    End Sub

    ''' <summary>
    ''' Registered for et_POST_PDO but has an empty body.
    ''' </summary>
    Private Sub OnPDOCallBack(ByVal hNode As UInt32, ByVal pvArg As IntPtr)

    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Dim ret As UInteger = 0

        'Stop node
        ret = acoStopNode(hSlave)
        ' A failed stop is not reported, but the node is freed either way.
        If (ret = 0) Then
            m_list.Items.Add("Stop " + cbDevice.Text + " successes!")
        End If

        'Free node
        acoFreeNode(hSlave)
        btnStop.Enabled = False
        btnStart.Enabled = True
        btnEMCY.Enabled = False
        btnTest.Enabled = False
        cbDevice.Enabled = True
        cbBaudRate.Enabled = True
    End Sub

    Private Sub btnEMCY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEMCY.Click
        Dim buf As Byte()
        Dim ret As UInt32
        buf = System.Text.Encoding.Default.GetBytes("ERROR")
        ' A nonzero return code is shown in hex.
        ret = acoSendEmcy(hSlave, ACOEMCYERR_TEMPERATURE_DEVICE, 8, 0, buf)
        If (0 = ret) Then
            m_list.Items.Add("SendEmcy success")
        Else
            m_list.Items.Add(String.Format("SendEmcy failed: 0x{0:X}", ret))
        End If
    End Sub

    Private Sub cbDevice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDevice.SelectedIndexChanged
        portName = cbDevice.Text
    End Sub

    Private Sub cbBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBaudRate.SelectedIndexChanged
        ' Drops the last character of the selected text before parsing, so an entry like "500K"
        ' gives 500; empty text makes Substring throw because the length would be -1.
        baudRate = Convert.ToInt32(cbBaudRate.Text.Substring(0, cbBaudRate.Text.Length - 1))
    End Sub

    Private Sub SlaveForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting SelectedIndex raises the SelectedIndexChanged handlers, which fill portName and
        ' baudRate before the user touches the combo boxes.
        cbDevice.SelectedIndex = 1
        cbBaudRate.SelectedIndex = 4
        nodeId = 2
        testValue = 0
        ' This relative path resolves against the process working directory.
        edsFileName = "../../EDS/SlaveDict-1-OK.EDS"
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Dim value As Byte, dataType As Byte
        Dim mem As IntPtr = IntPtr.Zero
        Dim msg As String
        Dim valueSize As Byte

        ' The increment followed by Mod 255 keeps the byte in the range 0 to 254, so it never
        ' overflows. For example, 254 becomes 255 and then 255 Mod 255 gives 0.
        testValue = testValue + 1
        testValue = testValue Mod 255

        'set od entry
        mem = Marshal.AllocHGlobal(1)
        Marshal.WriteByte(mem, testValue)
        acoSetODentry(hSlave, &H2000, 1, e_ODvalueType.vt_UNSIGNED8, 1, mem)

        msg = String.Format("Value 0x{0:X} write to [2000sub1]", testValue)
        m_list.Items.Add(msg)

        'get od entry
        Marshal.WriteByte(mem, 0)
        acoGetODentry(hSlave, &H2000, 1, dataType, valueSize, mem)

        value = Marshal.ReadByte(mem)
        Marshal.FreeHGlobal(mem)
        msg = String.Format("Value 0x{0:X} read from [2000sub1]", value)
        m_list.Items.Add(msg)
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        'Import EDS file
        Dim result As DialogResult
        Dim fd As OpenFileDialog = New OpenFileDialog()

        fd.Filter = "EDS File (*.EDS)|*.EDS"
        result = fd.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            edsFileName = fd.FileName
            ' Shows only the text after the last backslash; if there is none, LastIndexOf gives
            ' -1, so the whole name is shown.
            lbEdsFile.Text = edsFileName.Substring(edsFileName.LastIndexOf("\") + 1)
        End If
    End Sub
End Class
