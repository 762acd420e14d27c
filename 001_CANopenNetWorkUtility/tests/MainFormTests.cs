/*
 * Tests that start a MainForm and drive it through its public fields and event handlers, then
 * check what lands in the managers, ports and tree nodes it holds. Networks come from NewNetwork,
 * whose first argument picks which kind of master is built. Selecting a tree node decides which
 * view is brought to the front of panelMainView. Edits typed into those views are written straight
 * back into the selected CanPort or CanTreeNode. Each test opens its own form in a using block, so
 * nothing carries over through the form between tests.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using static CANopenNetWork_Utility.Tests.TestSupport;

namespace CANopenNetWork_Utility.Tests
{
    // Start, new network and node views, through MainForm and the managers it joins.
    public class MainFormTests
    {
        /// <summary>
        /// A small EDS text for the master. Index 2001 defaults to $NODEID+0x180, so with node ID 3
        /// it reads 0x183. Record 2002 has no DataType line, only its sub 0.
        /// </summary>
        const string MasterEDS = "[FileInfo]\nFileName=UtilMaster.eds\n\n[DeviceInfo]\nVendorName=Test\n\n"
            + "[1000]\nParameterName=Device Type\nObjectType=0x7\nDataType=0x0007\nAccessType=ro\nDefaultValue=0x191\n\n"
            + "[2000]\nParameterName=Test Dict\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=7\nPDOMapping=1\n\n"
            + "[2001]\nParameterName=COB-ID\nObjectType=0x7\nDataType=0x0007\nAccessType=rw\nDefaultValue=$NODEID+0x180\n\n"
            + "[2002]\nParameterName=Record\nObjectType=0x9\nSubNumber=1\n\n"
            + "[2002sub0]\nParameterName=Number\nObjectType=0x7\nDataType=0x0005\nAccessType=ro\nDefaultValue=0\n\n";

        /// <summary>
        /// Setting SelectedNode is the only way these tests show a node; the assertions check how
        /// the form reacts to that selection.
        /// </summary>
        static void Select(MainForm f, TreeNode node)
        {
            f.treeViewConfiguretion.SelectedNode = node;
        }

        // BringToFront puts the shown view first in the panel.
        static Control Front(MainForm f)
        {
            return f.panelMainView.Controls[0];
        }

        static string[] Log(MainForm f)
        {
            // Cast<string> throws if the information list ever holds an item that is not a string.
            return f.txtInfor.Items.Cast<string>().ToArray();
        }

        [Fact]
        public void Start_OpensWindowWithTreeViewsAndInformationList()
        {
            using (MainForm f = Start())
            {
                // Start leaves the port manager pointing back at the form, and the network manager
                // sharing that same port manager.
                Assert.Same(f, f.portManager.mainForm);
                Assert.Same(f.portManager, f.netWorkManager.m_portManger);
                Assert.True(f.menuFile.Visible && f.menuProject.Visible && f.treeViewConfiguretion.Visible && f.txtInfor.Visible);
                Assert.Same(f.CANopen_pic, Front(f));
                // The static type and error tables are already filled when Start returns.
                Assert.Equal("20", Objdict.DataType_Lenth_Hashtable["UNSIGNED32"]);
                Assert.Equal("SUCCESS", Objdict.ErrorCode_Hashtable[0u]);
            }
        }

        [Fact]
        public void NewNetwork_BuildsTheMasterOfEachKind()
        {
            using (MainForm f = Start())
            {
                // With no EDS file and the default info, the master gets node ID 1 and nine
                // segment nodes under it.
                CANopenNetwork n0 = f.NewNetwork(0, Info("Net0"));
                TreeNode root = f.treeViewConfiguretion.Nodes[0];
                Assert.Equal(new[] { "Master Node", "Slave Nodes" }, root.Nodes.Cast<TreeNode>().Select(t => t.Text));
                Assert.Equal(new[] { "Run", "Remove the network" }, root.ContextMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text));
                Assert.Equal(9, n0.m_MasterNode.Nodes.Count);
                Assert.Same(n0.MasterCanPort, n0.UsedCanPortsHashtable[(byte)1]);
                // Past the ninth entry, Data_Type lists 0010, then 0012 to 0015; 0011 does not
                // come next.
                Assert.Equal(new[] { "0010-INTEGER24", "0012-INTEGER40", "0013-INTEGER48", "0014-INTEGER56", "0015-INTEGER64" },
                    Seg(n0.MasterCanPort, "Data_Type").Nodes.Cast<TreeNode>().Select(t => t.Text).Skip(9).Take(5));
                // Single throws unless index 1000 has exactly one sub-index, so this also checks
                // that count.
                Assert.Equal(0, f.portManager.GetIndexNode(n0.MasterCanPort, 0x1000).Nodes.Cast<CanTreeNode>().Single().var_SubIndex);

                string eds = Temp("UtilMaster.eds", MasterEDS);
                NewNetWorkInfo i1 = Info("Net1");
                i1.m_EDSFileName = eds;
                i1.m_masterNodeId = 3;
                CANopenNetwork n1 = f.NewNetwork(1, i1);
                // The port takes its name from the EDS file name without the extension.
                Assert.Equal("UtilMaster", n1.MasterCanPort.m_Name);
                Assert.Equal(3, n1.MasterCanPort.m_nodeID);
                Assert.Equal(7L, f.portManager.GetSubIndexNode(n1.MasterCanPort, 0x2000, 0).var_Value);
                // 0x180 plus node ID 3 gives 0x183. Index 2000 keeps its plain default of 7.
                Assert.Equal(0x183UL, f.portManager.GetSubIndexNode(n1.MasterCanPort, 0x2001, 0).var_Value);

                NewNetWorkInfo i2 = Info("Net2");
                i2.m_receivePDOCount = 2;
                i2.m_TransPDOCount = 1;
                i2.m_sdoServerCount = 1;
                i2.m_sdoClientCount = 1;
                i2.m_isGenSYNC = true;
                i2.m_isNodeGuard = true;
                CANopenNetwork n2 = f.NewNetwork(2, i2);
                // Each count in the info sets the number of nodes in its segment. SDO_Parameters
                // holds 2, one server plus one client.
                Assert.Equal(2, Seg(n2.MasterCanPort, "RPDO_Parameters").Nodes.Count);
                Assert.Equal(1, Seg(n2.MasterCanPort, "TPDO_Mapping").Nodes.Count);
                Assert.Equal(2, Seg(n2.MasterCanPort, "SDO_Parameters").Nodes.Count);
                Assert.Equal(2, n2.MasterCanPort.rPDOCount);
                string[] com = Seg(n2.MasterCanPort, "Communication_Parameters").Nodes.Cast<TreeNode>().Select(t => t.Text).ToArray();
                // The SYNC and node guarding flags each add their own entries to
                // Communication_Parameters.
                Assert.Contains("1005-SYNC Cob ID", com);
                Assert.Contains("100C-Guard Time", com);
                Assert.Equal(3, f.netWorkManager.m_CANopenNetworks.Count);
            }
        }

        [Fact]
        public void Run_WithNoNetwork_StaysInTheConfiguration()
        {
            using (MainForm f = Start())
            {
                // Run is tried twice with no network: first before any exists, then after one is
                // made and removed again.
                f.menuRun_Click(null, EventArgs.Empty);
                // The network root is the parent of the master node, and it is what the remove
                // handler acts on.
                f.treeViewConfiguretion.SelectedNode = f.NewNetwork(0, Info("Net")).m_MasterNode.Parent;
                f.menuRemoveNetwork_Click(null, EventArgs.Empty);
                f.menuRun_Click(null, EventArgs.Empty);
                // Run does nothing here: File and Project stay enabled, Stop stays disabled, and
                // the config page stays first.
                Assert.True(f.menuFile.Enabled && f.menuProject.Enabled && !f.menuStop.Enabled);
                Assert.Empty(f.treeViewNetwork.Nodes);
                Assert.Same(f.pageConfig, f.toolTabControl.Controls[0]);
            }
        }

        [Fact]
        public void NewNetwork_UsedNameIsRefused()
        {
            using (MainForm f = Start())
            {
                f.NewNetwork(0, Info("Net"));
                // A taken name is refused even when the kind differs, and NewNetwork returns null
                // without adding a tree root.
                Assert.Null(f.NewNetwork(2, Info("Net")));
                Assert.Equal(1, f.treeViewConfiguretion.Nodes.Count);
                Assert.Contains("Error: The network name Net is used!", Log(f));
            }
        }

        [Fact]
        public void SelectingANode_ShowsItsView()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = f.NewNetwork(0, Info("Net"));
                Select(f, n.m_MasterNode);
                Assert.Same(f.port_ConfigView, Front(f));
                // The port view shows the master's node ID, which is 1 by default.
                Assert.Equal("1", f.port_ConfigView.txtPortID.Text);
                CanTreeNode index = f.portManager.GetIndexNode(n.MasterCanPort, 0x1018);
                Select(f, index);
                Assert.Same(f.main_IndexView, Front(f));
                Assert.Equal("1018", f.main_IndexView.txtVarIndex.Text);
                // Nodes[1] of index 1018 is sub-index 1, named Vendor ID.
                Select(f, index.Nodes[1]);
                Assert.Same(f.sub_IndexView, Front(f));
                Assert.Equal("Vendor ID", f.sub_IndexView.txtVarName.Text);
                // A segment node has no view of its own, so the picture comes back to the front.
                Select(f, Seg(n.MasterCanPort, "RPDO_Parameters"));
                Assert.Same(f.CANopen_pic, Front(f));
                // An imported record has no data type of its own.
                f.ImportEDSFile(n.m_MasterNode, Temp("UtilMaster.eds", MasterEDS));
                Select(f, f.portManager.GetIndexNode(n.MasterCanPort, 0x2002));
                Assert.Same(f.main_IndexView, Front(f));
                // Both the name and the type box read Record.
                Assert.Equal(new[] { "2002", "Record", "Record" }, new[] { f.main_IndexView.txtVarIndex.Text, f.main_IndexView.txtVarName.Text, f.main_IndexView.cmTpye.Text });
            }
        }

        [Fact]
        public void PortView_WritesNameDeviceBaudRateAndCheckedNodeID()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = f.NewNetwork(0, Info("Net"));
                CanPort port = n.MasterCanPort;
                Select(f, n.m_MasterNode);
                View_PortConfig v = f.port_ConfigView;
                v.txtPortName.Text = "Main";
                // Choosing an item commits it at once. The port's baud rate is stored as the
                // number 250, taken from the "250k" item.
                v.cmportdevice.SelectedItem = "CAN2";
                v.cmbaudrate.SelectedItem = "250k";
                Assert.Equal("Main", n.m_MasterNode.Text);
                Assert.Equal(new object[] { "Main", "CAN2", 250 }, new object[] { port.m_Name, port.m_Device, port.m_baudRate });

                // Typing checks with message boxes; Leave commits the ID and logs its errors.
                v.txtPortID.TextChanged -= (EventHandler)Delegate.CreateDelegate(typeof(EventHandler), v, "txtPortID_TextChanged");
                // The Leave handler is private, so it is found and called through reflection.
                MethodInfo leave = typeof(View_PortConfig).GetMethod("txtPortID_Leave", BindingFlags.NonPublic | BindingFlags.Instance);
                n.UsedCanPortsHashtable.Add((byte)5, new CanPort());
                // Tried in order: 5 is taken, 200 is out of range, and 7 is accepted.
                foreach (string id in new[] { "5", "200", "7" })
                {
                    v.txtPortID.Text = id;
                    leave.Invoke(v, new object[] { null, EventArgs.Empty });
                }
                Assert.Equal(7, port.m_nodeID);
                // Moving to ID 7 re-keys the port in UsedCanPortsHashtable and drops its old key
                // 1.
                Assert.Same(port, n.UsedCanPortsHashtable[(byte)7]);
                Assert.False(n.UsedCanPortsHashtable.ContainsKey((byte)1));
                Assert.Contains(Log(f), s => s.Contains("Node ID 5 is already in use"));
                Assert.Contains(Log(f), s => s.Contains("Node ID 200 is invalid"));
            }
        }

        [Fact]
        public void MainIndexView_WritesNameObjectCodeAndDataType()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = f.NewNetwork(0, Info("Net"));
                f.portManager.Add_Mapping(Var(0x2000, Objdict.ARRAY, 5, 2));
                CanTreeNode index = f.portManager.GetIndexNode(n.MasterCanPort, 0x2000);
                Select(f, index);
                View_MainIndex v = f.main_IndexView;
                v.txtVarName.Text = "Rate";
                // Renaming updates both the node text, as index-name, and var_Name.
                Assert.Equal("2000-Rate", index.Text);
                Assert.Equal("Rate", index.var_Name);
                v.cmDataType.SelectedItem = "UNSIGNED16";
                // A data type chosen for an ARRAY is copied to its sub-indexes too, here as 6.
                Assert.Equal(new[] { 6, 6, 6 }, new[] { index.var_DataType, ((CanTreeNode)index.Nodes[1]).var_DataType, ((CanTreeNode)index.Nodes[2]).var_DataType });
                v.cmTpye.SelectedIndex = 0;
                Assert.Equal(Objdict.VAR, index.var_Type);
                // Switching to VAR cuts the index down to one sub-node.
                Assert.Single(index.Nodes);
                // Showing the next index writes nothing into it.
                v.cmTpye.SelectedIndex = 1;
                CanTreeNode deviceType = f.portManager.GetIndexNode(n.MasterCanPort, 0x1000);
                Select(f, deviceType);
                // Device Type still holds 7 after the type box changed to item 1 just before this
                // selection.
                Assert.Equal(7, deviceType.var_DataType);
            }
        }

        [Fact]
        public void SubIndexView_WritesCheckedValueAccessDataTypeAndMapping()
        {
            using (MainForm f = Start())
            {
                NewNetWorkInfo info = Info("Net");
                info.m_receivePDOCount = 1;
                // Kind 2 with one receive PDO builds mapping index 1600, which the end of this
                // test edits.
                CANopenNetwork n = f.NewNetwork(2, info);
                f.portManager.Add_Mapping(Var(0x2000, Objdict.VAR, 5, 0));
                CanTreeNode sub = f.portManager.GetSubIndexNode(n.MasterCanPort, 0x2000, 0);
                Select(f, sub);
                View_SubIndex v = f.sub_IndexView;
                v.txtVarValue.Text = "0x1F";
                // DoTxtVarValueChange commits the text by hand. "0x1F" is read as hex, giving 31.
                v.DoTxtVarValueChange(false);
                Assert.Equal(31L, sub.var_Value);
                v.txtVarValue.Text = "300";
                v.DoTxtVarValueChange(false);
                // 300 is above 255, the UNSIGNED8 limit, so the value stays 31 and only the log
                // records the refusal.
                Assert.Equal(31L, sub.var_Value);
                Assert.Contains(Log(f), s => s.Contains("300 is invalid for UNSIGNED8"));
                v.cmVarAccess.SelectedIndex = (int)Objdict.Access.Read_Only;
                v.cmDataType.SelectedItem = "UNSIGNED16";
                Assert.Equal(Objdict.Access.Read_Only, sub.var_Access);
                Assert.Equal(6, sub.var_DataType);
                v.cmDataType.SelectedItem = "INTEGER24";
                // INTEGER24 stops at 8388607. 5000 is stored, while 8388608, which is 2^23, is
                // refused and leaves 5000 in place.
                foreach (string value in new[] { "5000", "8388608" }) // taken, then refused
                {
                    v.txtVarValue.Text = value;
                    v.DoTxtVarValueChange(false);
                    Assert.Equal(5000L, sub.var_Value);
                }

                CanTreeNode map = f.portManager.GetSubIndexNode(n.MasterCanPort, 0x1600, 1);
                Select(f, map);
                v.cmmappingvar.SelectedIndex = 0;
                // The mapping entry packs index, sub-index and bit length: 0x2000, sub 0x00, and
                // 0x18 (24 bits for INTEGER24) give 0x20000018.
                Assert.Equal(0x20000018L, map.var_Value);
            }
        }
    }
}
