' Runs a Windows Forms front end for a CANopen master built on the acoapi library. Start creates a
' master node from an EDS file, opens a CAN port, builds a network and adds the slaves listed
' under the tree's root node, then starts the network. Each slave's tree node Name holds its node
' ID as decimal text, and the root stands for the master. A background thread polls each slave's
' state by node guarding and sets its icon (0 operational, 1 pre-operational, 2 stopped, 3
' unknown); Stop ends that thread and polls once more. Object dictionary entries are read and
' written either directly through a node handle or, for a slave with the async box checked, by SDO
' transfer whose result arrives in a callback.
Namespace acoMaster
Public Class MasterFrom


    ''' <summary>
    ''' Set from cbDevice whenever its selection changes, and passed to acoOpenCANPort on the first
    ''' Start.
    ''' </summary>
    Dim portName As String
    ''' <summary>
    ''' Parsed from the cbBaudRate item text by cbBaudRate_SelectedIndexChanged.
    ''' </summary>
    Dim baudRate As Integer
    ''' <summary>
    ''' The master's own node ID, set to 1 on load and passed to acoNodeImportEDS.
    ''' </summary>
    Dim nodeId As Byte
    ''' <summary>
    ''' acoapi data type codes that GetDataType derives from cbDataType and cbWriteDataType.
    ''' </summary>
    Dim readdatetype As Byte
    Dim writedatetype As Byte

    ''' <summary>
    ''' A zero handle means the object was not created. hNetwork being zero decides whether
    ''' btnStart_Click builds everything anew and whether FormClosing has anything to free.
    ''' hRemoteNode is overwritten by Start, the polling thread and UpdataSlaveNodesState, so it
    ''' holds only the latest lookup.
    ''' </summary>
    Dim hMaster As UInteger
    Dim hNetwork As UInteger
    Dim hRemoteNode As UInteger

    Dim edsFileName As String

    ''' <summary>
    ''' These delegates are kept in fields for the life of the form, so the objects handed to the
    ''' acoapi registration and SDO calls stay reachable while the library may still invoke them.
    ''' </summary>
    Dim HearbeatErrorCallback As acoapi.TCOnHeartbeatErrorEvent
    Dim ODDataChangedEvent As acoapi.TCOnODDataChangedEvent
    Dim PostEmcyEvent As acoapi.TCOnPostEmcyEvent
    Dim BootupCallback As acoapi.TCOnBootupEvent

    Dim ReadSDOResult As acoapi.TCOnReadSDOResult
    Dim WriteSDOResult As acoapi.TCOnWriteSDOResult

    ''' <summary>
    ''' The last slave state read. Both the polling thread and UpdataSlaveNodesState write it.
    ''' </summary>
    Dim nodeState As acoapi.e_acoNodeState = acoapi.e_acoNodeState.ns_Unknown_state

    ''' <summary>
    ''' The stop signal for ExchangeMessage. It is checked once per round of the loop, so a round
    ''' already under way finishes first.
    ''' </summary>
    Dim m_bExitFlag As Boolean
    Dim MessageThread As Threading.Thread

    ''' <summary>
    ''' The master, network and callbacks are built only while hNetwork is zero. A Start after a
    ''' Stop reuses them and only adds slaves the network lacks. Each failure during building
    ''' releases what was made so far in reverse order and returns with hNetwork zero, so the next
    ''' Start builds everything again.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim remoteNodeId As UInteger = 0
        Dim ret As UInteger = 0
        Dim i As Integer
        Dim curNode As TreeNode

        m_list.Items.Clear()

        If hNetwork <= 0 Then
            'Create master node
            hMaster = acoapi.acoCreateNode("")
            If hMaster <= 0 Then
                m_list.Items.Add("Create node failed!")
                Return
            Else
                m_list.Items.Add("Create node successes!")
            End If

            'Import EDS file
            ret = acoapi.acoNodeImportEDS(hMaster, edsFileName, nodeId)
            If ret <> 0 Then
                m_list.Items.Add("Import EDS file failed!")
                acoapi.acoFreeNode(hMaster)
                Return
            Else
                m_list.Items.Add("Import EDS file successes!")
            End If

            'open the CAN port as master node
            ret = acoapi.acoOpenCANPort(hMaster, portName, baudRate)
            If ret <> 0 Then
                m_list.Items.Add("Open CAN1 failed!")
                acoapi.acoFreeNode(hMaster)
                Return
            End If

            'Create network
            hNetwork = acoapi.acoCreateNetwork(hMaster)
            If hNetwork <= 0 Then
                m_list.Items.Add("Create network failed!")
                acoapi.acoCloseCANPort(hMaster)
                acoapi.acoFreeNode(hMaster)
                Return
            Else
                m_list.Items.Add("Create network successes!")
            End If

            ' The two SDO result delegates are not registered here. They are passed with each
            ' acoReadSDO or acoWriteSDO call instead.
            ReadSDOResult = New acoapi.TCOnReadSDOResult(AddressOf OnReadSDOResult)
            WriteSDOResult = New acoapi.TCOnWriteSDOResult(AddressOf OnWriteSDOResult)
            ODDataChangedEvent = New acoapi.TCOnODDataChangedEvent(AddressOf OnODDataChangeEvent)
            HearbeatErrorCallback = New acoapi.TCOnHeartbeatErrorEvent(AddressOf OnHearbeatErrorCallBack)
            BootupCallback = New acoapi.TCOnBootupEvent(AddressOf OnBootupCallBack)
            PostEmcyEvent = New acoapi.TCOnPostEmcyEvent(AddressOf OnEmcyEvent)

            ' The data-changed callback watches one master entry only, index 0x2001 subindex 1.
            ' Bootup is registered on the network handle and the other events on the master
            ' handle.
            acoapi.acoRegODDataChangedEvent(hMaster, &H2001, 1, ODDataChangedEvent, IntPtr.Zero)
            acoapi.acoRegHeartbeatErrorEvent(hMaster, HearbeatErrorCallback, IntPtr.Zero)
            acoapi.acoRegBootupEvent(hNetwork, BootupCallback, IntPtr.Zero)
            acoapi.acoRegEmcyEvent(hMaster, PostEmcyEvent, IntPtr.Zero)

        End If

        For i = 0 To treeViewNetwork.Nodes(0).Nodes.Count - 1
            curNode = treeViewNetwork.Nodes(0).Nodes(i)
            ' Only IDs the network does not already know are added, so a restart does not add a
            ' slave twice. curNode.Name holds the node ID as decimal text, a number from 0 to 255
            ' (btnAddSlave_Click takes no other).
            If 0 >= acoapi.acoGetRemoteNode(hNetwork, Convert.ToByte(curNode.Name)) Then
                ' A failure here tears down the whole setup, network included, so slaves already
                ' added in this loop go with it.
                hRemoteNode = acoapi.acoNetworkAddSlave(hNetwork, Convert.ToByte(curNode.Name), vbNullString)
                If hRemoteNode <= 0 Then
                    m_list.Items.Add("Add slave failed!")
                    acoapi.acoFreeNetwork(hNetwork)
                    acoapi.acoCloseCANPort(hMaster)
                    acoapi.acoFreeNode(hMaster)
                    hNetwork = 0
                    Return
                End If
            End If
        Next

        ' The network is started before the polling thread, because that thread guards and looks
        ' up slaves through hNetwork.
        acoapi.acoStartNetwork(hNetwork)

        ' The flag is reset first; a True left over from a previous Stop would end the new thread
        ' after its first pass.
        m_bExitFlag = False
        MessageThread = New Threading.Thread(AddressOf ExchangeMessage)
        MessageThread.Start()

        Dim masterNodeState As acoapi.e_acoNodeState = acoapi.acoGetNodeState(hMaster)
        ' Icon indexes follow the same order as the slave icons, and any state outside the three
        ' named ones shows as Unknown.
        Select Case masterNodeState
            Case acoapi.e_acoNodeState.ns_Operational
                treeViewNetwork.Nodes(0).ImageIndex = 0
                treeViewNetwork.Nodes(0).SelectedImageIndex = 0
                masterState.Text = "Operational"
            Case acoapi.e_acoNodeState.ns_Pre_operational
                treeViewNetwork.Nodes(0).ImageIndex = 1
                treeViewNetwork.Nodes(0).SelectedImageIndex = 1
                masterState.Text = "Pre_operational"
            Case acoapi.e_acoNodeState.ns_Stopped
                treeViewNetwork.Nodes(0).ImageIndex = 2
                treeViewNetwork.Nodes(0).SelectedImageIndex = 2
                masterState.Text = "Stopped"
            Case Else
                treeViewNetwork.Nodes(0).ImageIndex = 3
                treeViewNetwork.Nodes(0).SelectedImageIndex = 3
                masterState.Text = "Unknown"
        End Select


        treeViewNetwork.SelectedNode = treeViewNetwork.Nodes(0)
        ' While running, the buttons that add or remove slaves, the port and the baud rate are
        ' disabled. The tree children that ExchangeMessage walks, and the port settings already
        ' opened, therefore stay fixed until Stop.
        btnStop.Enabled = True
        btnStart.Enabled = False
        btnAddSlave.Enabled = False
        btnRemoveSlave.Enabled = False
        cbBaudRate.Enabled = False
        cbDevice.Enabled = False

    End Sub

    Private Sub OnEmcyEvent(ByVal hNode As UInt32, _
                       ByVal NodeId As Byte, _
                       ByVal errCode As UInt16, _
                       ByVal errReg As Byte, _
                       ByVal errManufacField As IntPtr, _
                       ByVal pvArg As IntPtr)
        ' Only the node ID is logged; the error code, error register and manufacturer field are
        ' not used. If the library calls this from another thread, the list update does not throw,
        ' because Load turns off cross-thread call checks.
        m_list.Items.Add(String.Format("Receive a emergency event from node {0:d}!", NodeId))
    End Sub

    Private Function OnODDataChangeEvent(ByVal hNode As UInt32, _
                                        ByVal wIndex As UInt16, _
                                        ByVal SubIndex As Byte, _
                                        ByVal DataType As Byte, _
                                        ByVal DataLen As UInt32, _
                                        ByVal pData As IntPtr, _
                                        ByVal pvArg As IntPtr) As UInt32
        ' The index is shown as four hex digits and the subindex as two; for example index 0x2001
        ' subindex 1 gives "[2001sub01]".
        m_list.Items.Add(String.Format("The Data in [{0:X4}sub{1:X2}] is Changed", wIndex, SubIndex))
        Return 0
    End Function

    Private Sub OnReadSDOResult(ByVal hNode As UInt32, _
                        ByVal NodeId As Byte, _
                        ByVal wIndex As UInt16, _
                        ByVal SubIndex As Byte, _
                        ByVal DataType As Byte, _
                        ByVal DataLen As UInt32, _
                        ByVal pData As IntPtr, _
                        ByVal abortCode As UInt32, _
                        ByVal pvArg As IntPtr)
        ' A nonzero abort code means the transfer failed. Otherwise the value is decoded with the
        ' type the callback reports and shown in decimal, unlike the direct read in
        ' btnReadValue_Click, which shows whole numbers in hex.
        If 0 <> abortCode Then
            m_list.Items.Add("Read OD entry failed!")
            Return
        End If
        txtValue.Text = GetReturnValueString(pData, DataType)
    End Sub

    Private Sub OnWriteSDOResult(ByVal hNode As UInt32, _
                        ByVal NodeId As Byte, _
                        ByVal wIndex As UInt16, _
                        ByVal SubIndex As Byte, _
                        ByVal abortCode As UInt32, _
                        ByVal pvArg As IntPtr)
        ' Only failure is reported; a successful write leaves no message.
        If 0 <> abortCode Then
            m_list.Items.Add("Write OD entry failed!")
            Return
        End If
    End Sub

    ''' <summary>
    ''' Registered in btnStart_Click, but it takes no action.
    ''' </summary>
    Public Sub OnHearbeatErrorCallBack(ByVal hNode As UInteger, _
                    ByVal NodeId As Byte, _
                    ByVal pvArg As IntPtr)
    End Sub

    Public Sub OnBootupCallBack(ByVal hNode As UInteger, _
                    ByVal ID As Byte, _
                    ByVal pvArg As IntPtr)
        ' Sends a start command to the node that booted, so a slave that reboots is started again
        ' without user action.
        acoapi.acoStartRemoteNode(hNetwork, ID)
    End Sub


    ''' <summary>
    ''' Runs on MessageThread until m_bExitFlag is set. For each slave it requests a node guard,
    ''' waits 200 ms for the reply, looks up the remote handle by ID and reads its state. A round
    ''' takes about 200 ms per slave plus 300 ms, so with 3 slaves it takes about 900 ms; Stop's
    ''' Join may wait that long. A state outside the four cases leaves the icon unchanged.
    ''' </summary>
    Public Sub ExchangeMessage()
        Dim i As Integer
        Dim curNode As TreeNode

        While Not m_bExitFlag
            For i = 0 To treeViewNetwork.Nodes(0).Nodes.Count - 1
                curNode = treeViewNetwork.Nodes(0).Nodes(i)
                acoapi.acoReqNodeGuard(hNetwork, Convert.ToByte(curNode.Name))
                Threading.Thread.Sleep(200)
                hRemoteNode = acoapi.acoGetRemoteNode(hNetwork, Convert.ToByte(curNode.Name))
                nodeState = acoapi.acoGetNodeState(hRemoteNode)

                Select Case nodeState
                    Case acoapi.e_acoNodeState.ns_Operational
                        curNode.ImageIndex = 0
                        curNode.SelectedImageIndex = 0
                    Case acoapi.e_acoNodeState.ns_Pre_operational
                        curNode.ImageIndex = 1
                        curNode.SelectedImageIndex = 1
                    Case acoapi.e_acoNodeState.ns_Stopped
                        curNode.ImageIndex = 2
                        curNode.SelectedImageIndex = 2
                    Case acoapi.e_acoNodeState.ns_Unknown_state
                        curNode.ImageIndex = 3
                        curNode.SelectedImageIndex = 3
                End Select
            Next
            Threading.Thread.Sleep(300)
        End While
    End Sub

    Private Sub MasterFrom_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The default EDS path is relative to the working directory; btnOpen_Click can replace it.
        edsFileName = "../../EDS/MasterDict-1-OK.EDS"
        nodeId = 1

        ' The root node must exist before cbDevice.SelectedIndex is set below, because that fires
        ' cbDevice_SelectedIndexChanged, which renames Nodes(0).
        Dim treeNode As New TreeNode
        treeNode.Text = cbDevice.Text
        treeViewNetwork.Nodes.Add(treeNode)

        ' Index 4 of both data type lists maps to UINT8 through GetDataType.
        cbWriteDataType.SelectedIndex = 4
        cbDataType.SelectedIndex = 4
        cbDevice.SelectedIndex = 0
        cbBaudRate.SelectedIndex = 4
        ' btnSend_Click uses this index directly as the byte count, so index 1 sends one data
        ' byte.
        cmlength.SelectedIndex = 1

        ' This lets the polling thread and library callbacks change controls and tree nodes
        ' without an InvalidOperationException.
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

    Private Sub btnAddSlave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddSlave.Click
        Dim slave As New SlaveFrom
        ' A node is added only if the dialog returns OK and its ID text parses as a Byte (0 to
        ' 255). Otherwise nothing happens.
        If Windows.Forms.DialogResult.OK = slave.ShowDialog() AndAlso Byte.TryParse(slave.txtNodeId.Text, Nothing) Then

            Dim treeNode As New TreeNode
            Dim menu As ContextMenu

            menu = New ContextMenu

            Dim menuItemPreOperation As New MenuItem("PreOperation", AddressOf menuPreOperation_Clicked)
            Dim menuItemOperation As New MenuItem("Operation", AddressOf menuOperation_Clicked)
            Dim menuItemStop As New MenuItem("Stop", AddressOf menuStop_Clicked)

            menu.MenuItems.AddRange(New MenuItem() {menuItemPreOperation, menuItemOperation, menuItemStop})
            treeNode.ContextMenu = menu
            treeNode.Text = slave.cbDevice.Text
            treeNode.Name = slave.txtNodeId.Text
            ' The menu gets the slave's ID as its Name because the three menu handlers read the ID
            ' back from MenuItem.Parent.Name.
            menu.Name = treeNode.Name
            treeViewNetwork.Nodes(0).Nodes.Add(treeNode)
            treeViewNetwork.Nodes(0).ExpandAll()
        End If
    End Sub

    Sub menuPreOperation_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Parent is the ContextMenu named with the slave's ID in btnAddSlave_Click. The state
        ' change is sent through hNetwork.
        acoapi.acoNetworkSetState(hNetwork, Convert.ToByte(CType(sender, MenuItem).Parent.Name), acoapi.e_acoNodeState.ns_Pre_operational)
    End Sub

    Sub menuOperation_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        acoapi.acoNetworkSetState(hNetwork, Convert.ToByte(CType(sender, MenuItem).Parent.Name), acoapi.e_acoNodeState.ns_Operational)
    End Sub

    Sub menuStop_Clicked(ByVal sender As Object, ByVal e As EventArgs)
        ' Stop uses acoStopRemoteNode rather than acoNetworkSetState, which the other two menu
        ' items use.
        acoapi.acoStopRemoteNode(hNetwork, Convert.ToByte(CType(sender, MenuItem).Parent.Name))
    End Sub

    Private Sub btnRemoveSlave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveSlave.Click
        ' Only direct children of the root, the slaves, can be removed. The master root cannot.
        ' Only the tree entry is removed; no acoapi call is made.
        If treeViewNetwork.SelectedNode IsNot Nothing AndAlso treeViewNetwork.SelectedNode.Parent Is treeViewNetwork.Nodes(0) Then
            treeViewNetwork.SelectedNode.Remove()
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        acoapi.acoStopNetwork(hNetwork)
        Dim masterNodeState As acoapi.e_acoNodeState = acoapi.acoGetNodeState(hMaster)
        ' Same icon mapping as in btnStart_Click, with slightly different labels. A state outside
        ' the four cases keeps the previous icon and text.
        Select Case masterNodeState
            Case acoapi.e_acoNodeState.ns_Operational
                treeViewNetwork.Nodes(0).ImageIndex = 0
                treeViewNetwork.Nodes(0).SelectedImageIndex = 0
                masterState.Text = "Operational"
            Case acoapi.e_acoNodeState.ns_Pre_operational
                treeViewNetwork.Nodes(0).ImageIndex = 1
                treeViewNetwork.Nodes(0).SelectedImageIndex = 1
                masterState.Text = "Pre Operational"
            Case acoapi.e_acoNodeState.ns_Stopped
                treeViewNetwork.Nodes(0).ImageIndex = 2
                treeViewNetwork.Nodes(0).SelectedImageIndex = 2
                masterState.Text = "Stop"
            Case acoapi.e_acoNodeState.ns_Unknown_state
                treeViewNetwork.Nodes(0).ImageIndex = 3
                treeViewNetwork.Nodes(0).SelectedImageIndex = 3
                masterState.Text = "Unknown"
        End Select
        btnStart.Enabled = True
        btnStop.Enabled = False
        btnAddSlave.Enabled = True
        btnRemoveSlave.Enabled = True
        cbBaudRate.Enabled = True
        cbDevice.Enabled = True

        ' Stop waits for the polling thread to end its current round. UpdataSlaveNodesState then polls
        ' once more on the UI thread.
        m_bExitFlag = True
        MessageThread.Join()

        UpdataSlaveNodesState()
    End Sub

    Private Sub cbDevice_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDevice.SelectedIndexChanged
        ' The port name also becomes the root node's text and the read and write group captions.
        portName = cbDevice.Text
        treeViewNetwork.Nodes(0).Text = portName
        grpRead.Text = portName
        grpWrite.Text = portName
    End Sub

    Private Sub cbBaudRate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBaudRate.SelectedIndexChanged
        ' The last character of the item text is dropped and the rest is parsed as an integer; an
        ' item "500K" would give 500.
        baudRate = Convert.ToInt32(cbBaudRate.Text.Substring(0, cbBaudRate.Text.Length - 1))
    End Sub

    Private Sub btnReadValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadValue.Click
        Dim pData As IntPtr
        Try
            Dim wIndex As UInt16 = 0
            Dim SubIndex As Byte = 0
            Dim ret As UInteger = 0
            Dim Datatype As Byte = 0
            Dim DataLen As Byte = 0
            Dim hDevice As UInteger = 0
            Dim returnValue As Long


            ' Index and subindex are typed in hex, so "2001" gives 0x2001. Text that is not hex
            ' goes to the Catch below.
            wIndex = Convert.ToUInt16(txtIndex.Text, 16)
            SubIndex = Convert.ToByte(txtSubIndex.Text, 16)

            'determine local or remote node
            If treeViewNetwork.SelectedNode Is treeViewNetwork.Nodes(0) Then
                hDevice = hMaster
            Else
                hDevice = acoapi.acoGetRemoteNode(hNetwork, Convert.ToByte(treeViewNetwork.SelectedNode.Name))
                Datatype = readdatetype
            End If

            ' Eight bytes hold the largest type GetReturnValueString reads. The Finally frees the
            ' buffer on every path, including the Return after an asynchronous request.
            pData = Runtime.InteropServices.Marshal.AllocHGlobal(8)
            'read sdo
            If ckIsAsyncRead.Checked And acoapi.acoGetNodeRole(hDevice) = acoapi.e_nodeRole.RemoteNode Then
                acoapi.acoReadSDO(hMaster, _
                                  Convert.ToByte(treeViewNetwork.SelectedNode.Name), _
                                  wIndex, SubIndex, readdatetype, _
                                  ReadSDOResult, _
                                  IntPtr.Zero)
                Return
            Else
                'read master node od entry
                ret = acoapi.acoGetODentry(hDevice, wIndex, SubIndex, Datatype, DataLen, pData)
            End If

            If 0 <> ret Then
                m_list.Items.Add("Read OD entry failed!")
                Return
            End If

            ' A whole number that fits a Long shows in hex, any other value (a single or double with a
            ' fraction, a large uint64) as it is. For example, 300 shows as "0x12c" and -1 shows as
            ' "0xffffffffffffffff".
            Dim valueText As String = GetReturnValueString(pData, Datatype)
            ' When the type is not handled, GetReturnValueString returns Nothing, returnValue
            ' keeps its default 0, and "0x0" is shown.
            txtValue.Text = If(valueText Is Nothing OrElse Long.TryParse(valueText, returnValue), "0x" + Convert.ToString(returnValue, 16), valueText)
        Catch
            m_list.Items.Add("Read OD entry failed!")
        Finally
            Runtime.InteropServices.Marshal.FreeHGlobal(pData)
        End Try

    End Sub

    Private Sub btnWriteValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteValue.Click
        Dim DataLen As Byte = 0
        Dim Datatype As Byte = 0
        Dim wIndex As UInt16 = 0
        Dim pData As IntPtr

        Dim ret As UInteger = 0
        Dim SubIndex As Byte = 0
        Dim hDevice As UInteger = 0
        Dim writeValueData As Byte()

        pData = Runtime.InteropServices.Marshal.AllocHGlobal(8)

        ' Nothing is written unless the value, index and subindex fields are all filled.
        If txtWriteValue.Text = "" Or txtWriteIndex.Text = "" Or txtWriteSubIndex.Text = "" Then
            Return
        End If

        Try
            'determine the target node which is local or remote
            If treeViewNetwork.SelectedNode Is treeViewNetwork.Nodes(0) Then
                hDevice = hMaster
            Else
                hDevice = acoapi.acoGetRemoteNode(hNetwork, Convert.ToByte(treeViewNetwork.SelectedNode.Name))
            End If

            wIndex = Convert.ToUInt16(txtWriteIndex.Text, 16)
            SubIndex = Convert.ToByte(txtWriteSubIndex.Text, 16)
            Datatype = writedatetype
            ' The return code is ignored. The call is made for the DataLen and Datatype it leaves,
            ' which size the copy and the direct write below.
            acoapi.acoGetODentry(hDevice, wIndex, SubIndex, Datatype, DataLen, pData)

            'get the write value data
            writeValueData = GetWriteValue(txtWriteValue.Text, Datatype)
            If writeValueData Is Nothing Then
                Return
            End If

            ' Only DataLen bytes are copied, so surplus bytes from GetWriteValue are not sent; a value
            ' shorter than the entry (a type smaller than the entry's) throws and is refused.
            Runtime.InteropServices.Marshal.Copy(writeValueData, 0, pData, CInt(DataLen))
        Catch
            m_list.Items.Add("Write OD entry failed!")
            Return
        End Try

        'write value
        If ckIsAsyncWrite.Checked And acoapi.acoGetNodeRole(hDevice) = acoapi.e_nodeRole.RemoteNode Then
            acoapi.acoWriteSDO(hMaster, Convert.ToByte(treeViewNetwork.SelectedNode.Name), _
                               wIndex, SubIndex, writedatetype, DataLen, pData, WriteSDOResult, IntPtr.Zero)
        Else
            ret = acoapi.acoSetODentry(hDevice, wIndex, SubIndex, Datatype, DataLen, pData)
        End If

        If 0 <> ret Then
            m_list.Items.Add("Write OD entry failed!")
            Return
        End If
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        Dim ret As UInteger = 0
        Dim i As Integer = 0

        ' Sends a raw CAN frame from the master. The byte count is the cmlength index, the COB ID
        ' and each data byte are hex text, and RTR comes from the checkbox. For example, length 2
        ' with "1" and "ff" sends 01 FF.
        Dim sendData As Byte() = New Byte(8) {}
        Dim cobId As UInteger
        Dim hDevice As UInteger = hMaster
        Dim lengh As Integer = cmlength.SelectedIndex
        Dim data As IntPtr = IntPtr.Zero

        ' Any failure below, in the length, the COB ID or a data byte, jumps to the "Invalid input!"
        ' message.
        On Error GoTo InvalidInput
        data = Runtime.InteropServices.Marshal.AllocHGlobal(lengh)
        cobId = Convert.ToUInt32(txtCobID.Text, 16)

        Dim texts() As TextBox = New TextBox() {txtdata0, txtdata1, txtdata2, txtdata3, txtdata4, txtdata5, txtdata6, txtdata7}
        Dim tx As String
        For i = 0 To lengh - 1
            tx = texts(i).Text.Trim()
            sendData(i) = Convert.ToByte(tx, 16)
        Next

        ' Only the first lengh bytes of the 9-byte array are copied. At index 0 the loop does not
        ' run and an empty frame is sent.
        Runtime.InteropServices.Marshal.Copy(sendData, 0, data, lengh)
        acoapi.acoSendData(hDevice, cobId, ckIsRTR.Checked, lengh, data)
        Runtime.InteropServices.Marshal.FreeHGlobal(data)
        Exit Sub
InvalidInput:
        Runtime.InteropServices.Marshal.FreeHGlobal(data)
        MessageBox.Show("Invalid input!", "Error")
    End Sub

    Private Sub treeViewNetwork_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeViewNetwork.AfterSelect
        grpRead.Text = treeViewNetwork.SelectedNode.Text
        grpWrite.Text = treeViewNetwork.SelectedNode.Text

        ' The async and type controls are shown only for slaves, because the master is always read
        ' and written directly with its own entry types.
        If treeViewNetwork.SelectedNode Is treeViewNetwork.Nodes(0) Then
            ckIsAsyncRead.Visible = False
            ckIsAsyncWrite.Visible = False
            cbDataType.Visible = False
            cbWriteDataType.Visible = False
            lWriteDataType.Visible = False
            lDataType.Visible = False
        Else
            ckIsAsyncRead.Visible = True
            ckIsAsyncWrite.Visible = True
            cbDataType.Visible = True
            cbWriteDataType.Visible = True
            lWriteDataType.Visible = True
            lDataType.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Reads the value from unmanaged memory by acoapi type and returns it as decimal text, or
    ''' Nothing for an unhandled type. Multi-byte values are read in machine byte order. REAL32 and
    ''' REAL64 text follows the current culture.
    ''' </summary>
    Private Function GetReturnValueString(ByVal pdata As IntPtr, ByVal datatype As Byte) As String
        Dim returnValueData As Byte()
        Select Case datatype
            Case acoapi.ACODT_INT8
                returnValueData = New Byte(1) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 1)
                ' The byte is turned into two hex digits and parsed back as a signed byte, so 0x80
                ' gives "-128" and 0xFF gives "-1".
                Return Convert.ToSByte(returnValueData(0).ToString("X2"), 16).ToString()
            Case acoapi.ACODT_INT16
                Return Runtime.InteropServices.Marshal.ReadInt16(pdata).ToString()
            Case acoapi.ACODT_INT32
                Return Runtime.InteropServices.Marshal.ReadInt32(pdata).ToString()
            Case acoapi.ACODT_UINT8
                Return Runtime.InteropServices.Marshal.ReadByte(pdata).ToString()
            Case acoapi.ACODT_UINT16
                returnValueData = New Byte(2) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 2)
                Return BitConverter.ToUInt16(returnValueData, 0).ToString()
            Case acoapi.ACODT_UINT32
                returnValueData = New Byte(4) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 4)
                Return BitConverter.ToUInt32(returnValueData, 0).ToString()
            Case acoapi.ACODT_REAL32
                returnValueData = New Byte(4) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 4)
                Return BitConverter.ToSingle(returnValueData, 0).ToString()
            Case acoapi.ACODT_UINT64
                returnValueData = New Byte(8) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 8)
                Return BitConverter.ToUInt64(returnValueData, 0).ToString()
            Case acoapi.ACODT_INT64
                returnValueData = New Byte(8) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 8)
                Return BitConverter.ToInt64(returnValueData, 0).ToString()
            Case acoapi.ACODT_REAL64
                returnValueData = New Byte(8) {}
                Runtime.InteropServices.Marshal.Copy(pdata, returnValueData, 0, 8)
                Return BitConverter.ToDouble(returnValueData, 0).ToString()
            Case Else
                Return vbNullString
        End Select
    End Function

    ''' <summary>
    ''' The list order is signed 8 to 64 bits, unsigned 8 to 64 bits, REAL32, then REAL64. An index
    ''' of 10 or more returns 0, which GetReturnValueString and GetWriteValue do not handle.
    ''' </summary>
    Private Function GetDataType(ByVal selectIndex As Byte) As Byte
        Dim dt As Byte = 0

        Select Case selectIndex
            Case 0
                dt = acoapi.ACODT_INT8
            Case 1
                dt = acoapi.ACODT_INT16
            Case 2
                dt = acoapi.ACODT_INT32
            Case 3
                dt = acoapi.ACODT_INT64
            Case 4
                dt = acoapi.ACODT_UINT8
            Case 5
                dt = acoapi.ACODT_UINT16
            Case 6
                dt = acoapi.ACODT_UINT32
            Case 7
                dt = acoapi.ACODT_UINT64
            Case 8
                dt = acoapi.ACODT_REAL32
            Case 9
                dt = acoapi.ACODT_REAL64
        End Select

        Return dt
    End Function

    ''' <summary>
    ''' Parses decimal text into little-endian bytes for the type; Convert throws on values out of
    ''' range. An unhandled type returns the initial 9 zero bytes. INT8 and UINT8 are widened to
    ''' Int16, so -1 gives FF FF and 200 gives C8 00. A one-byte entry copies only the first of
    ''' these bytes.
    ''' </summary>
    Private Function GetWriteValue(ByVal Str As String, ByVal datatype As Byte) As Byte()
        Dim returnValueData As Byte() = New Byte(8) {}

        Select Case datatype
            Case acoapi.ACODT_INT8
                returnValueData = BitConverter.GetBytes(CType(Convert.ToSByte(Str), Int16))
            Case acoapi.ACODT_INT16
                returnValueData = BitConverter.GetBytes(Convert.ToInt16(Str))
            Case acoapi.ACODT_INT32
                returnValueData = BitConverter.GetBytes(Convert.ToInt32(Str))
            Case acoapi.ACODT_INT64
                returnValueData = BitConverter.GetBytes(Convert.ToInt64(Str))
            Case acoapi.ACODT_UINT8
                returnValueData = BitConverter.GetBytes(CType(Convert.ToByte(Str), Int16))
            Case acoapi.ACODT_UINT16
                returnValueData = BitConverter.GetBytes(Convert.ToUInt16(Str))
            Case acoapi.ACODT_UINT32
                returnValueData = BitConverter.GetBytes(Convert.ToUInt32(Str))
            Case acoapi.ACODT_UINT64
                returnValueData = BitConverter.GetBytes(Convert.ToUInt64(Str))
            Case acoapi.ACODT_REAL32
                returnValueData = BitConverter.GetBytes(Convert.ToSingle(Str))
            Case acoapi.ACODT_REAL64
                returnValueData = BitConverter.GetBytes(Convert.ToDouble(Str))
        End Select

        Return returnValueData
    End Function

    Private Sub updateTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Refreshes the slave icons on the calling thread.
        UpdataSlaveNodesState()
    End Sub


    ''' <summary>
    ''' Does one pass of ExchangeMessage's polling, with a 100 ms wait per slave that blocks the
    ''' caller; 4 slaves take about 400 ms. A state outside the four cases leaves the icon
    ''' unchanged.
    ''' </summary>
    Private Sub UpdataSlaveNodesState()
        Dim i As Integer
        Dim curNode As TreeNode

        For i = 0 To treeViewNetwork.Nodes(0).Nodes.Count - 1
            curNode = treeViewNetwork.Nodes(0).Nodes(i)
            acoapi.acoReqNodeGuard(hNetwork, Convert.ToByte(curNode.Name))
            Threading.Thread.Sleep(100)
            hRemoteNode = acoapi.acoGetRemoteNode(hNetwork, Convert.ToByte(curNode.Name))
            nodeState = acoapi.acoGetNodeState(hRemoteNode)
            Select Case nodeState
                Case acoapi.e_acoNodeState.ns_Operational
                    curNode.ImageIndex = 0
                    curNode.SelectedImageIndex = 0
                Case acoapi.e_acoNodeState.ns_Pre_operational
                    curNode.ImageIndex = 1
                    curNode.SelectedImageIndex = 1
                Case acoapi.e_acoNodeState.ns_Stopped
                    curNode.ImageIndex = 2
                    curNode.SelectedImageIndex = 2
                Case acoapi.e_acoNodeState.ns_Unknown_state
                    curNode.ImageIndex = 3
                    curNode.SelectedImageIndex = 3
            End Select
        Next
    End Sub

    Private Sub cbWriteDataType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbWriteDataType.SelectedIndexChanged
        ' The type code is kept for the asynchronous write in btnWriteValue_Click.
        writedatetype = GetDataType(CType(cbWriteDataType.SelectedIndex, Byte))
    End Sub

    Private Sub cbDataType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbDataType.SelectedIndexChanged
        ' The type code is kept for slave reads in btnReadValue_Click.
        readdatetype = GetDataType(CType(cbDataType.SelectedIndex, Byte))
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim fileDialog As New OpenFileDialog()
        fileDialog.Filter = "EDS File (*.EDS)|*.EDS"
        If Windows.Forms.DialogResult.OK = fileDialog.ShowDialog() Then
            edsFileName = fileDialog.FileName
            ' Only the text after the last backslash, the bare file name, is shown, while the full
            ' path is kept for import.
            lbEdsFile.Text = edsFileName.Substring(edsFileName.LastIndexOf("\") + 1)
        End If
    End Sub

    Private Sub MasterFrom_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Nothing was built, so there is nothing to free.
            If hNetwork <= 0 Then
                Return
            End If
            ' The flag asks the polling thread to end after its current round. It is not joined
            ' here. Exceptions from the teardown are swallowed so closing goes on.
            m_bExitFlag = True
            acoapi.acoStopNetwork(hNetwork)
            acoapi.acoFreeNetwork(hNetwork)
            acoapi.acoCloseCANPort(hMaster)
            acoapi.acoFreeNode(hMaster)
        Catch

        End Try
    End Sub


End Class
End Namespace
