/*
 * Tests for the project file: saving and reopening, refusing unreadable files, removing a network,
 * and the save prompt on exit. The round trip turns each form into lines with Dump and compares
 * the lists taken before and after. Objdict.dirty is static, so it is shared by every form in the
 * process. It is set by changes and cleared by a successful save or open.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using static CANopenNetWork_Utility.Tests.TestSupport;

namespace CANopenNetWork_Utility.Tests
{
    // Open and save the project file, ask to save, remove a network.
    public class ProjectFileTests
    {
        // Every network as lines: its menu, its ports, their indexes and sub-indexes with values.
        static List<string> Dump(MainForm f)
        {
            List<string> lines = new List<string>();
            // Each tree root's text is used as the network name for the lookup in the network
            // manager.
            foreach (TreeNode t in f.treeViewConfiguretion.Nodes)
            {
                CANopenNetwork n = f.netWorkManager.GetCANopenNetwork(t.Text);
                // The network name is followed directly by the root menu's item texts, joined by
                // commas.
                lines.Add(n.m_NetWorkName + string.Join(",", t.ContextMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text)));
                // The master comes first, then each slave's port in tree order.
                foreach (CanPort p in new[] { n.MasterCanPort }.Concat(n.m_SlavesNode.Nodes.Cast<CanTreeNode>().Select(s => s.canPort)))
                {
                    lines.Add(string.Join(" ", p.m_Name, p.m_nodeID, p.whoAmI, p.m_Device, p.m_baudRate, p.rPDOCount, p.tPDOCount, p.sdoServerCount, p.sdoClientCount,
                        n.UsedCanPortsHashtable[p.m_nodeID] == p, p.CanPortTreeRoot.canPort == p));
                    foreach (CanTreeNode seg in p.CanPortTreeRoot.Nodes)
                    {
                        foreach (CanTreeNode index in seg.Nodes)
                        {
                            // The index prints in decimal, so 0x2001 shows as 8193. A data type
                            // prints only for a record (type 9) at 0x2000 or above; every other
                            // index prints 0.
                            lines.Add(string.Join(" ", seg.Name, index.var_Index, index.Text, index.var_Type, index.var_Type == 9 && index.var_Index >= 0x2000 ? index.var_DataType : 0));
                            // Convert.ToInt64 turns each boxed value into a long, so values of any
                            // integer type print alike; 0x205 prints as 517.
                            lines.AddRange(index.Nodes.Cast<CanTreeNode>().Select(s => string.Join(" ", s.Name, s.Text, s.var_DataType, Convert.ToInt64(s.var_Value), s.var_Access)));
                        }
                    }
                }
            }
            return lines;
        }

        [Fact]
        public void SaveThenOpen_GivesTheSameNetworks()
        {
            // GetTempFileName creates an empty file, and SaveProject writes over it.
            string file = Path.GetTempFileName();
            List<string> saved;
            using (MainForm f = Start())
            {
                NewNetWorkInfo info = Info("Line1");
                info.m_receivePDOCount = 2;
                info.m_TransPDOCount = 1;
                info.m_sdoServerCount = 1;
                info.m_sdoClientCount = 1;
                info.m_isGenSYNC = true;
                info.m_isNodeGuard = true;
                CANopenNetwork n = f.NewNetwork(2, info);
                f.portManager.Add_NewDataType(0x40, "Pair");
                f.portManager.Add_Mapping(Var(0x2000, Objdict.ARRAY, 6, 2));
                f.portManager.Add_Mapping(Var(0x2001, Objdict.RECORD, 0x20, 0));
                f.portManager.GetSubIndexNode(n.MasterCanPort, 0x2000, 2).var_Value = 0x1234L;
                f.portManager.GetSubIndexNode(n.MasterCanPort, 0x1400, 1).var_Value = 0x205L;

                // The slave is built by hand: tree node, port, link back to the network, and
                // registration under node ID 5.
                CanTreeNode slaveNode = new CanTreeNode("Drive");
                n.m_SlavesNode.Nodes.Add(slaveNode);
                NewPortInfo port = new NewPortInfo();
                port.port_Name = "Drive";
                port.port_ID = 5;
                port.port_WhoAMI = Objdict.WhoAmI.Slave;
                port.TPDOCount = 1;
                CanPort slave = f.portManager.CreateCanPort(slaveNode, port);
                slave.m_CANopenNetWork = n;
                n.UsedCanPortsHashtable.Add(slave.m_nodeID, slave);
                f.portManager.GetSubIndexNode(slave, 0x1018, 1).var_Value = 0xABCDL;
                f.portManager.GetSubIndexNode(slave, 0x1018, 1).var_Access = Objdict.Access.Constant;
                f.NewNetwork(0, Info("Line2"));

                Assert.True(Objdict.dirty);
                Assert.True(f.SaveProject(file));
                // A successful save clears the dirty flag.
                Assert.False(Objdict.dirty);
                // The dump is taken before the first form is disposed.
                saved = Dump(f);
            }
            using (MainForm f = Start())
            {
                Assert.True(f.OpenProject(file));
                Assert.Equal(saved, Dump(f));
                // Opening a file leaves the project marked unchanged.
                Assert.False(Objdict.dirty);
                Assert.Contains("Data_Type 64 0040-Pair 9 0", saved);
                // The record's data type is 0x20, which prints as 32.
                Assert.Contains("Manufacture_Segment 8193 2001-Speed 9 32", saved);
                Assert.Contains("1 001-COB-ID 7 517 Read_Write", saved);
                Assert.Contains("2 002-Speed1 6 4660 Read_Write", saved);
                Assert.Contains("1 001-Vendor ID 7 43981 Constant", saved);
                // The double space is where the slave's device field prints empty.
                Assert.Contains("Drive 5 Slave  0 0 1 0 0 True True", saved);
                CanTreeNode tpdo = f.portManager.GetIndexNode(f.netWorkManager.GetCANopenNetwork("Line1").MasterCanPort, 0x1800);
                // After opening, transmit PDO index 1800 has its context menu with the PDO
                // configuration item again.
                Assert.Equal("PDO Parameter Configuration", tpdo.ContextMenuStrip.Items[0].Text);
            }
            File.Delete(file);
        }

        [Fact]
        public void OpenUnreadableFile_LeavesNoNetwork()
        {
            using (MainForm f = Start())
            {
                f.NewNetwork(0, Info("Old"));
                string bad = Temp("Bad.xml", "<CANopenNetWorks><CANopenNetWork name=\"A\"><canport name=\"M\" node_ID=\"300\" who_am_I=\"Master\"/></CANopenNetWork></CANopenNetWorks>");
                // Three cases: the bad file, a path that does not exist, and an empty path. Each
                // must fail, leave no network at all (not even Old), and log the path it was
                // given.
                foreach (string file in new[] { bad, bad + ".none", "" })
                {
                    Assert.False(f.OpenProject(file));
                    Assert.Empty(f.netWorkManager.m_CANopenNetworks);
                    Assert.Empty(f.treeViewConfiguretion.Nodes);
                    Assert.Contains("Error: The project file " + file + " cannot be read!", f.txtInfor.Items.Cast<string>());
                }
                // Network A from the refused file is not left registered, so its name is still
                // free.
                Assert.NotNull(f.NewNetwork(0, Info("A")));
                File.Delete(bad);
            }
        }

        [Fact]
        public void RemoveTheNetwork_LeavesNetworksAndTree()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork a = f.NewNetwork(0, Info("A"));
                f.NewNetwork(0, Info("B"));
                // The flag is cleared first, so the check after removal proves that removing sets
                // it.
                Objdict.dirty = false;
                TreeNode node = a.m_MasterNode.Parent;
                f.treeViewConfiguretion.SelectedNode = node;
                // The second item of the root menu is Remove the network.
                node.ContextMenuStrip.Items[1].PerformClick();
                Assert.Equal(new[] { "B" }, f.netWorkManager.m_CANopenNetworks.Keys.Cast<string>());
                Assert.Equal(new[] { "B" }, f.treeViewConfiguretion.Nodes.Cast<TreeNode>().Select(t => t.Text));
                Assert.True(Objdict.dirty);
                // A removed network's name can be used again.
                Assert.NotNull(f.NewNetwork(0, Info("A")));
            }
        }

        [Fact]
        public void Exit_WithChanges_AsksToSave()
        {
            // No using block, since a successful Close disposes the form itself.
            MainForm f = Start();
            f.NewNetwork(0, Info("Net"));
            OnModal(m => m.DialogResult = DialogResult.Cancel);
            f.Close();
            // Cancel on the save prompt keeps the form open and the changes unsaved.
            Assert.False(f.IsDisposed);
            Assert.True(Objdict.dirty);
            OnModal(m => m.DialogResult = DialogResult.No);
            f.Close();
            // No closes the form without saving.
            Assert.True(f.IsDisposed);
        }
    }
}
