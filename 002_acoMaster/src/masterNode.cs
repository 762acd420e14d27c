/*
 * Windows form that runs a CANopen master through the acoapi functions. On Start it creates the
 * master node from an EDS file, opens the chosen CAN port at the chosen baud rate, builds a
 * network, registers callbacks and adds each slave listed under the tree's root. It then starts
 * the network and a background thread that polls slave states into tree icons. The tree is the
 * shared model: root Nodes[0] stands for the master, and each child's Name holds a slave node id
 * as decimal text that the read, write, state-menu and polling code convert back with
 * Convert.ToByte. Stop halts the network and joins the poll thread but keeps every handle; handles
 * are released on form close, or when a step of Start fails.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Threading;
using System.Runtime.InteropServices;
using static acoapi;

namespace acoMaster
{
    public class masterNode : Form
    {
        /// <summary>
        /// Master node handle from acoCreateNode; 0 until Start has created it.
        /// </summary>
        private uint hMaster;
        /// <summary>
        /// Network handle; 0 means no network exists, and btnStart_Click rebuilds node, port and
        /// network only in that case.
        /// </summary>
        private uint hNetwork;
        /// <summary>
        /// Scratch handle overwritten by the Start loop, the poll thread and UpdataSlaveNodesState
        /// each time they look up a slave.
        /// </summary>
        private uint hRemoteNode;
        /// <summary>
        /// CAN port name passed to acoOpenCANPort; the constructor value is replaced when Load
        /// selects the first device in cbDevice.
        /// </summary>
        private string portName;
        /// <summary>
        /// EDS path imported into the master on the first Start; a relative default resolves
        /// against the working directory.
        /// </summary>
        private string edsFileName;
        /// <summary>
        /// Baud rate as a bare number parsed from the combo text, e.g. "125k" gives 125.
        /// </summary>
        private int baudRate;
        /// <summary>
        /// Last state read by the polling code for the slave it just queried.
        /// </summary>
        private e_acoNodeState nodeState = e_acoNodeState.ns_Unknown_state;
        /// <summary>
        /// Passed by ref to acoNodeImportEDS, so the import can replace this default id.
        /// </summary>
        private byte nodeId;

        /// <summary>
        /// acoapi data type codes chosen through GetDataType from the read and write combos; the
        /// read code applies only to remote nodes.
        /// </summary>
        private byte readdatetype;
        private byte writedatetype;

       
        /// <summary>
        /// Holding each callback delegate in a field keeps it reachable for the form's lifetime
        /// while the library holds it after registration.
        /// </summary>
        private TCOnODDataChangedEvent ODDataChangedEvent;
        private TCOnHeartbeatErrorEvent HearbeatErrorCallback;
        private TCOnPostEmcyEvent PostEmcyEvent;
        private TCOnBootupEvent BootupCallback;
        private TCOnReadSDOResult ReadSDOResult;
        private TCOnWriteSDOResult WriteSDOResult;
        private TCOnRecvPDOEvent RecvPDOEvent;

        /// <summary>
        /// Stop signal for ExchangeMessage: cleared before the thread starts, set by Stop and by
        /// form closing.
        /// </summary>
        public bool m_bExitFlag = false;
        /// <summary>
        /// Poll thread created on each Start and joined by Stop.
        /// </summary>
        Thread MessageThread;
        ThreadStart MessageThreadStart;

        /// <summary>
        /// Sets defaults that Load partly overrides: selecting the device replaces portName, and
        /// baud index 4 yields 125 again.
        /// </summary>
        public masterNode()
        {
            InitializeComponent();
            hMaster = 0;
            hNetwork = 0;
            portName = "CAN0";
            baudRate = 125;
            nodeId = 1;
            edsFileName = "../../EDS/MasterDict-1-OK.EDS";
        }

        /// <summary>
        /// Builds the root tree node for the master before any combo selection, because the device
        /// combo's handler renames Nodes[0]. Setting SelectedIndex fires each combo's
        /// SelectedIndexChanged handler, which fills the matching field.
        /// </summary>
        private void masterNode_Load(object sender, EventArgs e)
        {
            TreeNode tn = new TreeNode();
            tn.Text = cbDevice.Text;
            tn.SelectedImageIndex = 3;
            tn.ImageIndex = 3;
            // Index 4 is "byte" in both type lists, so GetDataType makes the initial read and
            // write type dt_Unit8.
            cbWriteDataType.SelectedIndex = 4;
            cbDataType.SelectedIndex = 4;
            treeViewNetwork.Nodes.Add(tn);
            treeViewNetwork.ImageList = stateImage;     //设置ImageList
            cbDevice.SelectedIndex = 0;         //选择设备
            // Index 4 selects "125k", which the handler turns into baudRate 125.
            cbBaudRate.SelectedIndex = 4;       //取得cbBaudRate的索引号
            // Items run "0" to "8", so the index equals the frame length in bytes; index 1 means
            // one data byte.
            cmlength.SelectedIndex = 1;         //取得cmlength的索引号
            // Turns off the cross-thread check, because ExchangeMessage and the library callbacks
            // touch tree nodes and m_list from threads other than the UI thread.
            Control.CheckForIllegalCrossThreadCalls = false;
        }


        /// <summary>
        /// Brings the network up in fixed order (create node, import EDS, open port, create
        /// network, register callbacks) and undoes completed steps in reverse when a later one
        /// fails. It then adds missing slaves, starts the network and the poll thread, shows the
        /// master state and locks the configuration controls.
        /// </summary>
        private void btnStart_Click(object sender, EventArgs e)
        {
            uint nRetVal = 0;
            m_list.Items.Clear();

            // The handle is unsigned, so this is true only for 0: on the first Start or after a
            // failed slave add. After Stop the handle stays nonzero, so a second Start reuses the
            // same port, network and callbacks and skips the EDS import.
            if (hNetwork <= 0)
            {
                hMaster = acoCreateNode(null);             //创建一个节点
                if (hMaster <= 0)
                {
                    m_list.Items.Add("Create node failed!");
                    return;
                }
                else
                {
                    m_list.Items.Add("Create node successes!");
                }
                // The EDS must be imported before the port is opened; on failure only the node
                // exists, so only the node is freed.
                nRetVal = acoNodeImportEDS(hMaster, edsFileName, ref nodeId);          //打开节点对应的EDS文件

                if (nRetVal != 0)
                {
                    m_list.Items.Add("Import EDS file failed!");
                    acoFreeNode(hMaster);       //释放当前节点
                    return;
                }
                else
                {
                    m_list.Items.Add("Import EDS file successes!");
                }

                nRetVal = acoOpenCANPort(hMaster, portName, baudRate);
                if (nRetVal != 0)
                {
                    m_list.Items.Add("Open CAN1 failed!");
                    acoFreeNode(hMaster);       //释放当前节点
                    return;
                }

                // The network is created from the master handle, so the port must already be open;
                // on failure both port and node are released.
                hNetwork = acoCreateNetwork(hMaster);       //从主节点上创建网络

                if (hNetwork <= 0)
                {
                    m_list.Items.Add("Create network failed!");
                    acoCloseCANPort(hMaster);       //关闭与硬件的连接
                    acoFreeNode(hMaster);       //释放当前节点
                    return;
                }
                else
                {
                    m_list.Items.Add("Create network successes!");
                }

                //定义回调函数
                ReadSDOResult = new TCOnReadSDOResult(OnReadSDOResult);
                WriteSDOResult = new TCOnWriteSDOResult(OnWriteSDOResult);
                ODDataChangedEvent = new TCOnODDataChangedEvent(OnODDataChangeEvent);
                HearbeatErrorCallback = new TCOnHeartbeatErrorEvent(OnHearbeatErrorCallBack);
                BootupCallback = new TCOnBootupEvent(OnBootupCallBack);
                PostEmcyEvent = new TCOnPostEmcyEvent(OnEmcyEvent);
                RecvPDOEvent = new TCOnRecvPDOEvent(OnRecvPDOEvent);

                //注册回调函数
                acoRegODDataChangedEvent(hMaster, 0x2001, 1, ODDataChangedEvent, System.IntPtr.Zero);
                // The data-changed registration just above reports changes only to entry 2001h sub
                // 1. Heartbeat, emergency and PDO callbacks attach to the master handle, while
                // bootup attaches to the network handle.
                acoRegHeartbeatErrorEvent(hMaster, HearbeatErrorCallback, System.IntPtr.Zero);
                acoRegBootupEvent(hNetwork, BootupCallback, System.IntPtr.Zero);
                acoRegEmcyEvent(hMaster, PostEmcyEvent, System.IntPtr.Zero);
                acoRegRecvPDOEvent(hMaster, RecvPDOEvent, System.IntPtr.Zero);
            }

            // Slaves added in the tree while stopped are registered here; an id the network
            // already returns a handle for is skipped, so restarting does not add it again.
            foreach (TreeNode tn in treeViewNetwork.Nodes[0].Nodes)
            {
                if (acoGetRemoteNode(hNetwork, Convert.ToByte(tn.Name)) <= 0)
                {
                    hRemoteNode = acoNetworkAddSlave(hNetwork, Convert.ToByte(tn.Name), null);

                    // A failed add tears down network, port and node and zeroes hNetwork so the
                    // next Start rebuilds everything.
                    if (hRemoteNode <= 0)
                    {
                        m_list.Items.Add("Add slave failed!");
                        acoFreeNetwork(hNetwork);
                        acoCloseCANPort(hMaster);       //关闭与硬件的连接
                        acoFreeNode(hMaster);       //释放当前节点
                        hNetwork = 0;
                        return;
                    }
                }
            }

            nRetVal = acoStartNetwork(hNetwork);


            // The flag is cleared before the thread starts, so the new loop runs until Stop or
            // close sets it.
            m_bExitFlag = false;
            MessageThreadStart = new ThreadStart(ExchangeMessage);    //新建线程监测设备状态
            MessageThread = new Thread(MessageThreadStart);
            MessageThread.Priority = ThreadPriority.Normal;
            MessageThread.Start();

            // State-to-image mapping shared with the polling code: 0 Operational, 1
            // Pre-operational, 2 Stopped, 3 Unknown, in the order the stateImage list keys them.
            e_acoNodeState masterNodeState = acoGetNodeState(hMaster);
            switch (masterNodeState)
            {
                case e_acoNodeState.ns_Operational:
                    treeViewNetwork.Nodes[0].ImageIndex = 0;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 0;
                    masterState.Text = "Operational";
                    break;
                case e_acoNodeState.ns_Pre_operational:
                    treeViewNetwork.Nodes[0].ImageIndex = 1;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 1;
                    masterState.Text = "Pre Operational";
                    break;
                case e_acoNodeState.ns_Stopped:
                    treeViewNetwork.Nodes[0].ImageIndex = 2;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 2;
                    masterState.Text = "Stop";
                    break;
                case e_acoNodeState.ns_Unknown_state:
                    treeViewNetwork.Nodes[0].ImageIndex = 3;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 3;
                    masterState.Text = "Unknown";
                    break;
            }
            // Selecting the root shows the master's read and write options; device, baud rate and
            // slave list are locked while running because they are used only when the network is
            // set up.
            treeViewNetwork.SelectedNode = treeViewNetwork.Nodes[0];
            btnStart.Enabled = false;
            btnStop.Enabled = true;
            btnAddSlave.Enabled = false;
            btnRemoveSlave.Enabled = false;
            cbDevice.Enabled = false;
            cbBaudRate.Enabled = false;

        }

        /// <summary>
        /// Stops the network, shows the master's new state and unlocks configuration. Stop is
        /// enabled only after Start has created MessageThread, so the Join below has a thread to
        /// wait on.
        /// </summary>
        private void btnStop_Click(object sender, EventArgs e)
        {
            uint nRetVal = acoStopNetwork(hNetwork);

            e_acoNodeState masterNodeState = acoGetNodeState(hMaster);
            switch (masterNodeState)
            {
                case e_acoNodeState.ns_Operational:
                    treeViewNetwork.Nodes[0].ImageIndex = 0;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 0;
                    masterState.Text = "Operational";
                    break;
                case e_acoNodeState.ns_Pre_operational:
                    treeViewNetwork.Nodes[0].ImageIndex = 1;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 1;
                    masterState.Text = "Pre Operational";
                    break;
                case e_acoNodeState.ns_Stopped:
                    treeViewNetwork.Nodes[0].ImageIndex = 2;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 2;
                    masterState.Text = "Stop";
                    break;
                case e_acoNodeState.ns_Unknown_state:
                    treeViewNetwork.Nodes[0].ImageIndex = 3;
                    treeViewNetwork.Nodes[0].SelectedImageIndex = 3;
                    masterState.Text = "Unknown";
                    break;
            }

            btnStart.Enabled = true;
            btnStop.Enabled = false;
            btnAddSlave.Enabled = true;
            btnRemoveSlave.Enabled = true;
            cbDevice.Enabled = true;
            cbBaudRate.Enabled = true;
            updateTime.Enabled = false;
            // Setting the flag lets ExchangeMessage leave its loop after the current pass; Join
            // blocks the UI until it does, which can take about 100 ms per slave.
            m_bExitFlag = true;
            MessageThread.Join();
            // One more pass on the UI thread shows the slave states after the network stop.
            UpdataSlaveNodesState();
        }

        /// <summary>
        /// Updates the port used at the next network build and shows the name on the root node and
        /// on both group boxes.
        /// </summary>
        private void cbDevice_SelectedIndexChanged(object sender, EventArgs e)
        {
            portName = cbDevice.Text;

            treeViewNetwork.Nodes[0].Text = portName;
            grpRead.Text = portName;
            grpWrite.Text = portName;
        }

        /// <summary>
        /// Drops the trailing "k" and parses the rest; "1000k" gives 1000.
        /// </summary>
        private void cbBaudRate_SelectedIndexChanged(object sender, EventArgs e)
        {
            baudRate = System.Convert.ToInt32(cbBaudRate.Text.Substring(0, cbBaudRate.Text.Length - 1));
        }

        private void OnEmcyEvent(uint hNode, byte NodeID, ushort errCode, byte errReg, IntPtr errManufacField, IntPtr pvArg)
        {
            //Emergency callback
            m_list.Items.Add(string.Format("Receive a emergency event from node {0:d}!", NodeID));
        }

        /// <summary>
        /// Called for entry 2001h sub 1 registered in Start; returns 0 after logging the index and
        /// sub-index in hex.
        /// </summary>
        private uint OnODDataChangeEvent(uint hNode, ushort Index, byte SubIndex, byte DataType, uint DataLen, IntPtr pData, IntPtr pvArg)
        {
            m_list.Items.Add(string.Format("The Data in [{0:X4}sub{1:X2}] is Changed", Index, SubIndex));
            return 0;
        }

        public void OnHearbeatErrorCallBack(uint hNode, byte NodeId, IntPtr pvArg)
        {
        }   

        /// <summary>
        /// Starts every node that reports bootup on the network, so a slave that reboots is started
        /// again without user action.
        /// </summary>
        public void OnBootupCallBack(uint hNode, byte NodeId, IntPtr pvArg)
        {
            acoStartRemoteNode(hNetwork, NodeId);
        }
        
        public void OnRecvPDOEvent(uint hNode, int rpdoIndex,
                                  uint cobId,
                                  byte bRTR,
                                  byte size,
                                  IntPtr pData,
                                  IntPtr pvArg)
        {
        }

        /// <summary>
        /// Completion of an asynchronous SDO read issued by btnReadValue_Click; a nonzero abortCode
        /// means the transfer failed and nothing is shown.
        /// </summary>
        private void OnReadSDOResult(uint hNode, byte NodeId, ushort wIndex, byte SubIndex, byte dataType, uint dataLen, IntPtr pData, uint abortCode, IntPtr pvArg)
        {
            if (abortCode != 0)
            {
                m_list.Items.Add("Read OD entry failed!");
                return;
            }

            string valueText = GetReturnValueString(pData, dataType);
            long value = 0;
            // Integer results show as hex, e.g. "255" gives "0xff" and sbyte "-1" gives
            // "0xffffffffffffffff". Text that long cannot parse, such as "1.5" or a UInt64 above
            // long.MaxValue, is shown as is. A null from an unknown type shows "0x0".
            txtValue.Text = valueText == null || long.TryParse(valueText, out value) ? "0x" +  Convert.ToString(value, 16) : valueText;
        }
       
        /// <summary>
        /// Body of the poll thread: for each slave it sends a node guard request, waits 100 ms for
        /// the reply and then reads the state the library holds. With no children under the root
        /// the inner loop does nothing and the flag is rechecked at once.
        /// </summary>
        private void ExchangeMessage()
        {
            while (!m_bExitFlag)
            {
                foreach (TreeNode tn in treeViewNetwork.Nodes[0].Nodes)
                {
                    acoReqNodeGuard(hNetwork, Convert.ToByte(tn.Name));
                    Thread.Sleep(100);
                    hRemoteNode = acoGetRemoteNode(hNetwork, Convert.ToByte(tn.Name));
                    nodeState = acoGetNodeState(hRemoteNode);
                    switch (nodeState)
                    {
                        case e_acoNodeState.ns_Operational:
                            tn.ImageIndex = 0;
                            tn.SelectedImageIndex = 0;
                            break;
                        case e_acoNodeState.ns_Pre_operational:
                            tn.ImageIndex = 1;
                            tn.SelectedImageIndex = 1;
                            break;
                        case e_acoNodeState.ns_Stopped:
                            tn.ImageIndex = 2;
                            tn.SelectedImageIndex = 2;
                            break;
                        case e_acoNodeState.ns_Unknown_state:
                            tn.ImageIndex = 3;
                            tn.SelectedImageIndex = 3;
                            break;
                    }

                }
            }
        }

        private void OnWriteSDOResult(uint hNode, byte NodeId, ushort wIndex, byte SubIndex, uint abortCode, IntPtr pvArg)
        {
        }
        /// <summary>
        /// Sets the exit flag, then releases in reverse order of creation: network stopped and
        /// freed, port closed, node freed. Any exception is discarded so the form still closes.
        /// </summary>
        private void masterNode_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (hNetwork > 0)
                {
                    m_bExitFlag = true;
                    acoStopNetwork(hNetwork);       //停止节点网络
                    acoFreeNetwork(hNetwork);       //释放网络
                    acoCloseCANPort(hMaster);       //关闭与硬件的连接
                    acoFreeNode(hMaster);       //释放当前节点
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Asks the slave dialog for an id and adds a child node only when the id parses as a byte.
        /// Nothing here rejects an id already in the tree.
        /// </summary>
        private void btnAddSlave_Click(object sender, EventArgs e)
        {
            SlaveFrom sf = new SlaveFrom(cbDevice.Text);
            if(sf.ShowDialog() == DialogResult.OK && byte.TryParse(sf.txtNodeId.Text, out _))
            {
                TreeNode tn = new TreeNode();
                MenuItem menuItemPreOperation;
                MenuItem menuItemOperation;
                MenuItem menuItemStop;
                ContextMenu operateModeMenu;

                // The trimmed id text becomes the node Name that every other method converts back
                // with Convert.ToByte.
                tn.Name = sf.txtNodeId.Text.Trim();

                operateModeMenu = new ContextMenu();
                menuItemPreOperation = new MenuItem("PreOperation", new EventHandler(menuPreOperation_Clicked));
                menuItemOperation = new MenuItem("Operation", new EventHandler(menuOperation_Clicked));
                menuItemStop = new MenuItem("Stop", new EventHandler(menuStop_Clicked));
                operateModeMenu.MenuItems.AddRange(new MenuItem[] { 
											menuItemPreOperation,
											menuItemOperation,
											menuItemStop});
                // The context menu carries the same id as its Name, so the state menu handlers
                // recover it through MenuItem.Parent.
                operateModeMenu.Name = tn.Name;
                tn.ContextMenu = operateModeMenu;
                tn.Text = sf.cbDevice.Text;
                tn.ImageIndex = 3;
                tn.SelectedImageIndex = 3;
                treeViewNetwork.Nodes[0].Nodes.Add(tn);
                treeViewNetwork.Nodes[0].ExpandAll();
            }
        }

        /// <summary>
        /// Sends the chosen slave to pre-operational through the network handle; the id comes from
        /// the owning context menu's Name.
        /// </summary>
        private void menuPreOperation_Clicked(object sender, EventArgs e)
        {
            acoNetworkSetState(hNetwork, Convert.ToByte(((MenuItem)sender).Parent.Name), e_acoNodeState.ns_Pre_operational);
        }

        private void menuOperation_Clicked(object sender, EventArgs e)
        {
            acoNetworkSetState(hNetwork, Convert.ToByte(((MenuItem)sender).Parent.Name), e_acoNodeState.ns_Operational);
        }

        private void menuStop_Clicked(object sender, EventArgs e)
        {
            acoStopRemoteNode(hNetwork, Convert.ToByte(((MenuItem)sender).Parent.Name));
        }

        /// <summary>
        /// Removes only a direct child of the root; the master node stays. Only the tree entry is
        /// removed here; the network's slave list is not changed.
        /// </summary>
        private void btnRemoveSlave_Click(object sender, EventArgs e)
        {
            if (treeViewNetwork.SelectedNode.Parent == treeViewNetwork.Nodes[0])
            {
                treeViewNetwork.SelectedNode.Remove();
                
            }


        }

        private void updateTime_Tick(object sender, EventArgs e)
        {
            UpdataSlaveNodesState();
        }
        /// <summary>
        /// One polling pass like ExchangeMessage but on the calling thread, blocking it about 100
        /// ms per slave.
        /// </summary>
        private void UpdataSlaveNodesState()
        {
            foreach (TreeNode tn in treeViewNetwork.Nodes[0].Nodes)
            {
                acoReqNodeGuard(hNetwork, Convert.ToByte(tn.Name));     //请求节点状态
                Thread.Sleep(100);
                hRemoteNode = acoGetRemoteNode(hNetwork, Convert.ToByte(tn.Name));
                nodeState = acoGetNodeState(hRemoteNode);
                switch (nodeState)
                {
                    case e_acoNodeState.ns_Operational:
                        tn.ImageIndex = 0;
                        tn.SelectedImageIndex = 0;
                        break;
                    case e_acoNodeState.ns_Pre_operational:
                        tn.ImageIndex = 1;
                        tn.SelectedImageIndex = 1;
                        break;
                    case e_acoNodeState.ns_Stopped:
                        tn.ImageIndex = 2;
                        tn.SelectedImageIndex = 2;
                        break;
                    case e_acoNodeState.ns_Unknown_state:
                        tn.ImageIndex = 3;
                        tn.SelectedImageIndex = 3;
                        break;
                }

            }

        }

        /// <summary>
        /// Reads one dictionary entry of the selected node into txtValue, locally or by SDO. The
        /// 8-byte buffer covers the widest type GetReturnValueString reads and is freed in finally
        /// on every path, including the early returns.
        /// </summary>
        private void btnReadValue_Click(object sender, EventArgs e)
        {
            IntPtr pValue = IntPtr.Zero;
            try
            {
                ushort index = 0;
                byte subIndex = 0;
                byte type = 0;
                uint dataLen = 0;
                uint hNode = 0;
                uint nRetVal = 0;
                txtValue.Text = "";

                // Index and sub-index are entered in hex, e.g. "2001" becomes 0x2001.
                index = Convert.ToUInt16(txtIndex.Text, 16);
                subIndex = Convert.ToByte(txtSubIndex.Text, 16);
            
                // For the master, type stays 0 and goes by ref to acoGetODentry; remote nodes take
                // the type from the read combo.
                if (treeViewNetwork.SelectedNode == treeViewNetwork.Nodes[0])
                {
                    hNode = hMaster;
                }
                else
                {
                    hNode = acoGetRemoteNode(hNetwork, Convert.ToByte(treeViewNetwork.SelectedNode.Name));
                    type = readdatetype;
                }
                // You must allocate the buffer space first.
                pValue = Marshal.AllocHGlobal(8);  // You don't konw how many bytes
                // you need to read.

                if (ckIsAsyncRead.Checked && (acoGetNodeRole(hNode) == e_nodeRole.RemoteNode))
                {
                    // Asynchronous path: the request goes out through the master handle, the
                    // result arrives in OnReadSDOResult, and the local buffer is not used.
                    acoReadSDO(hMaster, Convert.ToByte(treeViewNetwork.SelectedNode.Name), index, subIndex, readdatetype, ReadSDOResult, System.IntPtr.Zero);
                    return;
                }


                // Synchronous path: the library fills type, dataLen and the buffer from the node's
                // dictionary; a nonzero return is logged as failure.
                nRetVal = acoGetODentry(hNode, index, subIndex, ref type, ref dataLen, pValue);

                if (nRetVal != 0)
                {
                    m_list.Items.Add("Read OD entry failed!");
                    return;
                }
                string valueText = GetReturnValueString(pValue, type);
                long value = 0;
                txtValue.Text = valueText == null || long.TryParse(valueText, out value) ? "0x" + Convert.ToString(value, 16) : valueText;
            }
            catch (Exception) { m_list.Items.Add("Read OD entry failed!"); }
            finally { Marshal.FreeHGlobal(pValue); }
        }

        /// <summary>
        /// Turns the raw bytes at pdata into decimal text according to an acoapi type code, reading
        /// 1, 2, 4 or 8 bytes; BitConverter uses the machine's byte order. An unknown code returns
        /// null.
        /// </summary>
        private String GetReturnValueString(IntPtr pdata, byte datatype)
        {
            byte[] byteData;

            switch (datatype)
            {
                // The single byte is reinterpreted as signed, so 0xFF prints as "-1".
                case (byte)e_acoDataType.dt_OS8:
                    byteData = new byte[1];
                    Marshal.Copy(pdata, byteData, 0, 1);
                    return (((sbyte)byteData[0]).ToString());

                case (byte)e_acoDataType.dt_SInt16:
                    return (Marshal.ReadInt16(pdata).ToString());

                case (byte)e_acoDataType.dt_SInt32:
                    return (Marshal.ReadInt32(pdata).ToString());

                case (byte)e_acoDataType.dt_Unit8:
                    return (Marshal.ReadByte(pdata).ToString());

                case (byte)e_acoDataType.dt_Unit16:      
                    byteData = new byte[2];
                    Marshal.Copy(pdata, byteData, 0, 2);
                    return (BitConverter.ToUInt16(byteData, 0).ToString());

                case (byte)e_acoDataType.dt_Unit32:    
                    byteData = new byte[4];
                    Marshal.Copy(pdata, byteData, 0, 4);
                    return (BitConverter.ToUInt32(byteData, 0).ToString());
                
                case (byte)e_acoDataType.dt_Real32:
                    byteData = new byte[4];
                    Marshal.Copy(pdata, byteData, 0, 4);
                    return (BitConverter.ToSingle(byteData, 0).ToString());

                case (byte)e_acoDataType.dt_Unit64: 
                    byteData = new byte[8];
                    Marshal.Copy(pdata, byteData, 0, 8);
                    return (BitConverter.ToUInt64(byteData, 0).ToString());
                    
                case (byte)e_acoDataType.dt_SInt64:
                    byteData = new byte[8];
                    Marshal.Copy(pdata, byteData, 0, 8);
                    return (BitConverter.ToInt64(byteData, 0).ToString());

                case (byte)e_acoDataType.dt_Real64:
                    byteData = new byte[8];
                    Marshal.Copy(pdata, byteData, 0, 8);
                    return (BitConverter.ToDouble(byteData, 0).ToString());

                default:
                    return null;
            }
        }

        /// <summary>
        /// Parses text into the bytes of the given type, e.g. Unit16 "258" gives 02 01 on a
        /// little-endian machine. Bad or out-of-range text makes Convert throw, and an unknown type
        /// leaves the initial 8 zero bytes.
        /// </summary>
        private Byte[] GetWriteValue(string str , byte datatype)
        {
            Byte[] returnByte = new Byte[8];

            switch (datatype)
            {
                case (byte)e_acoDataType.dt_OS8:
                    // Widened to Int16, so OS8 and Unit8 both yield two bytes; the caller copies
                    // only the entry's own length.
                    returnByte = BitConverter.GetBytes((Int16)Convert.ToSByte(str));
                    break;

                case (byte)e_acoDataType.dt_SInt16:
                    returnByte = BitConverter.GetBytes(Convert.ToInt16(str));
                    break;

                case (byte)e_acoDataType.dt_SInt32:
                    returnByte = BitConverter.GetBytes(Convert.ToInt32(str));
                    break;

                case (byte)e_acoDataType.dt_SInt64:
                    returnByte = BitConverter.GetBytes(Convert.ToInt64(str));
                    break;

                case (byte)e_acoDataType.dt_Unit8:
                    returnByte = BitConverter.GetBytes((Int16)Convert.ToByte(str));
                    break;

                case (byte)e_acoDataType.dt_Unit16:
                    returnByte = BitConverter.GetBytes(Convert.ToUInt16(str));
                    break;

                case (byte)e_acoDataType.dt_Unit32:
                    returnByte = BitConverter.GetBytes(Convert.ToUInt32(str));
                    break;

                case (byte)e_acoDataType.dt_Unit64:
                    returnByte = BitConverter.GetBytes(Convert.ToUInt64(str));
                    break;

                case (byte)e_acoDataType.dt_Real32:
                    returnByte = BitConverter.GetBytes(Convert.ToSingle(str));
                    break;

                case (byte)e_acoDataType.dt_Real64:
                    returnByte = BitConverter.GetBytes(Convert.ToDouble(str));
                    break;

                default:
                    break;

            }
            return returnByte;
        }

        /// <summary>
        /// Writes text from the Write tab into the selected node's entry. The entry is read first
        /// so that dataLen gives the byte count to copy, then the value goes out by SDO or by a
        /// local set.
        /// </summary>
        private void btnWriteValue_Click(object sender, EventArgs e)
        {
            ushort index = 0;
            byte subIndex = 0;
            byte type = 0;
            uint dataLen = 0;
            uint hNode = 0;
            uint nRetVal = 0;
            byte[] data = null;
            IntPtr pValue = Marshal.AllocHGlobal(8);
          
            // Empty index, sub-index or value returns before any parsing.
            if (txtWriteValue.Text == "" || txtWriteIndex.Text == "" || txtWriteSubIndex.Text == "")
                return;
            try
            {
                if (treeViewNetwork.SelectedNode == treeViewNetwork.Nodes[0])
                {
                    hNode = hMaster;
                }
                else
                {
                    hNode = acoGetRemoteNode(hNetwork, Convert.ToByte(treeViewNetwork.SelectedNode.Name));
                }
                index = Convert.ToUInt16(txtWriteIndex.Text, 16);
                subIndex = Convert.ToByte(txtWriteSubIndex.Text, 16);
                type = writedatetype;
                // This read supplies dataLen, and may update type, before the value is converted.
                acoGetODentry(hNode, index, subIndex, ref type, ref dataLen, pValue);

                data = GetWriteValue(txtWriteValue.Text , type);
                if (data == null)
                    return;
                // Copies only dataLen bytes: a one-byte entry takes the low byte of the two-byte
                // Unit8 result. A dataLen longer than the array throws and is logged as a failure.
                Marshal.Copy(data, 0, pValue, (int)dataLen);            
            }
            catch
            {
                m_list.Items.Add("Write OD entry failed!");
                return;
            }

            // The asynchronous write applies only to remote-role nodes and sends writedatetype;
            // its completion goes to OnWriteSDOResult.
            if (ckIsAsyncWrite.Checked && (acoGetNodeRole(hNode) == e_nodeRole.RemoteNode))
            {
                acoWriteSDO(hMaster, Convert.ToByte(treeViewNetwork.SelectedNode.Name), index, subIndex, writedatetype, dataLen, pValue, WriteSDOResult, IntPtr.Zero);
                return;
            }
            else
            {
                // Synchronous path sets the entry with the type acoGetODentry left in type.
                nRetVal = acoSetODentry(hNode, index, subIndex, type, dataLen, pValue);
            }

            if (nRetVal != 0)
            {
                m_list.Items.Add("Write OD entry failed!");
            }
        }

        /// <summary>
        /// Sends one raw CAN frame through the master handle: identifier from hex text, length from
        /// the combo index, and each used data box parsed as a hex byte.
        /// </summary>
        private void btnSend_Click(object sender, EventArgs e)
        {
            int i = 0;
            byte length;
            uint cobId;
            byte[] data = new byte[8];
            uint hNode = hMaster;
            length = (byte)cmlength.SelectedIndex;
            IntPtr pValue = Marshal.AllocHGlobal(length);
            try
            {
                cobId = Convert.ToUInt32(txtCobID.Text, 16);
                TextBox[] tbArray = new TextBox[]{ txtdata0,txtdata1, txtdata2, txtdata3, txtdata4, txtdata5, txtdata6, txtdata7};
                string txtvalue = null;

                // Only the first length boxes are read, e.g. length 2 with "1F" and "A" sends
                // 0x1F, 0x0A; a bad box throws and shows the error box.
                for (i = 0; i < length; i++)
                {
                    txtvalue = tbArray[i].Text.Trim();
                    data[i] = Convert.ToByte(txtvalue, 16);
                }
                Marshal.Copy(data, 0, pValue, length);
                acoSendData(hNode, cobId, ckIsRTR.Checked, length, pValue);
            }
            catch
            {
                MessageBox.Show("Invalid input!", "Error");
            }
            finally
            {
                Marshal.FreeHGlobal(pValue);
            }
        }

        /// <summary>
        /// Stores the read type code chosen from the combo.
        /// </summary>
        private void cbDataType_SelectedIndexChanged(object sender, EventArgs e)
        {

            readdatetype = GetDataType((byte)cbDataType.SelectedIndex);

        }

        /// <summary>
        /// Shows the selected node's name on both groups; async and data-type controls appear only
        /// for slaves, since the asynchronous paths apply only to remote nodes.
        /// </summary>
        private void treeViewNetwork_AfterSelect(object sender, TreeViewEventArgs e)
        {
            grpRead.Text = treeViewNetwork.SelectedNode.Text;
            grpWrite.Text = treeViewNetwork.SelectedNode.Text;

            if (treeViewNetwork.SelectedNode == treeViewNetwork.Nodes[0])
            {
                ckIsAsyncRead.Visible = false;
                ckIsAsyncWrite.Visible = false;
                cbDataType.Visible = false;
                cbWriteDataType.Visible = false;
                lWriteDataType.Visible = false;
                lDataType.Visible = false;
            }
            else
            {
                ckIsAsyncRead.Visible = true;
                ckIsAsyncWrite.Visible = true;
                cbDataType.Visible = true;
                cbWriteDataType.Visible = true;
                lWriteDataType.Visible = true;
                lDataType.Visible = true;
            }
        }

        /// <summary>
        /// Stores the write type code chosen from the combo.
        /// </summary>
        private void cbWriteDataType_SelectedIndexChanged(object sender, EventArgs e)
        {

            writedatetype = GetDataType((byte)cbWriteDataType.SelectedIndex);
        }
        /// <summary>
        /// Maps a combo index to an acoapi type code in the same order as the items, e.g. 5
        /// ("ushort") gives dt_Unit16; any other index gives 0.
        /// </summary>
        private byte GetDataType(byte selectIndex)
         {

            byte type = 0;
            switch (selectIndex)
            {
                case 0:
                    type = (byte)e_acoDataType.dt_OS8;
                    break;
                case 1:
                    type = (byte)e_acoDataType.dt_SInt16;
                    break;
                case 2:
                    type = (byte)e_acoDataType.dt_SInt32;
                    break;
                case 3:
                    type = (byte)e_acoDataType.dt_SInt64;
                    break;
                case 4:
                    type = (byte)e_acoDataType.dt_Unit8;
                    break;
                case 5:
                    type = (byte)e_acoDataType.dt_Unit16;
                    break;
                case 6:
                    type = (byte)e_acoDataType.dt_Unit32;
                    break;
                case 7:
                    type = (byte)e_acoDataType.dt_Unit64;
                    break;
                case 8:
                    type = (byte)e_acoDataType.dt_Real32;
                    break;
                case 9:
                    type = (byte)e_acoDataType.dt_Real64;
                    break;
            }
             return type;

         }
        /// <summary>
        /// Picks a new EDS file; it is imported only when Start next has to rebuild the master,
        /// that is while hNetwork is 0.
        /// </summary>
        private void btnOpen_Click(object sender, EventArgs e)
        {
            openEDSFileDlg.Filter = "EDS File (*.EDS)|*.EDS";
            if(openEDSFileDlg.ShowDialog() == DialogResult.OK)
            {
                edsFileName = openEDSFileDlg.FileName;
                // Shows the text after the last backslash; without one, LastIndexOf returns -1 and
                // the whole path is shown.
                lbEdsFile.Text = edsFileName.Substring(edsFileName.LastIndexOf(@"\")+1);
            }
        }

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and lays out the controls. The stateImage keys 0 to 3 are the icons the state
        /// switches index, and the combo item lists fix the index meanings that Load and
        /// GetDataType rely on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(masterNode));
            this.btnStart = new System.Windows.Forms.Button();
            this.btnStop = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnOpen = new System.Windows.Forms.Button();
            this.masterState = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.lbEdsFile = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.cbBaudRate = new System.Windows.Forms.ComboBox();
            this.cbDevice = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.treeViewNetwork = new System.Windows.Forms.TreeView();
            this.controlTab = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.m_list = new System.Windows.Forms.ListBox();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.grpRead = new System.Windows.Forms.GroupBox();
            this.txtValue = new System.Windows.Forms.TextBox();
            this.cbDataType = new System.Windows.Forms.ComboBox();
            this.lDataType = new System.Windows.Forms.Label();
            this.ckIsAsyncRead = new System.Windows.Forms.CheckBox();
            this.txtSubIndex = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.txtIndex = new System.Windows.Forms.TextBox();
            this.label12 = new System.Windows.Forms.Label();
            this.btnReadValue = new System.Windows.Forms.Button();
            this.label7 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.grpWrite = new System.Windows.Forms.GroupBox();
            this.cbWriteDataType = new System.Windows.Forms.ComboBox();
            this.lWriteDataType = new System.Windows.Forms.Label();
            this.ckIsAsyncWrite = new System.Windows.Forms.CheckBox();
            this.txtWriteValue = new System.Windows.Forms.TextBox();
            this.txtWriteIndex = new System.Windows.Forms.TextBox();
            this.txtWriteSubIndex = new System.Windows.Forms.TextBox();
            this.label15 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.btnWriteValue = new System.Windows.Forms.Button();
            this.label17 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.label19 = new System.Windows.Forms.Label();
            this.tabPage4 = new System.Windows.Forms.TabPage();
            this.txtCobID = new System.Windows.Forms.TextBox();
            this.label20 = new System.Windows.Forms.Label();
            this.cmlength = new System.Windows.Forms.ComboBox();
            this.btnSend = new System.Windows.Forms.Button();
            this.txtdata7 = new System.Windows.Forms.TextBox();
            this.txtdata6 = new System.Windows.Forms.TextBox();
            this.txtdata5 = new System.Windows.Forms.TextBox();
            this.txtdata4 = new System.Windows.Forms.TextBox();
            this.txtdata3 = new System.Windows.Forms.TextBox();
            this.txtdata2 = new System.Windows.Forms.TextBox();
            this.txtdata1 = new System.Windows.Forms.TextBox();
            this.txtdata0 = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.ckIsRTR = new System.Windows.Forms.CheckBox();
            this.label9 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.btnAddSlave = new System.Windows.Forms.Button();
            this.btnRemoveSlave = new System.Windows.Forms.Button();
            this.updateTime = new System.Windows.Forms.Timer(this.components);
            this.openEDSFileDlg = new System.Windows.Forms.OpenFileDialog();
            this.stateImage = new System.Windows.Forms.ImageList(this.components);
            this.groupBox1.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.controlTab.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.grpRead.SuspendLayout();
            this.tabPage3.SuspendLayout();
            this.grpWrite.SuspendLayout();
            this.tabPage4.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnStart
            // 
            this.btnStart.Location = new System.Drawing.Point(245, 12);
            this.btnStart.Name = "btnStart";
            this.btnStart.Size = new System.Drawing.Size(85, 20);
            this.btnStart.TabIndex = 7;
            this.btnStart.Text = "Start";
            this.btnStart.UseVisualStyleBackColor = true;
            this.btnStart.Click += new System.EventHandler(this.btnStart_Click);
            // 
            // btnStop
            // 
            this.btnStop.Enabled = false;
            this.btnStop.Location = new System.Drawing.Point(245, 36);
            this.btnStop.Name = "btnStop";
            this.btnStop.Size = new System.Drawing.Size(85, 22);
            this.btnStop.TabIndex = 8;
            this.btnStop.Text = "Stop";
            this.btnStop.UseVisualStyleBackColor = true;
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnOpen);
            this.groupBox1.Controls.Add(this.masterState);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.lbEdsFile);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Controls.Add(this.cbBaudRate);
            this.groupBox1.Controls.Add(this.cbDevice);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new System.Drawing.Point(6, 6);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(223, 135);
            this.groupBox1.TabIndex = 16;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Master Node";
            // 
            // btnOpen
            // 
            this.btnOpen.Location = new System.Drawing.Point(175, 83);
            this.btnOpen.Name = "btnOpen";
            this.btnOpen.Size = new System.Drawing.Size(46, 21);
            this.btnOpen.TabIndex = 23;
            this.btnOpen.Text = "Open";
            this.btnOpen.UseVisualStyleBackColor = true;
            this.btnOpen.Click += new System.EventHandler(this.btnOpen_Click);
            // 
            // masterState
            // 
            this.masterState.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.masterState.Location = new System.Drawing.Point(59, 109);
            this.masterState.Name = "masterState";
            this.masterState.Size = new System.Drawing.Size(161, 20);
            this.masterState.TabIndex = 21;
            this.masterState.Text = "unknown";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(3, 111);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(41, 12);
            this.label4.TabIndex = 22;
            this.label4.Text = "State:";
            // 
            // label5
            // 
            this.label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.label5.Location = new System.Drawing.Point(59, 61);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(161, 20);
            this.label5.TabIndex = 21;
            this.label5.Text = "1";
            // 
            // lbEdsFile
            // 
            this.lbEdsFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbEdsFile.Location = new System.Drawing.Point(59, 85);
            this.lbEdsFile.Name = "lbEdsFile";
            this.lbEdsFile.Size = new System.Drawing.Size(112, 20);
            this.lbEdsFile.TabIndex = 20;
            this.lbEdsFile.Text = "MasterDict-1-OK.EDS";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(3, 88);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(59, 12);
            this.label6.TabIndex = 19;
            this.label6.Text = "EDS File:";
            // 
            // cbBaudRate
            // 
            this.cbBaudRate.FormattingEnabled = true;
            this.cbBaudRate.Items.AddRange(new object[] {
            "10k",
            "20k",
            "50k",
            "100k",
            "125k",
            "250k",
            "500k",
            "800k",
            "1000k"});
            this.cbBaudRate.Location = new System.Drawing.Point(59, 38);
            this.cbBaudRate.Name = "cbBaudRate";
            this.cbBaudRate.Size = new System.Drawing.Size(161, 20);
            this.cbBaudRate.TabIndex = 18;
            this.cbBaudRate.SelectedIndexChanged += new System.EventHandler(this.cbBaudRate_SelectedIndexChanged);
            // 
            // cbDevice
            // 
            this.cbDevice.FormattingEnabled = true;
            this.cbDevice.Items.AddRange(new object[] {
            "CAN1",
            "CAN2"});
            this.cbDevice.Location = new System.Drawing.Point(59, 15);
            this.cbDevice.Name = "cbDevice";
            this.cbDevice.Size = new System.Drawing.Size(160, 20);
            this.cbDevice.TabIndex = 17;
            this.cbDevice.SelectedIndexChanged += new System.EventHandler(this.cbDevice_SelectedIndexChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(3, 41);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(59, 12);
            this.label3.TabIndex = 16;
            this.label3.Text = "Baudrate:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 64);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(53, 12);
            this.label2.TabIndex = 15;
            this.label2.Text = "Node ID:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 19);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(47, 12);
            this.label1.TabIndex = 14;
            this.label1.Text = "Device:";
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.splitContainer1.Location = new System.Drawing.Point(0, 150);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Panel1.Controls.Add(this.treeViewNetwork);
            this.splitContainer1.Panel2.Controls.Add(this.controlTab);
            this.splitContainer1.Size = new System.Drawing.Size(359, 142);
            this.splitContainer1.SplitterDistance = 112;
            this.splitContainer1.TabIndex = 17;
            // 
            // treeViewNetwork
            // 
            this.treeViewNetwork.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeViewNetwork.Location = new System.Drawing.Point(0, 0);
            this.treeViewNetwork.Name = "treeViewNetwork";
            this.treeViewNetwork.Size = new System.Drawing.Size(112, 142);
            this.treeViewNetwork.TabIndex = 0;
            this.treeViewNetwork.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeViewNetwork_AfterSelect);
            // 
            // controlTab
            // 
            this.controlTab.Controls.Add(this.tabPage1);
            this.controlTab.Controls.Add(this.tabPage2);
            this.controlTab.Controls.Add(this.tabPage3);
            this.controlTab.Controls.Add(this.tabPage4);
            this.controlTab.Dock = System.Windows.Forms.DockStyle.Fill;
            this.controlTab.Location = new System.Drawing.Point(0, 0);
            this.controlTab.Name = "controlTab";
            this.controlTab.SelectedIndex = 0;
            this.controlTab.Size = new System.Drawing.Size(243, 142);
            this.controlTab.TabIndex = 0;
            this.controlTab.SelectedIndexChanged += new System.EventHandler(this.cbDataType_SelectedIndexChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.m_list);
            this.tabPage1.Location = new System.Drawing.Point(4, 21);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(235, 117);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Monitor";
            this.tabPage1.UseVisualStyleBackColor = true;
            // 
            // m_list
            // 
            this.m_list.Dock = System.Windows.Forms.DockStyle.Fill;
            this.m_list.FormattingEnabled = true;
            this.m_list.ItemHeight = 12;
            this.m_list.Location = new System.Drawing.Point(3, 3);
            this.m_list.Name = "m_list";
            this.m_list.Size = new System.Drawing.Size(229, 100);
            this.m_list.TabIndex = 0;
            // 
            // tabPage2
            // 
            this.tabPage2.Controls.Add(this.grpRead);
            this.tabPage2.Location = new System.Drawing.Point(4, 21);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(235, 117);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Read";
            this.tabPage2.UseVisualStyleBackColor = true;
            // 
            // grpRead
            // 
            this.grpRead.Controls.Add(this.txtValue);
            this.grpRead.Controls.Add(this.cbDataType);
            this.grpRead.Controls.Add(this.lDataType);
            this.grpRead.Controls.Add(this.ckIsAsyncRead);
            this.grpRead.Controls.Add(this.txtSubIndex);
            this.grpRead.Controls.Add(this.label13);
            this.grpRead.Controls.Add(this.txtIndex);
            this.grpRead.Controls.Add(this.label12);
            this.grpRead.Controls.Add(this.btnReadValue);
            this.grpRead.Controls.Add(this.label7);
            this.grpRead.Controls.Add(this.label11);
            this.grpRead.Controls.Add(this.label14);
            this.grpRead.Location = new System.Drawing.Point(6, 6);
            this.grpRead.Name = "grpRead";
            this.grpRead.Size = new System.Drawing.Size(228, 98);
            this.grpRead.TabIndex = 30;
            this.grpRead.TabStop = false;
            this.grpRead.Text = "CAN1";
            // 
            // txtValue
            // 
            this.txtValue.Enabled = false;
            this.txtValue.Location = new System.Drawing.Point(37, 44);
            this.txtValue.Name = "txtValue";
            this.txtValue.Size = new System.Drawing.Size(121, 21);
            this.txtValue.TabIndex = 33;
            this.txtValue.Text = "0";
            // 
            // cbDataType
            // 
            this.cbDataType.FormattingEnabled = true;
            this.cbDataType.Items.AddRange(new object[] {
            "sbyte",
            "short",
            "int",
            "int64",
            "byte",
            "ushort",
            "uint",
            "uint64",
            "single",
            "double"});
            this.cbDataType.Location = new System.Drawing.Point(162, 70);
            this.cbDataType.Name = "cbDataType";
            this.cbDataType.Size = new System.Drawing.Size(61, 20);
            this.cbDataType.TabIndex = 41;
            this.cbDataType.Visible = false;
            this.cbDataType.SelectedIndexChanged += new System.EventHandler(this.cbDataType_SelectedIndexChanged);
            // 
            // lDataType
            // 
            this.lDataType.AutoSize = true;
            this.lDataType.Location = new System.Drawing.Point(110, 74);
            this.lDataType.Name = "lDataType";
            this.lDataType.Size = new System.Drawing.Size(53, 12);
            this.lDataType.TabIndex = 40;
            this.lDataType.Text = "DataType";
            this.lDataType.Visible = false;
            // 
            // ckIsAsyncRead
            // 
            this.ckIsAsyncRead.AutoSize = true;
            this.ckIsAsyncRead.Location = new System.Drawing.Point(6, 72);
            this.ckIsAsyncRead.Name = "ckIsAsyncRead";
            this.ckIsAsyncRead.Size = new System.Drawing.Size(54, 16);
            this.ckIsAsyncRead.TabIndex = 39;
            this.ckIsAsyncRead.Text = "async";
            this.ckIsAsyncRead.UseVisualStyleBackColor = true;
            this.ckIsAsyncRead.Visible = false;
            // 
            // txtSubIndex
            // 
            this.txtSubIndex.Location = new System.Drawing.Point(162, 19);
            this.txtSubIndex.Name = "txtSubIndex";
            this.txtSubIndex.Size = new System.Drawing.Size(45, 21);
            this.txtSubIndex.TabIndex = 32;
            this.txtSubIndex.Text = "1";
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(208, 22);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(14, 16);
            this.label13.TabIndex = 34;
            this.label13.Text = "H";
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(37, 18);
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.Size = new System.Drawing.Size(56, 21);
            this.txtIndex.TabIndex = 31;
            this.txtIndex.Text = "2001";
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(93, 21);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(16, 19);
            this.label12.TabIndex = 35;
            this.label12.Text = "H";
            // 
            // btnReadValue
            // 
            this.btnReadValue.Location = new System.Drawing.Point(162, 43);
            this.btnReadValue.Name = "btnReadValue";
            this.btnReadValue.Size = new System.Drawing.Size(58, 22);
            this.btnReadValue.TabIndex = 30;
            this.btnReadValue.Text = "Read";
            this.btnReadValue.Click += new System.EventHandler(this.btnReadValue_Click);
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(1, 47);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(39, 17);
            this.label7.TabIndex = 36;
            this.label7.Text = "Value";
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(110, 21);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(53, 18);
            this.label11.TabIndex = 37;
            this.label11.Text = "SubIndex";
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(1, 21);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(40, 18);
            this.label14.TabIndex = 38;
            this.label14.Text = "Index";
            // 
            // tabPage3
            // 
            this.tabPage3.Controls.Add(this.grpWrite);
            this.tabPage3.Location = new System.Drawing.Point(4, 21);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(235, 117);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "Write";
            this.tabPage3.UseVisualStyleBackColor = true;
            // 
            // grpWrite
            // 
            this.grpWrite.Controls.Add(this.cbWriteDataType);
            this.grpWrite.Controls.Add(this.lWriteDataType);
            this.grpWrite.Controls.Add(this.ckIsAsyncWrite);
            this.grpWrite.Controls.Add(this.txtWriteValue);
            this.grpWrite.Controls.Add(this.txtWriteIndex);
            this.grpWrite.Controls.Add(this.txtWriteSubIndex);
            this.grpWrite.Controls.Add(this.label15);
            this.grpWrite.Controls.Add(this.label16);
            this.grpWrite.Controls.Add(this.btnWriteValue);
            this.grpWrite.Controls.Add(this.label17);
            this.grpWrite.Controls.Add(this.label18);
            this.grpWrite.Controls.Add(this.label19);
            this.grpWrite.Location = new System.Drawing.Point(3, 12);
            this.grpWrite.Name = "grpWrite";
            this.grpWrite.Size = new System.Drawing.Size(239, 93);
            this.grpWrite.TabIndex = 34;
            this.grpWrite.TabStop = false;
            this.grpWrite.Text = "CAN1";
            // 
            // cbWriteDataType
            // 
            this.cbWriteDataType.FormattingEnabled = true;
            this.cbWriteDataType.Items.AddRange(new object[] {
            "sbyte",
            "short",
            "int",
            "int64",
            "byte",
            "ushort",
            "uint",
            "uint64",
            "single",
            "double"});
            this.cbWriteDataType.Location = new System.Drawing.Point(164, 37);
            this.cbWriteDataType.Name = "cbWriteDataType";
            this.cbWriteDataType.Size = new System.Drawing.Size(57, 20);
            this.cbWriteDataType.TabIndex = 46;
            this.cbWriteDataType.Visible = false;
            this.cbWriteDataType.SelectedIndexChanged += new System.EventHandler(this.cbWriteDataType_SelectedIndexChanged);
            // 
            // lWriteDataType
            // 
            this.lWriteDataType.AutoSize = true;
            this.lWriteDataType.Location = new System.Drawing.Point(110, 41);
            this.lWriteDataType.Name = "lWriteDataType";
            this.lWriteDataType.Size = new System.Drawing.Size(53, 12);
            this.lWriteDataType.TabIndex = 45;
            this.lWriteDataType.Text = "DataType";
            this.lWriteDataType.Visible = false;
            // 
            // ckIsAsyncWrite
            // 
            this.ckIsAsyncWrite.AutoSize = true;
            this.ckIsAsyncWrite.Location = new System.Drawing.Point(112, 63);
            this.ckIsAsyncWrite.Name = "ckIsAsyncWrite";
            this.ckIsAsyncWrite.Size = new System.Drawing.Size(54, 16);
            this.ckIsAsyncWrite.TabIndex = 44;
            this.ckIsAsyncWrite.Text = "async";
            this.ckIsAsyncWrite.UseVisualStyleBackColor = true;
            this.ckIsAsyncWrite.Visible = false;
            // 
            // txtWriteValue
            // 
            this.txtWriteValue.Location = new System.Drawing.Point(38, 37);
            this.txtWriteValue.Name = "txtWriteValue";
            this.txtWriteValue.Size = new System.Drawing.Size(56, 21);
            this.txtWriteValue.TabIndex = 39;
            this.txtWriteValue.Text = "1";
            // 
            // txtWriteIndex
            // 
            this.txtWriteIndex.Location = new System.Drawing.Point(38, 14);
            this.txtWriteIndex.Name = "txtWriteIndex";
            this.txtWriteIndex.Size = new System.Drawing.Size(56, 21);
            this.txtWriteIndex.TabIndex = 35;
            this.txtWriteIndex.Text = "2001";
            // 
            // txtWriteSubIndex
            // 
            this.txtWriteSubIndex.Location = new System.Drawing.Point(164, 14);
            this.txtWriteSubIndex.Name = "txtWriteSubIndex";
            this.txtWriteSubIndex.Size = new System.Drawing.Size(45, 21);
            this.txtWriteSubIndex.TabIndex = 36;
            this.txtWriteSubIndex.Text = "1";
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(209, 18);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(18, 17);
            this.label15.TabIndex = 37;
            this.label15.Text = "H";
            // 
            // label16
            // 
            this.label16.Location = new System.Drawing.Point(95, 18);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(16, 17);
            this.label16.TabIndex = 38;
            this.label16.Text = "H";
            // 
            // btnWriteValue
            // 
            this.btnWriteValue.Location = new System.Drawing.Point(6, 63);
            this.btnWriteValue.Name = "btnWriteValue";
            this.btnWriteValue.Size = new System.Drawing.Size(58, 21);
            this.btnWriteValue.TabIndex = 34;
            this.btnWriteValue.Text = "Write";
            this.btnWriteValue.Click += new System.EventHandler(this.btnWriteValue_Click);
            // 
            // label17
            // 
            this.label17.Location = new System.Drawing.Point(2, 39);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(46, 17);
            this.label17.TabIndex = 40;
            this.label17.Text = "Value";
            // 
            // label18
            // 
            this.label18.Location = new System.Drawing.Point(110, 17);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(63, 21);
            this.label18.TabIndex = 41;
            this.label18.Text = "SubIndex";
            // 
            // label19
            // 
            this.label19.Location = new System.Drawing.Point(2, 17);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(54, 18);
            this.label19.TabIndex = 42;
            this.label19.Text = "Index";
            // 
            // tabPage4
            // 
            this.tabPage4.Controls.Add(this.txtCobID);
            this.tabPage4.Controls.Add(this.label20);
            this.tabPage4.Controls.Add(this.cmlength);
            this.tabPage4.Controls.Add(this.btnSend);
            this.tabPage4.Controls.Add(this.txtdata7);
            this.tabPage4.Controls.Add(this.txtdata6);
            this.tabPage4.Controls.Add(this.txtdata5);
            this.tabPage4.Controls.Add(this.txtdata4);
            this.tabPage4.Controls.Add(this.txtdata3);
            this.tabPage4.Controls.Add(this.txtdata2);
            this.tabPage4.Controls.Add(this.txtdata1);
            this.tabPage4.Controls.Add(this.txtdata0);
            this.tabPage4.Controls.Add(this.label8);
            this.tabPage4.Controls.Add(this.ckIsRTR);
            this.tabPage4.Controls.Add(this.label9);
            this.tabPage4.Controls.Add(this.label10);
            this.tabPage4.Location = new System.Drawing.Point(4, 21);
            this.tabPage4.Name = "tabPage4";
            this.tabPage4.Size = new System.Drawing.Size(235, 117);
            this.tabPage4.TabIndex = 3;
            this.tabPage4.Text = "Send";
            this.tabPage4.UseVisualStyleBackColor = true;
            // 
            // txtCobID
            // 
            this.txtCobID.Location = new System.Drawing.Point(45, 10);
            this.txtCobID.Name = "txtCobID";
            this.txtCobID.Size = new System.Drawing.Size(28, 21);
            this.txtCobID.TabIndex = 37;
            this.txtCobID.Text = "1";
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(71, 14);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(11, 12);
            this.label20.TabIndex = 41;
            this.label20.Text = "H";
            // 
            // cmlength
            // 
            this.cmlength.Items.AddRange(new object[] {
            "0",
            "1",
            "2",
            "3",
            "4",
            "5",
            "6",
            "7",
            "8"});
            this.cmlength.Location = new System.Drawing.Point(122, 11);
            this.cmlength.Name = "cmlength";
            this.cmlength.Size = new System.Drawing.Size(41, 20);
            this.cmlength.TabIndex = 36;
            // 
            // btnSend
            // 
            this.btnSend.Location = new System.Drawing.Point(156, 71);
            this.btnSend.Name = "btnSend";
            this.btnSend.Size = new System.Drawing.Size(44, 21);
            this.btnSend.TabIndex = 35;
            this.btnSend.Text = "Send";
            this.btnSend.Click += new System.EventHandler(this.btnSend_Click);
            // 
            // txtdata7
            // 
            this.txtdata7.Location = new System.Drawing.Point(180, 47);
            this.txtdata7.Name = "txtdata7";
            this.txtdata7.Size = new System.Drawing.Size(20, 21);
            this.txtdata7.TabIndex = 34;
            this.txtdata7.Text = "0";
            // 
            // txtdata6
            // 
            this.txtdata6.Location = new System.Drawing.Point(155, 47);
            this.txtdata6.Name = "txtdata6";
            this.txtdata6.Size = new System.Drawing.Size(20, 21);
            this.txtdata6.TabIndex = 33;
            this.txtdata6.Text = "0";
            // 
            // txtdata5
            // 
            this.txtdata5.Location = new System.Drawing.Point(130, 47);
            this.txtdata5.Name = "txtdata5";
            this.txtdata5.Size = new System.Drawing.Size(20, 21);
            this.txtdata5.TabIndex = 32;
            this.txtdata5.Text = "0";
            // 
            // txtdata4
            // 
            this.txtdata4.Location = new System.Drawing.Point(106, 47);
            this.txtdata4.Name = "txtdata4";
            this.txtdata4.Size = new System.Drawing.Size(20, 21);
            this.txtdata4.TabIndex = 31;
            this.txtdata4.Text = "0";
            // 
            // txtdata3
            // 
            this.txtdata3.Location = new System.Drawing.Point(81, 47);
            this.txtdata3.Name = "txtdata3";
            this.txtdata3.Size = new System.Drawing.Size(20, 21);
            this.txtdata3.TabIndex = 30;
            this.txtdata3.Text = "0";
            // 
            // txtdata2
            // 
            this.txtdata2.Location = new System.Drawing.Point(56, 47);
            this.txtdata2.Name = "txtdata2";
            this.txtdata2.Size = new System.Drawing.Size(20, 21);
            this.txtdata2.TabIndex = 29;
            this.txtdata2.Text = "0";
            // 
            // txtdata1
            // 
            this.txtdata1.Location = new System.Drawing.Point(31, 47);
            this.txtdata1.Name = "txtdata1";
            this.txtdata1.Size = new System.Drawing.Size(20, 21);
            this.txtdata1.TabIndex = 28;
            this.txtdata1.Text = "0";
            // 
            // txtdata0
            // 
            this.txtdata0.Location = new System.Drawing.Point(7, 47);
            this.txtdata0.Name = "txtdata0";
            this.txtdata0.Size = new System.Drawing.Size(20, 21);
            this.txtdata0.TabIndex = 27;
            this.txtdata0.Text = "0";
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(3, 32);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(70, 12);
            this.label8.TabIndex = 38;
            this.label8.Text = "Data(Hex)";
            // 
            // ckIsRTR
            // 
            this.ckIsRTR.Location = new System.Drawing.Point(169, 13);
            this.ckIsRTR.Name = "ckIsRTR";
            this.ckIsRTR.Size = new System.Drawing.Size(64, 18);
            this.ckIsRTR.TabIndex = 26;
            this.ckIsRTR.Text = "RTR";
            // 
            // label9
            // 
            this.label9.Location = new System.Drawing.Point(83, 14);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(52, 16);
            this.label9.TabIndex = 39;
            this.label9.Text = "Length";
            // 
            // label10
            // 
            this.label10.Location = new System.Drawing.Point(4, 14);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(60, 17);
            this.label10.TabIndex = 40;
            this.label10.Text = "Cob ID";
            // 
            // btnAddSlave
            // 
            this.btnAddSlave.Location = new System.Drawing.Point(245, 69);
            this.btnAddSlave.Name = "btnAddSlave";
            this.btnAddSlave.Size = new System.Drawing.Size(85, 25);
            this.btnAddSlave.TabIndex = 19;
            this.btnAddSlave.TabStop = false;
            this.btnAddSlave.Text = "Add Slave";
            this.btnAddSlave.UseVisualStyleBackColor = true;
            this.btnAddSlave.Click += new System.EventHandler(this.btnAddSlave_Click);
            // 
            // btnRemoveSlave
            // 
            this.btnRemoveSlave.Location = new System.Drawing.Point(245, 97);
            this.btnRemoveSlave.Name = "btnRemoveSlave";
            this.btnRemoveSlave.Size = new System.Drawing.Size(85, 26);
            this.btnRemoveSlave.TabIndex = 20;
            this.btnRemoveSlave.Text = "Remove Slave";
            this.btnRemoveSlave.UseVisualStyleBackColor = true;
            this.btnRemoveSlave.Click += new System.EventHandler(this.btnRemoveSlave_Click);
            // 
            // updateTime
            // 
            this.updateTime.Interval = 200;
            this.updateTime.Tick += new System.EventHandler(this.updateTime_Tick);
            // 
            // openEDSFileDlg
            // 
            this.openEDSFileDlg.FileName = "openFileDialog1";
            // 
            // stateImage
            // 
            this.stateImage.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("stateImage.ImageStream")));
            this.stateImage.TransparentColor = System.Drawing.Color.Transparent;
            this.stateImage.Images.SetKeyName(0, "LedOn.ico");
            this.stateImage.Images.SetKeyName(1, "LedOff.ico");
            this.stateImage.Images.SetKeyName(2, "busy.ico");
            this.stateImage.Images.SetKeyName(3, "1-0017-16.ico");
            // 
            // masterNode
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(359, 292);
            this.Controls.Add(this.btnRemoveSlave);
            this.Controls.Add(this.btnAddSlave);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.btnStop);
            this.Controls.Add(this.btnStart);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "masterNode";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Master Node";
            this.Load += new System.EventHandler(this.masterNode_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.masterNode_FormClosing);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.controlTab.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.grpRead.ResumeLayout(false);
            this.grpRead.PerformLayout();
            this.tabPage3.ResumeLayout(false);
            this.grpWrite.ResumeLayout(false);
            this.grpWrite.PerformLayout();
            this.tabPage4.ResumeLayout(false);
            this.tabPage4.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.Button btnStart;
        private System.Windows.Forms.Button btnStop;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lbEdsFile;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.ComboBox cbBaudRate;
        public System.Windows.Forms.ComboBox cbDevice;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TreeView treeViewNetwork;
        private System.Windows.Forms.TabControl controlTab;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.TabPage tabPage3;
        private System.Windows.Forms.TabPage tabPage4;
        private System.Windows.Forms.Button btnAddSlave;
        private System.Windows.Forms.TextBox txtCobID;
        private System.Windows.Forms.ComboBox cmlength;
        private System.Windows.Forms.Button btnSend;
        private System.Windows.Forms.TextBox txtdata7;
        private System.Windows.Forms.TextBox txtdata6;
        private System.Windows.Forms.TextBox txtdata5;
        private System.Windows.Forms.TextBox txtdata4;
        private System.Windows.Forms.TextBox txtdata3;
        private System.Windows.Forms.TextBox txtdata2;
        private System.Windows.Forms.TextBox txtdata1;
        private System.Windows.Forms.TextBox txtdata0;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.CheckBox ckIsRTR;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Button btnRemoveSlave;
        private System.Windows.Forms.Timer updateTime;
        private System.Windows.Forms.Label masterState;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ListBox m_list;
        private System.Windows.Forms.GroupBox grpRead;
        private System.Windows.Forms.TextBox txtSubIndex;
        private System.Windows.Forms.TextBox txtValue;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.TextBox txtIndex;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Button btnReadValue;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.GroupBox grpWrite;
        private System.Windows.Forms.TextBox txtWriteValue;
        private System.Windows.Forms.TextBox txtWriteIndex;
        private System.Windows.Forms.TextBox txtWriteSubIndex;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Button btnWriteValue;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.CheckBox ckIsAsyncRead;
        private System.Windows.Forms.CheckBox ckIsAsyncWrite;
        private System.Windows.Forms.Label lDataType;
        private System.Windows.Forms.ComboBox cbDataType;
        private System.Windows.Forms.ComboBox cbWriteDataType;
        private System.Windows.Forms.Label lWriteDataType;
        private System.Windows.Forms.Button btnOpen;
        private System.Windows.Forms.OpenFileDialog openEDSFileDlg;
        private System.Windows.Forms.ImageList stateImage;
        private System.Windows.Forms.Label label20;
    }
}
