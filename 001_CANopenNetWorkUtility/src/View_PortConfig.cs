/*
 * Edits the settings of one CAN port (node name, type, device, baud rate, node ID and EDS file
 * details) by writing each control's value straight into the port of
 * `portManager.CurrentTreeNode`. The node-type combo is the exception: it writes through
 * `current_Node`. Most handlers then set `Objdict.dirty` unless `Objdict.nodeViewChange` is set,
 * so filling the controls while switching nodes does not count as an unsaved change. Typing in the
 * node ID box only screens the text. The ID is committed on Enter or on leaving the box, through
 * `DoTxtPortIDValueChange`. That method checks the 1 to 127 range and duplicates, moves the port's
 * key in the network's used-ID hashtable and rewrites the COB-ID entries that depend on the ID.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    public partial class View_PortConfig : System.Windows.Forms.UserControl
    {

        public CanTreeNode m_Node = null;
        public CanPortManger portManager = null;
        /// <summary>
        /// Read only by the node-type handler, so it must point at the edited node before
        /// `cmPortType` changes; the other handlers go through `portManager.CurrentTreeNode`
        /// instead.
        /// </summary>
        public CanTreeNode current_Node = null;

        #region "Construction"

        public View_PortConfig()
        {
           
            // 该调用是设计器 Windows 窗体设计器所必需的。
            InitializeComponent();
        }

        #endregion

        #region "event"
        /// <summary>
        /// The selected index is cast straight to `WhoAmI`, so item 0 ("Slave") maps to enum value
        /// 0 and item 1 ("Master") to value 1.
        /// </summary>
        private void cmPortType_SelectedIndexChanged(object sender, EventArgs e)
        {
            //记录操作
            current_Node.canPort.whoAmI = (Objdict.WhoAmI)this.cmPortType.SelectedIndex;

            //当前port的whoamI改变时触发
            if (current_Node.canPort.whoAmI == Objdict.WhoAmI.Master)
            {
                // Registers this port as the network's master and shows the device and baud rate
                // rows, which are hidden for slaves.
                portManager.m_MasterCanPort = current_Node.canPort;
                cmportdevice.Visible = true;
                label4.Visible = true;
                cmbaudrate.Visible = true;
                labBaudrate.Visible = true;
            }
            else
            {
                // The master reference is cleared only if it is this port, so turning a different
                // port into a slave leaves the current master in place.
                if (portManager.m_MasterCanPort == current_Node.canPort)
                {
                    portManager.m_MasterCanPort = null;
                }
                cmportdevice.Visible = false;
                label4.Visible = false;
                cmbaudrate.Visible = false;
                labBaudrate.Visible = false;
            }


            //标记操作位
            if (!Objdict.nodeViewChange)
            {
                //文件内容已改变，但并未保存
                Objdict.dirty = true;
            }
        }

        private void cmportdevice_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Stores the combo text itself, such as "CAN3", not its index.
            portManager.CurrentTreeNode.canPort.m_Device = cmportdevice.Text;
            if (!Objdict.nodeViewChange)
            {
                //文件内容已改变，但并未保存
                Objdict.dirty = true;
            }
        }



        private void cmbaudrate_SelectedValueChanged(object sender, EventArgs e)
        {
            string baudRatestr = this.cmbaudrate.Text;
            // Drops the last character and parses the rest, so "500k" becomes 500 and "1000k"
            // becomes 1000.
            portManager.CurrentTreeNode.canPort.m_baudRate = Convert.ToInt32(baudRatestr.Substring(0, baudRatestr.Length - 1));
            if (!Objdict.nodeViewChange)
            {
                //文件内容已改变，但并未保存
                Objdict.dirty = true;
            }
        }

        private void txtPortName_TextChanged(object sender, EventArgs e)
        {
            if (portManager != null)
            {
                // The tree node's label is updated too, so the tree shows the new name while
                // typing.
                portManager.CurrentTreeNode.canPort.m_Name = this.txtPortName.Text;
                portManager.CurrentTreeNode.Text = this.txtPortName.Text;
            }
            if (!Objdict.nodeViewChange)
            {
                //文件内容已改变，但并未保存
                Objdict.dirty = true;
            }
        }

        private void txtPortID_TextChanged(object sender, EventArgs e)
        {
            // Screens the text while typing but never stores a new ID. Text that is too long,
            // above 127 or zero is rejected and replaced with the stored ID. For example "200"
            // fails the 127 check, "1000" fails the length check and "0" fails the zero check.
            if (CanPortManger.IsNumber(txtPortID.Text) && portManager != null)
            {
                if (this.txtPortID.Text.Trim().Length > 3)
                {
                    MessageBox.Show("Input Node ID is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);

                    portManager.mainForm.checkNodeID = false;
                    // Writing the stored ID back raises `TextChanged` again, this time with the
                    // stored value.
                    this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                    return;
                }
                else
                    if (Convert.ToUInt32(this.txtPortID.Text) > 127)
                    {
                        MessageBox.Show("Input Node ID is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        portManager.mainForm.checkNodeID = false;
                        this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                        return;
                    }
                    else
                        if (Convert.ToByte(this.txtPortID.Text) == 0)
                        {
                            MessageBox.Show("Input Node ID is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            portManager.mainForm.checkNodeID = false;
                            this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                            return;
                        }
                        else
                            if (this.txtPortID.Text == portManager.CurrentTreeNode.canPort.m_nodeID.ToString())
                            {
                                portManager.mainForm.checkNodeID = true;
                                return;
                            }

                //标记操作位
                if (!Objdict.nodeViewChange)
                {
                    //文件内容已改变，但并未保存
                    Objdict.dirty = true;
                }
            }
            else
            {
                // Non-numeric text gets a message but is not reset here; the reset happens when
                // the ID is committed.
                if (!CanPortManger.IsNumber(txtPortID.Text) && txtPortID.Text.Trim().Length > 0)
                    MessageBox.Show("Input Node ID is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void txtFileVersion_TextChanged(object sender, EventArgs e)
        {
            // The EDS text fields are copied through as typed; unlike the other handlers, these
            // three do not touch `Objdict.dirty`.
            portManager.CurrentTreeNode.canPort.m_EDSFileInfor.FileVersion = txtFileVersion.Text;
        }

        private void txtFileReversion_TextChanged(object sender, EventArgs e)
        {
            portManager.CurrentTreeNode.canPort.m_EDSFileInfor.FileRevision = txtFileReversion.Text;
        }

        private void txtDescription_TextChanged(object sender, EventArgs e)
        {
            portManager.CurrentTreeNode.canPort.m_EDSFileInfor.Description = txtDescription.Text;
        }

        /// <summary>
        /// With `showDialog` true the error is a modal box; otherwise a line naming the text and
        /// the port goes into the main form's info list, so leaving the box never blocks with a
        /// dialog.
        /// </summary>
        private void ShowInvalidNodeID(bool showDialog)
        {
            if (showDialog)
            {
                MessageBox.Show("Input Node ID is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            else
            {
                string strDialog = "Error: The Node ID " + this.txtPortID.Text.Trim() + " is invalid for "
                    + portManager.CurrentTreeNode.canPort.m_Name + ", restore to the orig Node ID";
                portManager.mainForm.txtInfor.Items.Add(strDialog);
            }
        }

        /// <summary>
        /// Commits a typed node ID. It repeats the length, range and zero checks, then ignores an
        /// unchanged ID and rejects one already in the network's hashtable. Every rejection
        /// restores the stored ID to the box.
        /// </summary>
        private void DoTxtPortIDValueChange(bool showDialog)
        {

            if (CanPortManger.IsNumber(txtPortID.Text) && portManager != null)
            {
                if (this.txtPortID.Text.Trim().Length > 3)
                {
                    ShowInvalidNodeID(showDialog);

                    portManager.mainForm.checkNodeID = false;
                    this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                    return;
                }
                else
                    if (Convert.ToUInt32(this.txtPortID.Text) > 127)
                    {
                        ShowInvalidNodeID(showDialog);
                        portManager.mainForm.checkNodeID = false;
                        this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                        return;
                    }
                    else
                        if (Convert.ToByte(this.txtPortID.Text) == 0)
                        {
                            ShowInvalidNodeID(showDialog);
                            portManager.mainForm.checkNodeID = false;
                            this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                            return;
                        }
                        else
                        {
                            //项目中同带该ID，不允许修改
                            if (this.txtPortID.Text == portManager.CurrentTreeNode.canPort.m_nodeID.ToString())
                            {
                                // An unchanged ID is not an edit; only the Enter path re-arms
                                // `checkNodeID` here.
                                if (showDialog)
                                {
                                    portManager.mainForm.checkNodeID = true;
                                }
                                return;
                            }
                            else
                            {
                                // The duplicate lookup runs only while the main form's
                                // `checkNodeID` is true; the key is the new ID as a byte.
                                if (portManager.mainForm.checkNodeID
                                    && portManager.CurrentTreeNode.canPort.m_CANopenNetWork.UsedCanPortsHashtable.ContainsKey(Convert.ToByte(txtPortID.Text)))
                                {
                                    if (showDialog)
                                    {
                                        MessageBox.Show("Input Node ID is used!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    }
                                    else
                                    {
                                        portManager.mainForm.txtInfor.Items.Add("Error: The Node ID " + this.txtPortID.Text.Trim() + " is already in use, restore to the orig value");
                                    }
                                    this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                                    return;
                                }
                                portManager.mainForm.checkNodeID = true;

                                //已正常写入新NodeID
                                portManager.CurrentTreeNode.canPort.m_CANopenNetWork.UsedCanPortsHashtable.Remove(portManager.CurrentTreeNode.canPort.m_nodeID);
                                // The old key is removed before the ID changes and the new one is
                                // added after it, so the hashtable stays keyed by the port's
                                // current ID.
                                portManager.CurrentTreeNode.canPort.m_nodeID = Convert.ToByte(this.txtPortID.Text);
                                portManager.CurrentTreeNode.canPort.m_CANopenNetWork.UsedCanPortsHashtable.Add(portManager.CurrentTreeNode.canPort.m_nodeID, portManager.CurrentTreeNode.canPort);

                                //当前Node ID改变时，当前节点的禁止节点列表发生改变
                                CanTreeNode tmpNode = null;
                                // For entry 0x1200, child 1 becomes 0x600 + ID and child 2 becomes
                                // 0x580 + ID; ID 5 gives 0x605 and 0x585.
                                tmpNode = portManager.GetIndexNode(0x1200);
                                if (tmpNode != null)
                                {
                                    ((CanTreeNode)tmpNode.Nodes[1]).var_Value = 0x600 + portManager.CurrentTreeNode.canPort.m_nodeID;
                                    ((CanTreeNode)tmpNode.Nodes[2]).var_Value = 0x580 + portManager.CurrentTreeNode.canPort.m_nodeID;
                                }

                                // For entry 0x1014, child 0 becomes 0x80 + ID, so ID 5 gives 0x85.
                                tmpNode = portManager.GetIndexNode(0x1014);
                                if (tmpNode != null)
                                {
                                    ((CanTreeNode)tmpNode.Nodes[0]).var_Value = 0x80 + portManager.CurrentTreeNode.canPort.m_nodeID;
                                }
                                // This branch tests `portManager.current_CanPort`, not the tree
                                // node's port used everywhere else.
                                if (portManager.current_CanPort.whoAmI == Objdict.WhoAmI.Master)
                                {
                                    // Each entry's child 1 becomes 0x200 + 256 × (index − 0x1400) + ID. For index
                                    // 0x1401 and ID 5 that is 0x200 + 0x100 + 5 = 0x305.
                                    tmpNode = portManager.GetSegMenetNode(0x1400);
                                    foreach (CanTreeNode treeNode in tmpNode.Nodes)
                                    {
                                        ((CanTreeNode)treeNode.Nodes[1]).var_Value = 0x200 + 256 * (treeNode.var_Index - 0x1400) + portManager.CurrentTreeNode.canPort.m_nodeID;
                                    }
                                    // Same pattern from base 0x180: for index 0x1802 and ID 5,
                                    // child 1 becomes 0x180 + 0x200 + 5 = 0x385.
                                    tmpNode = portManager.GetSegMenetNode(0x1800);
                                    foreach (CanTreeNode treeNode in tmpNode.Nodes)
                                    {
                                        ((CanTreeNode)treeNode.Nodes[1]).var_Value = 0x180 + 256 * (treeNode.var_Index - 0x1800) + portManager.CurrentTreeNode.canPort.m_nodeID;
                                    }
                                }

                                //标记操作位
                                if (!Objdict.nodeViewChange)
                                {
                                    //文件内容已改变，但并未保存
                                    Objdict.dirty = true;
                                }
                            }
                        }
            }
            else
                if (!CanPortManger.IsNumber(txtPortID.Text))
                {
                    // Reached when the text is not a number or `portManager` is null; only the
                    // first case is reported and reset here.
                    ShowInvalidNodeID(showDialog);
                    this.txtPortID.Text = portManager.CurrentTreeNode.canPort.m_nodeID.ToString();
                }
        }

        private void txtPortID_KeyDown(object sender, KeyEventArgs e)
        {
            // Only Enter commits from the keyboard, and it reports problems with dialogs.
            if (e.KeyCode == Keys.Enter)
            {
                //只是在回车时，才做提示
                DoTxtPortIDValueChange(true);
            }
        }

        /// <summary>
        /// Leaving the box commits the ID silently, with errors sent to the info list instead of
        /// dialogs.
        /// </summary>
        private void txtPortID_Leave(object sender, EventArgs e)
        {
            //离开时，不做提示操作
            DoTxtPortIDValueChange(false);
        }

        #endregion
    }
}
