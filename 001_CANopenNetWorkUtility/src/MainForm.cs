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

        // A right click selects the node first, so its context menu works on it.
        private void treeViewConfiguretion_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                treeViewConfiguretion.SelectedNode = e.Node;
            }
        }

        // Run mode (issue 7).
        public void menuRun_Click(object sender, EventArgs e)
        {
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
