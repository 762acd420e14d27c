using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// The utility's main window: the configuration tree of the networks on the left, the view of
    /// the selected node on the right, the information list below. CanPortManger and
    /// CANopenNetWorkManger reach its controls and handlers through CanPortManger.mainForm.
    /// </summary>
    public partial class MainForm : Form
    {
        public CanPortManger portManager;
        public CANopenNetWorkManger netWorkManager;

        /// <summary>
        /// Cleared by the port view when a typed node ID was refused; the in-use check of a new ID
        /// runs only while it is true.
        /// </summary>
        public bool checkNodeID = true;

        const string ProjectFilter = "Project files (*.xml)|*.xml|All files (*.*)|*.*";

        /// <summary>
        /// The project file last opened or saved; the save dialog starts with it.
        /// </summary>
        private string projectFileName = "";

        static MainForm()
        {
            Objdict.init_DataType_Hashtable();
            Objdict.init_DataType_Lenth_Hashtable();
            Objdict.init_ErrorCode_Hashtable();
        }

        public MainForm()
        {
            InitializeComponent();
            // Blank placeholders for the tree's image indexes 0-8.
            for (int i = 0; i < 9; i++)
            {
                imageList1.Images.Add(new Bitmap(16, 16));
            }
            portManager = new CanPortManger();
            portManager.mainForm = this;
            netWorkManager = new CANopenNetWorkManger(portManager);
        }

        /// <summary>
        /// Runs m on the window's thread; the native stack calls back on its own thread.
        /// </summary>
        public void UIInvoke(MethodInvoker m)
        {
            if (InvokeRequired)
            {
                BeginInvoke(m);
            }
            else
            {
                m();
            }
        }

        /// <summary>
        /// Creates a network of the given kind (see CANopenNetWorkManger.CreateNetwork); a name
        /// already used is refused with a line in txtInfor and null.
        /// </summary>
        public CANopenNetwork NewNetwork(int createType, NewNetWorkInfo info)
        {
            if (netWorkManager.m_CANopenNetworks.Contains(info.m_netWorkName))
            {
                txtInfor.Items.Add("Error: The network name " + info.m_netWorkName + " is used!");
                return null;
            }
            CANopenNetwork network = netWorkManager.CreateNetwork(createType, info);
            network.m_MasterNode.Parent.Expand();
            Objdict.dirty = true;
            return network;
        }

        /// <summary>
        /// Makes node the current node of the port manager and shows its view.
        /// </summary>
        public void ShowNode(CanTreeNode node)
        {
            portManager.CurrentTreeNode = node;
            portManager.current_CanPort = node.canPort;
            Objdict.nodeViewChange = true;
            try
            {
                portManager.ShowNodeView();
            }
            finally
            {
                Objdict.nodeViewChange = false;
            }
        }

        /// <summary>
        /// Replaces the networks with those of the project file. A file that cannot be read is
        /// told in txtInfor and leaves no network; the result is false then.
        /// </summary>
        public bool OpenProject(string fileName)
        {
            CloseProject();
            if (!netWorkManager.CreateNetWorks(fileName))
            {
                CloseProject();
                txtInfor.Items.Add("Error: The project file " + fileName + " cannot be read!");
                return false;
            }
            foreach (TreeNode node in treeViewConfiguretion.Nodes)
            {
                node.Expand();
            }
            projectFileName = fileName;
            return true;
        }

        /// <summary>
        /// Writes every network to the project file and clears Objdict.dirty; false, with a line
        /// in txtInfor, when the file cannot be written.
        /// </summary>
        public bool SaveProject(string fileName)
        {
            if (!netWorkManager.SaveNetWorks(fileName))
            {
                txtInfor.Items.Add("Error: The project file " + fileName + " cannot be written!");
                return false;
            }
            projectFileName = fileName;
            Objdict.dirty = false;
            return true;
        }

        // Leaves no network in the manager, the tree or the view, as at the start.
        private void CloseProject()
        {
            netWorkManager.m_CANopenNetworks.Clear();
            netWorkManager.m_CurrentNetWork = null;
            treeViewConfiguretion.Nodes.Clear();
            portManager.CurrentTreeNode = null;
            CANopen_pic.BringToFront();
            Objdict.dirty = false;
        }

        /// <summary>
        /// While Objdict.dirty, asks whether to save first: Yes saves, No goes on, Cancel (or a
        /// save not done) stays; the result tells whether to go on.
        /// </summary>
        public bool AskSave()
        {
            if (!Objdict.dirty)
            {
                return true;
            }
            DialogResult result = MessageBox.Show("The project has been changed. Save it?", "Advantech CANopen Utility", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            return result == DialogResult.No || (result == DialogResult.Yes && Save());
        }

        private bool Save()
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = ProjectFilter;
            dlg.FileName = projectFileName;
            if (dlg.ShowDialog() != DialogResult.OK)
            {
                return false;
            }
            if (!SaveProject(dlg.FileName))
            {
                MessageBox.Show("The project file " + dlg.FileName + " cannot be written!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            return true;
        }

        private void menuOpen_Click(object sender, EventArgs e)
        {
            if (!AskSave())
            {
                return;
            }
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = ProjectFilter;
            if (dlg.ShowDialog() == DialogResult.OK && !OpenProject(dlg.FileName))
            {
                MessageBox.Show("The project file " + dlg.FileName + " cannot be read!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void menuSave_Click(object sender, EventArgs e)
        {
            Save();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            e.Cancel = !AskSave();
            base.OnFormClosing(e);
        }

        private void menuNewNetwork_Click(object sender, EventArgs e)
        {
            if (!AskSave())
            {
                return;
            }
            Dlg_NewNetwork dlg = new Dlg_NewNetwork();
            if (dlg.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            NewNetWorkInfo info = dlg.info;
            if (NewNetwork(dlg.createType, info) == null)
            {
                MessageBox.Show("The network name " + info.m_netWorkName + " is used!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void menuExit_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void treeViewConfiguretion_AfterSelect(object sender, TreeViewEventArgs e)
        {
            ShowNode((CanTreeNode)e.Node);
        }

        // A right click selects the node first, so its context menu works on it: MouseDown comes
        // before any menu opens (under Mono NodeMouseClick comes after an old-style menu's item).
        private void treeViewConfiguretion_MouseDown(object sender, MouseEventArgs e)
        {
            TreeNode node = treeViewConfiguretion.GetNodeAt(e.Location);
            if (e.Button == MouseButtons.Right && node != null)
            {
                treeViewConfiguretion.SelectedNode = node;
                // The workers move CurrentTreeNode; the node clicked is current again for its menu.
                ShowNode((CanTreeNode)node);
            }
        }

        // Sub-indexes get their menus before they can be right-clicked.
        private void treeViewConfiguretion_BeforeExpand(object sender, TreeViewCancelEventArgs e)
        {
            foreach (CanTreeNode node in e.Node.Nodes)
            {
                if (node.nodeType == CanTreeNode.treeNodeType.subindex)
                {
                    portManager.SetConfigTreeMenu(node);
                }
            }
        }

        /// <summary>
        /// Builds, opens and starts every network; the monitor refreshes the selected run-time
        /// node until Stop. A network that fails leaves run mode again.
        /// </summary>
        public void menuRun_Click(object sender, EventArgs e)
        {
            if (netWorkManager.EnterRunMode() && netWorkManager.StartAllNetWork())
            {
                portManager.b_Run = true;
                menuStop.Enabled = true;
                timerMonitor.Start();
            }
            else
            {
                menuStop_Click(sender, e);
            }
        }

        /// <summary>
        /// Leaves run mode: the networks stop and close, the menus unlock and the configuration
        /// tree is back.
        /// </summary>
        public void menuStop_Click(object sender, EventArgs e)
        {
            timerMonitor.Stop();
            portManager.b_Run = false;
            netWorkManager.StopAllNetWork();
            netWorkManager.CloseAllNetWork();
            menuStop.Enabled = false;
            menuFile.Enabled = true;
            menuProject.Enabled = true;
            menuShowControlView.Enabled = false;
            menuShowNodeStateView.Enabled = false;
            listViewNetworkState.Visible = false;
            toolTabControl.Controls.Clear();
            toolTabControl.Controls.Add(pageConfig);
            CANopen_pic.BringToFront();
        }

        public void menuShowControlView_Click(object sender, EventArgs e)
        {
            portManager.ShowMonitorView();
        }

        public void menuShowNodeStateView_Click(object sender, EventArgs e)
        {
            listViewNetworkState.Visible = true;
        }

        // A node selected in the run-time tree is the one the monitor and the node state show.
        private void treeViewNetwork_AfterSelect(object sender, TreeViewEventArgs e)
        {
            portManager.CurrentTreeNode = (CanTreeNode)e.Node;
            portManager.current_CanPort = portManager.CurrentTreeNode.canPort;
            portManager.ShowMonitorView();
        }

        private void timerMonitor_Tick(object sender, EventArgs e)
        {
            if (portManager.b_Run && portManager.current_CanPort != null)
            {
                portManager.freshdata(portManager.current_CanPort);
            }
        }

        // Removes the network whose node was right-clicked from the networks and the tree.
        public void menuRemoveNetwork_Click(object sender, EventArgs e)
        {
            CANopenNetwork network = netWorkManager.GetCANopenNetwork(portManager.CurrentTreeNode.Text);
            netWorkManager.m_CANopenNetworks.Remove(network.m_NetWorkName);
            network.m_MasterNode.Parent.Remove();
            CANopen_pic.BringToFront();
            Objdict.dirty = true;
        }

        /// <summary>
        /// Imports an EDS file on a port, whose dictionary is rebuilt from it, or on "Slave Nodes"
        /// as a new slave port. A file that is not an EDS is refused with a line in txtInfor and null.
        /// </summary>
        public CanPort ImportEDSFile(CanTreeNode node, string fileName)
        {
            CanPort port = null;
            try
            {
                if (File.ReadAllText(fileName).Contains("[FileInfo]"))
                {
                    // A trial on a detached port first, so that a file the import can't read changes no port.
                    portManager.CreateCanPort(null, fileName);
                    port = node.nodeType == CanTreeNode.treeNodeType.SlaveNodes ? AddSlaveNode(node, fileName) : portManager.CreateCanPort(node, fileName);
                }
            }
            catch (Exception)
            {
            }
            ShowNode(node);
            if (port == null)
            {
                txtInfor.Items.Add("Error: " + fileName + " is not a valid EDS file!");
            }
            return port;
        }

        /// <summary>
        /// Adds a slave port with the first free node ID of the network under "Slave Nodes": an
        /// empty one, or one built from an EDS file.
        /// </summary>
        public CanPort AddSlaveNode(CanTreeNode slavesNode, string edsFileName)
        {
            CANopenNetwork network = null;
            foreach (CANopenNetwork n in netWorkManager.m_CANopenNetworks.Values)
            {
                if (n.m_SlavesNode == slavesNode)
                {
                    network = n;
                }
            }
            byte id = 1;
            while (network.UsedCanPortsHashtable.ContainsKey(id))
            {
                id++;
            }
            CanTreeNode node = new CanTreeNode();
            CanPort port;
            if (edsFileName == null)
            {
                NewPortInfo info = new NewPortInfo();
                info.port_Name = "SlaveNode" + id;
                info.port_ID = id;
                info.port_WhoAMI = Objdict.WhoAmI.Slave;
                info.baudrate = network.MasterCanPort.m_baudRate;
                port = portManager.CreateCanPort(node, info);
                port.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(".\\") + "EDSFiles\\" + port.m_Name + ".EDS";
                node.Text = port.m_Name;
                node.ContextMenuStrip = new ContextMenuStrip();
                node.ContextMenuStrip.Items.Add("Import EDS File", null, menuImportEDSFile_Click);
                node.ContextMenuStrip.Items.Add("Export EDS File", null, menuExportEDSFile_Click);
                node.ContextMenuStrip.Items.Add("Remove the selected CAN port", null, Menu_Remove_Node_Click);
            }
            else
            {
                // The port gets its node ID before the import resolves the file's $NODEID values.
                node.canPort = new CanPort();
                node.canPort.m_nodeID = id;
                port = portManager.CreateCanPort(node, edsFileName);
            }
            port.m_CANopenNetWork = network;
            network.UsedCanPortsHashtable.Add(id, port);
            slavesNode.Nodes.Add(node);
            slavesNode.Expand();
            Objdict.dirty = true;
            return port;
        }

        public void menuImportEDSFile_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "EDS files (*.eds)|*.eds";
            if (dlg.ShowDialog() == DialogResult.OK && ImportEDSFile(portManager.CurrentTreeNode, dlg.FileName) == null)
            {
                MessageBox.Show(dlg.FileName + " is not a valid EDS file!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public void menuExportEDSFile_Click(object sender, EventArgs e)
        {
            CanPort port = portManager.current_CanPort;
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Filter = "EDS files (*.eds)|*.eds";
            Directory.CreateDirectory(Path.GetDirectoryName(port.m_EDSFileInfor.EDSFilePath));
            dlg.InitialDirectory = Path.GetDirectoryName(port.m_EDSFileInfor.EDSFilePath);
            dlg.FileName = Path.GetFileName(port.m_EDSFileInfor.EDSFilePath);
            if (dlg.ShowDialog() == DialogResult.OK && !portManager.ExportEDSFile(port, dlg.FileName))
            {
                MessageBox.Show("Export EDS file failed!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        public void menuAddSlaveNode_Click(object sender, EventArgs e)
        {
            AddSlaveNode(portManager.CurrentTreeNode, null);
        }

        // A slave port goes with its node ID; an index or sub-index is removed by menu_Remove_Click.
        public void Menu_Remove_Node_Click(object sender, EventArgs e)
        {
            CanTreeNode node = portManager.CurrentTreeNode;
            if (node.nodeType != CanTreeNode.treeNodeType.portRoot)
            {
                portManager.menu_Remove_Click(sender, e);
            }
            else if (node.canPort.whoAmI == Objdict.WhoAmI.Slave)
            {
                node.canPort.m_CANopenNetWork.UsedCanPortsHashtable.Remove(node.canPort.m_nodeID);
                node.Remove();
            }
            else
            {
                txtInfor.Items.Add("Error: The master port can not be removed!");
            }
            Objdict.dirty = true;
        }

        public void menuNewDataType(object sender, EventArgs e)
        {
            portManager.Create_NewDataTpye_Click(sender, e);
        }

        public void menuAddCommunition_Click(object sender, EventArgs e)
        {
            Dlg_AddCommunitionService dlg = new Dlg_AddCommunitionService();
            dlg.m_PortManger = portManager;
            dlg.m_CommuNode = portManager.GetSegMenetNode(portManager.current_CanPort, 0x1000);
            dlg.ShowDialog();
        }

        public void menuAddSSDO_Click(object sender, EventArgs e)
        {
            portManager.Add_SDO(0);
        }

        public void menuAddCSDO_Click(object sender, EventArgs e)
        {
            portManager.Add_SDO(1);
        }

        public void menuAddRPDO_Click(object sender, EventArgs e)
        {
            portManager.Add_PDO(0);
        }

        public void menuAddTPDO_Click(object sender, EventArgs e)
        {
            portManager.Add_PDO(1);
        }

        public void menuAddMapping_Click(object sender, EventArgs e)
        {
            Dlg_AddPDOMapping dlg = new Dlg_AddPDOMapping();
            dlg.m_PortManger = portManager;
            dlg.Left = Left + (Width - dlg.Width) / 2;
            dlg.Top = Top + (Height - dlg.Height) / 2;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                portManager.Add_Mapping(dlg.varInfor);
            }
        }

        public void menuImport401_Click(object sender, EventArgs e)
        {
            portManager.Add_DS401();
        }
    }
}
