using System;
using System.Drawing;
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

        private void menuNewNetwork_Click(object sender, EventArgs e)
        {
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

        // A right click selects the node first, so its context menu works on it.
        private void treeViewConfiguretion_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                treeViewConfiguretion.SelectedNode = e.Node;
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

        // Removing a network (issue 6).
        public void menuRemoveNetwork_Click(object sender, EventArgs e)
        {
        }

        // EDS import on a port or "Slave Nodes" (issue 5).
        public void menuImportEDSFile_Click(object sender, EventArgs e)
        {
        }

        // EDS export (issue 5).
        public void menuExportEDSFile_Click(object sender, EventArgs e)
        {
        }

        // New empty slave port (issue 5).
        public void menuAddSlaveNode_Click(object sender, EventArgs e)
        {
        }

        // Removing a port, index or sub-index (issue 5).
        public void Menu_Remove_Node_Click(object sender, EventArgs e)
        {
        }

        // New record data type (issue 5).
        public void menuNewDataType(object sender, EventArgs e)
        {
        }

        // Communication objects dialog (issue 5).
        public void menuAddCommunition_Click(object sender, EventArgs e)
        {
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

        // Mapping variable dialog (issue 5).
        public void menuAddMapping_Click(object sender, EventArgs e)
        {
        }

        // DS-401 objects (issue 5).
        public void menuImport401_Click(object sender, EventArgs e)
        {
        }
    }
}
