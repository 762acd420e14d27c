/*
 * Drives dictionary editing end to end on a real MainForm. Each test builds a network with Net,
 * then acts through context-menu clicks, modal dialogs answered by OnModal callbacks, or direct
 * CanPortManger calls. It then checks the tree, node values and messages logged in txtInfor. Dump
 * turns every non-data-type sub-index into text, so a test can show that an import or export
 * leaves a dictionary unchanged. Assertions compare boxed values in object arrays, so they fix the
 * exact numeric type each path stores as well as the number.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using static CANopenNetWork_Utility.Tests.TestSupport;

namespace CANopenNetWork_Utility.Tests
{
    // Editing object dictionaries, through MainForm's handlers, the nodes' menus and CanPortManger.
    public class EditTests
    {
        /// <summary>
        /// A small EDS covering the cases under test. It has a plain value, a PDO record, $NODEID
        /// defaults with and without an offset, an empty default, and a mappable object. With node
        /// ID 3, 1800sub1 resolves to 0x180+3 = 0x183 and 2100sub0 to 3.
        /// </summary>
        const string IoEDS = "[FileInfo]\nFileName=Io.eds\n\n[DeviceInfo]\nVendorName=Test\n\n"
            + "[1000]\nParameterName=Device Type\nObjectType=0x7\nDataType=0x0007\nAccessType=ro\nDefaultValue=0x191\n\n"
            + "[1800]\nParameterName=Transmit PDO 1 Parameter\nObjectType=0x9\nSubNumber=2\n\n"
            + "[1800sub0]\nParameterName=Number of Entries\nObjectType=0x7\nDataType=0x0005\nAccessType=ro\nDefaultValue=1\n\n"
            + "[1800sub1]\nParameterName=COB-ID\nObjectType=0x7\nDataType=0x0007\nAccessType=rw\nDefaultValue=$NODEID+0x180\n\n"
            + "[1800sub2]\nParameterName=Transmission type\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=255\n\n"
            + "[2100]\nParameterName=Record\nObjectType=0x9\nSubNumber=2\n\n"
            + "[2100sub0]\nParameterName=Node\nObjectType=0x7\nDataType=0x0005\nAccessType=ro\nDefaultValue=$NODEID\n\n"
            + "[2100sub1]\nParameterName=Empty\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=\n\n"
            + "[2102]\nParameterName=Speed\nObjectType=0x7\nDataType=0x0006\nAccessType=rw\nDefaultValue=4660\nPDOMapping=1\n\n"
            + "[1F80]\nParameterName=NMT Startup\nObjectType=0x7\nDataType=0x0007\nAccessType=rw\nDefaultValue=0\n";

        /// <summary>
        /// Uses the same count for receive and transmit PDOs and turns SYNC generation on; kind is
        /// passed to NewNetwork unchanged.
        /// </summary>
        static CANopenNetwork Net(MainForm f, int kind, int pdos)
        {
            NewNetWorkInfo info = Info("Net");
            info.m_receivePDOCount = pdos;
            info.m_TransPDOCount = pdos;
            info.m_isGenSYNC = true;
            return f.NewNetwork(kind, info);
        }

        static string[] Texts(TreeNode node)
        {
            return node.Nodes.Cast<TreeNode>().Select(t => t.Text).ToArray();
        }

        /// <summary>
        /// Reads the Text of every item in the node's context menu strip, so tests can check which
        /// actions a node offers.
        /// </summary>
        static string[] MenuTexts(TreeNode node)
        {
            return node.ContextMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToArray();
        }

        /// <summary>
        /// GetField returns null for a name that doesn't exist, so a misspelt control name fails
        /// here with a NullReferenceException, not an assertion.
        /// </summary>
        static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        // Every index outside the data types with its sub-indexes.
        static string[] Dump(CanPort p)
        {
            // Gives one string per sub-index, holding its parent's index, name and type and the
            // sub-index's name, type, value, access and mapping flag. Data_Type is skipped, so two
            // dumps differ only when the dictionary objects change.
            return p.CanPortTreeRoot.Nodes.Cast<CanTreeNode>().Where(s => s.Name != "Data_Type").SelectMany(s => s.Nodes.Cast<CanTreeNode>())
                .SelectMany(i => i.Nodes.Cast<CanTreeNode>().Select(x => string.Format("{0:X4}-{1} {2} [{3}] {4} {5} {6:X} {7} {8}",
                    i.var_Index, i.var_Name, i.var_Type, x.Name, x.var_Name, x.var_DataType, x.var_Value, x.var_Access, x.var_PdoMapping))).ToArray();
        }

        [Fact]
        public void ImportEDS_OnThePortRebuildsItsDictionaryAndRefusesOtherFiles()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                CanPort port = n.MasterCanPort;
                port.m_nodeID = 3;
                // Importing on the master node reuses the master's port and renames the node to
                // the file name without its extension.
                Assert.Same(port, f.ImportEDSFile(n.m_MasterNode, Temp("Io.eds", IoEDS)));
                Assert.Equal("Io", n.m_MasterNode.Text);
                Assert.Equal(0x183UL, f.portManager.GetSubIndexNode(port, 0x1800, 1).var_Value);
                Assert.Equal(0x191L, f.portManager.GetSubIndexNode(port, 0x1000, 0).var_Value);
                // Fixes the stored types: a decimal default gives a long, a $NODEID default gives
                // a ulong, an empty default gives int 0, and PDOMapping=1 gives 1.
                Assert.Equal(new object[] { 255L, 3UL, 0, 4660L, 1 }, new object[] { f.portManager.GetSubIndexNode(port, 0x1800, 2).var_Value,
                    f.portManager.GetSubIndexNode(port, 0x2100, 0).var_Value, f.portManager.GetSubIndexNode(port, 0x2100, 1).var_Value,
                    f.portManager.GetSubIndexNode(port, 0x2102, 0).var_Value, f.portManager.GetSubIndexNode(port, 0x2102, 0).var_PdoMapping });
                // An imported 1800 record is recognised as a PDO parameter and given the dialog's
                // menu entry.
                Assert.Contains("PDO Parameter Configuration", MenuTexts(f.portManager.GetIndexNode(port, 0x1800)));

                string[] before = Dump(port);
                // A file that isn't EDS text and an EDS holding only a [FileInfo] section are both
                // refused. Each logs one "is not a valid EDS file" line, and the earlier
                // dictionary is left as it was.
                Assert.Null(f.ImportEDSFile(n.m_MasterNode, Temp("Io.txt", "Hello\n")));
                Assert.Null(f.ImportEDSFile(n.m_MasterNode, Temp("Bad.eds", "[FileInfo]\nFileName=Bad.eds")));
                Assert.Equal(2, f.txtInfor.Items.Cast<string>().Count(s => s.Contains("is not a valid EDS file")));
                Assert.Equal(before, Dump(port));
            }
        }

        [Fact]
        public void AddSlaveFromEDS_BuildsANewSlaveWithAFreeNodeID()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                // Node ID 2 is marked used beforehand, so the imported slave must take 3, and it
                // is registered under that key.
                n.UsedCanPortsHashtable.Add((byte)2, new CanPort());
                CanPort slave = f.ImportEDSFile(n.m_SlavesNode, Temp("Io.eds", IoEDS));
                CanTreeNode node = (CanTreeNode)n.m_SlavesNode.Nodes[0];
                Assert.Same(slave, node.canPort);
                Assert.Equal(new object[] { "Io", (byte)3, Objdict.WhoAmI.Slave, n }, new object[] { node.Text, slave.m_nodeID, slave.whoAmI, slave.m_CANopenNetWork });
                Assert.Same(slave, n.UsedCanPortsHashtable[(byte)3]);
                Assert.Equal(0x183UL, f.portManager.GetSubIndexNode(slave, 0x1800, 1).var_Value);
                // A slave offers only import, export and removal, unlike the master's menu.
                Assert.Equal(new[] { "Import EDS File", "Export EDS File", "Remove the selected CAN port" }, MenuTexts(node));
            }
        }

        [Fact]
        public void AddSlaveNode_AddsAnEmptySlaveWithTheSlaveMenu()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                // Each click adds one slave named after its node ID, so two clicks give IDs 2 and
                // 3.
                Click(f, n.m_SlavesNode, "Add Slave Node");
                Click(f, n.m_SlavesNode, "Add Slave Node");
                Assert.Equal(new[] { "SlaveNode2", "SlaveNode3" }, Texts(n.m_SlavesNode));
                CanTreeNode node = (CanTreeNode)n.m_SlavesNode.Nodes[1];
                Assert.Equal(new object[] { (byte)3, Objdict.WhoAmI.Slave, 125 }, new object[] { node.canPort.m_nodeID, node.canPort.whoAmI, node.canPort.m_baudRate });
                Assert.Same(node.canPort, n.UsedCanPortsHashtable[(byte)3]);
                // A new slave starts with nine child nodes and a baud rate of 125, and it is
                // registered under its node ID.
                Assert.Equal(9, node.Nodes.Count);
                Assert.Equal(new[] { "Import EDS File", "Export EDS File", "Remove the selected CAN port" }, MenuTexts(node));
                // Importing onto an existing slave keeps its port object and fills it from the
                // file.
                Assert.Same(node.canPort, f.ImportEDSFile(node, Temp("Io.eds", IoEDS)));
                Assert.Equal(0x183UL, f.portManager.GetSubIndexNode(node.canPort, 0x1800, 1).var_Value);
            }
        }

        [Fact]
        public void ExportEDS_ImportedAgainGivesTheSameDictionary()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 2, 2);
                CanPort port = n.MasterCanPort;
                // SDOs, a two-element array, the DS-401 objects and mapping entries are all added,
                // so the round trip covers every kind of segment.
                f.portManager.Add_SDO(0);
                f.portManager.Add_SDO(1);
                f.portManager.Add_Mapping(Var(0x2000, Objdict.ARRAY, 6, 2));
                f.portManager.Add_DS401();
                // 0x20000110 maps 2000sub01 with 16 bits; 0x50008 names index 0x0005, sub-index 0,
                // 8 bits.
                f.portManager.GetSubIndexNode(port, 0x1A00, 1).var_Value = 0x20000110L;
                f.portManager.GetSubIndexNode(port, 0x1600, 1).var_Value = 0x50008L;
                string file = Temp("Export.eds", "");
                Assert.True(f.portManager.ExportEDSFile(port, file));
                string[] exported = Dump(port);
                Assert.Contains("[1400sub1]", File.ReadAllText(file));
                // Re-importing the exported file must rebuild exactly the same dump.
                Assert.Same(port, f.ImportEDSFile(n.m_MasterNode, file));
                Assert.Equal(exported, Dump(port));

                // 0x1FFFF doesn't fit the array's type 6, which is UNSIGNED16 per the names used
                // in these tests.
                f.portManager.GetSubIndexNode(port, 0x2000, 1).var_Value = "0x1FFFF";
                Assert.False(f.portManager.ExportEDSFile(port, file));
                // A failed export logs the offending sub-index and doesn't leave the file behind,
                // even though Temp had created it empty.
                Assert.False(File.Exists(file));
                Assert.Contains("Error: the value[2000sub01] is invalid", f.txtInfor.Items.Cast<string>());
            }
        }

        [Fact]
        public void RemovePort_RemovesTheSlaveAndItsNodeIDButNotTheMaster()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                // Adds one slave with node ID 2. Removing it must free that ID in
                // UsedCanPortsHashtable.
                f.AddSlaveNode(n.m_SlavesNode, null);
                Click(f, n.m_SlavesNode.Nodes[0], "Remove the selected CAN port");
                Assert.Empty(n.m_SlavesNode.Nodes);
                Assert.False(n.UsedCanPortsHashtable.ContainsKey((byte)2));
                f.ImportEDSFile(n.m_MasterNode, Temp("Io.eds", IoEDS));
                // The master is refused even after an EDS import and stays the first child of the
                // network node.
                Click(f, n.m_MasterNode, "Remove the selected CAN port");
                Assert.Same(n.m_MasterNode, f.treeViewConfiguretion.Nodes[0].Nodes[0]);
                Assert.Contains("Error: The master port can not be removed!", f.txtInfor.Items.Cast<string>());
            }
        }

        [Fact]
        public void PDOsAndSDOs_AreAddedAndRemovedInPairs()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                CanPort port = n.MasterCanPort;
                Click(f, Seg(port, "RPDO_Parameters"), "Add Receive PDO");
                // Adding from either the parameters segment or the mapping segment adds a
                // parameter and mapping pair. So these two clicks give RPDO 1 and RPDO 2.
                Click(f, Seg(port, "RPDO_Mapping"), "Add Receive PDO");
                Click(f, Seg(port, "TPDO_Parameters"), "Add transmit PDO");
                Click(f, Seg(port, "SDO_Parameters"), "Add SDO Server");
                Click(f, Seg(port, "SDO_Parameters"), "Add SDO Client");
                Assert.Equal(new[] { "1400-Receive PDO 1 Parameter", "1401-Receive PDO 2 Parameter" }, Texts(Seg(port, "RPDO_Parameters")));
                // The second receive PDO gets COB-ID 0x301, checked as a number whatever type it
                // was stored as.
                Assert.Equal(0x301L, Convert.ToInt64(f.portManager.GetSubIndexNode(port, 0x1401, 1).var_Value));
                Assert.Equal(new[] { "1200-Server SDO 1 Parameter", "1280-Client SDO 1 Parameter" }, Texts(Seg(port, "SDO_Parameters")));

                // Removing the mapping object 1601 also removes its parameter 1401. Removing
                // parameter 1800 also removes 1A00, which is why TPDO_Mapping ends up empty.
                Click(f, f.portManager.GetIndexNode(port, 0x1601), "Remove this PDO");
                Click(f, f.portManager.GetIndexNode(port, 0x1800), "Remove this PDO");
                Click(f, f.portManager.GetIndexNode(port, 0x1280), "Remove this SDO");
                Assert.Equal(new[] { "1400-Receive PDO 1 Parameter" }, Texts(Seg(port, "RPDO_Parameters")));
                Assert.Equal(new[] { "1600-Receive PDO 1 Mapping" }, Texts(Seg(port, "RPDO_Mapping")));
                Assert.Empty(Seg(port, "TPDO_Mapping").Nodes);
                // The port's counters follow the removals: one RPDO, no TPDO, one SDO server, no
                // SDO client.
                Assert.Equal(new[] { 1, 0, 1, 0 }, new[] { port.rPDOCount, port.tPDOCount, port.sdoServerCount, port.sdoClientCount });
                Assert.Equal(new[] { "1200-Server SDO 1 Parameter" }, Texts(Seg(port, "SDO_Parameters")));
            }
        }

        [Fact]
        public void PDOParameterDialog_WritesCheckedValuesAndRefusesInvalidOnes()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 2, 1).MasterCanPort;
                CanTreeNode pdo = f.portManager.GetIndexNode(port, 0x1800);
                OnModal(d =>
                {
                    Dlg_PDOParameter p = (Dlg_PDOParameter)d;
                    // The dialog opens with the stored COB-ID shown in hex.
                    Assert.Equal("0x181", p.txtCOBID.Text);
                    p.txtCOBID.Text = "0x285";
                    p.txtTransType.Text = "254";
                    p.txtInhibitTime.Text = "10";
                    // Fields accept hex or decimal: "0x64" is written as 100. Sub-index 4 isn't
                    // set here and isn't checked.
                    p.txtEventTimer.Text = "0x64";
                    p.AcceptButton.PerformClick();
                });
                Click(f, pdo, "PDO Parameter Configuration");
                Assert.Equal(new object[] { 0x285L, 254L, 10L, 100L }, new[] { 1, 2, 3, 5 }.Select(i => pdo.GetChildNodeByName(i.ToString()).var_Value));

                string message = null;
                OnModal(d =>
                {
                    Dlg_PDOParameter p = (Dlg_PDOParameter)d;
                    p.txtCOBID.Text = "0x181";
                    p.txtTransType.Text = "300";
                    // The nested handler answers the error message box raised by Accept, and it
                    // records the box's text.
                    OnModal(m => { message = m.Text; m.Close(); });
                    p.AcceptButton.PerformClick();
                    // Accept fails, so the dialog stays open and must be closed by the test.
                    p.Close();
                });
                Click(f, pdo, "PDO Parameter Configuration");
                Assert.NotNull(message);
                // Nothing from the refused dialog is written, not even the valid COB-ID 0x181.
                Assert.Equal(new object[] { 0x285L, 254L }, new[] { 1, 2 }.Select(i => pdo.GetChildNodeByName(i.ToString()).var_Value));
            }
        }

        [Fact]
        public void AddMappingVariableOnAPDOMapping_AppendsAnEntryToChooseTheObject()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 2, 1).MasterCanPort;
                f.portManager.Add_Mapping(Var(0x2000, Objdict.VAR, 5, 0));
                CanTreeNode map = f.portManager.GetIndexNode(port, 0x1600);
                // Appends sub-index 2 named "mapping1", raises the count in sub-index 0 to 2, and
                // shows the sub-index view for the new entry.
                Click(f, map, "Add New Mapping Variable");
                CanTreeNode entry = (CanTreeNode)map.Nodes[2];
                Assert.Equal(new object[] { "002-mapping1", (byte)2, 2 }, new object[] { entry.Text, entry.var_SubIndex, ((CanTreeNode)map.Nodes[0]).var_Value });
                Assert.Same(f.sub_IndexView, f.panelMainView.Controls[0]);
                // The only mappable object is offered in the "[index sub sub-index]name" form that
                // cmmappingvar_SelectedIndexChanged parses.
                Assert.Equal(new object[] { "[2000sub00]Speed" }, f.sub_IndexView.cmmappingvar.Items.Cast<object>());
                f.sub_IndexView.cmmappingvar.SelectedIndex = 0;
                // Type 5 is 8 bits wide, so selecting the item writes 0x2000, 00, 08 as
                // 0x20000008.
                Assert.Equal(0x20000008L, entry.var_Value);
            }
        }

        [Fact]
        public void AddMappingDialog_AddsAVariableArrayOrRecordWithItsSubIndexes()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 0, 0).MasterCanPort;
                f.portManager.Add_NewDataType(0x40, "Pair");
                // Gives the new type a member before it is used as a record type.
                Click(f, f.portManager.GetIndexNode(port, 0x40), "Add New Variable");
                foreach (int code in new[] { 1, 2 })
                {
                    OnModal(d =>
                    {
                        Dlg_AddPDOMapping p = (Dlg_AddPDOMapping)d;
                        p.txtName.Text = "Rate";
                        // Object code 1 builds an array of UNSIGNED16; code 2 builds a record of
                        // the new type. The new objects land at 0x2000 and 0x2001.
                        p.cmObjectCode.SelectedIndex = code;
                        p.cmDataType.SelectedItem = code == 1 ? "UNSIGNED16" : "Pair";
                        p.nudNumber.Value = 3;
                        p.AcceptButton.PerformClick();
                    });
                    Click(f, Seg(port, "Manufacture_Segment"), "Add Mapping Variable");
                }
                CanTreeNode array = f.portManager.GetIndexNode(port, 0x2000), record = f.portManager.GetIndexNode(port, 0x2001);
                // Three elements give four nodes, because sub-index 0 holds the count 3; each
                // element has type code 6.
                Assert.Equal(new object[] { "2000-Rate", Objdict.ARRAY, 4, 3, 6 }, new object[] { array.Text, array.var_Type, array.Nodes.Count, ((CanTreeNode)array.Nodes[0]).var_Value, ((CanTreeNode)array.Nodes[3]).var_DataType });
                // The record keeps the type code 0x40, and its members are named after the type.
                Assert.Equal(new object[] { "2001-Rate", Objdict.RECORD, 0x40, "001-Pair1" }, new object[] { record.Text, record.var_Type, record.var_DataType, record.Nodes[1].Text });
            }
        }

        [Fact]
        public void NewDataType_OffersTheFirstFreeIndexAndTakesVariables()
        {
            using (MainForm f = Start())
            {
                CANopenNetwork n = Net(f, 0, 0);
                CanPort port = n.MasterCanPort;
                f.portManager.Add_NewDataType(0x40, "Pair");
                // A slave is added before the dialog opens; the offered index must still be 0041.
                f.AddSlaveNode(n.m_SlavesNode, null);
                string offered = null;
                OnModal(d =>
                {
                    Dlg_NewDataType p = (Dlg_NewDataType)d;
                    offered = p.txtIndex.Text;
                    p.txtName.Text = "Triple";
                    // Only the expected offer is accepted. Any other offer closes the dialog, so
                    // the test fails at the assertion without creating a type at the wrong index.
                    if (offered == "0041")
                    {
                        p.AcceptButton.PerformClick();
                    }
                    else
                    {
                        p.Close();
                    }
                });
                Click(f, Seg(port, "Data_Type"), "Create New Data Type");
                Assert.Equal("0041", offered);
                CanTreeNode type = f.portManager.GetIndexNode(port, 0x41);
                Assert.Equal("0041-Triple", type.Text);
                Click(f, type, "Add New Variable");
                Click(f, type, "Add New Variable");
                // Each new variable is named after the type and numbered, and sub-index 0 keeps
                // the member count, here 2.
                Assert.Equal(new[] { "000-Number of Entries", "001-Triple1", "002-Triple2" }, Texts(type));
                Assert.Equal(2, ((CanTreeNode)type.Nodes[0]).var_Value);
                Click(f, type, "Remove this Data Type");
                Assert.Null(f.portManager.GetIndexNode(port, 0x41));
            }
        }

        [Fact]
        public void CommunicationDialog_MovesObjectsBetweenItsListsAndTheTreeFollows()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 2, 0).MasterCanPort;
                OnModal(d =>
                {
                    // The dialog's lists and buttons are private, so they are reached by field
                    // name.
                    ListBox source = Field<ListBox>(d, "listboxSource"), destination = Field<ListBox>(d, "listboxDestination");
                    Assert.Contains("1005-SYNC COB ID", destination.Items.Cast<string>());
                    // Moves two heartbeat objects into the dictionary and 1005 out. The tree then
                    // lists the chosen objects in index order.
                    source.SelectedItem = "1017-Producer HeartbeatTime";
                    Field<Button>(d, "btnAdd").PerformClick();
                    source.SelectedItem = "1016-Consumer Heartbeat Timer";
                    Field<Button>(d, "btnAdd").PerformClick();
                    destination.SelectedItem = "1005-SYNC COB ID";
                    Field<Button>(d, "btnRemove").PerformClick();
                    Field<Button>(d, "btnOK").PerformClick();
                });
                Click(f, Seg(port, "Communication_Parameters"), "Set Communication Parameters");
                Assert.Equal(new[] { "1000-Device Type", "1001-Error Register", "1006-Communication Cycle Period", "1007-Synchronous Window Length", "1016-Consumer Heartbeat Timer", "1017-Producer HeartbeatTime", "1018-Identity" },
                    Texts(Seg(port, "Communication_Parameters")));
                // The heartbeat array's elements are UNSIGNED32.
                Assert.Equal(7, f.portManager.GetIndexNode(port, 0x1016).var_DataType);
                // Cancel keeps the edits made before the dialog marked unsaved.
                Assert.True(Objdict.dirty);
                // The misspelt field name "btnCancle" is the control's actual name.
                OnModal(d => Field<Button>(d, "btnCancle").PerformClick());
                Click(f, Seg(port, "Communication_Parameters"), "Set Communication Parameters");
                Assert.True(Objdict.dirty);
            }
        }

        [Fact]
        public void ImportDS401_AddsTheGenericIOObjectsThatTakeMoreEntries()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 0, 0).MasterCanPort;
                // Imports four generic I/O objects into the device profile segment.
                Click(f, Seg(port, "Device_Profile_Segment"), "Import DS-401");
                Assert.Equal(new[] { "6000-Read Input 8-bit", "6200-Write Output 8-bit", "6401-Read Analogue Input 16-bit", "6411-Write Analogue Output 16-bit" }, Texts(Seg(port, "Device_Profile_Segment")));
                CanTreeNode inputs = f.portManager.GetIndexNode(port, 0x6000), analogue = f.portManager.GetIndexNode(port, 0x6401);
                // New entries continue the numbering of the imported ones, e.g. inputs 0x9 to 0x10
                // follow 0x1 to 0x8, and the count in sub-index 0 becomes 2.
                Click(f, inputs, "Add New SubIndex");
                Click(f, analogue, "Add New SubIndex");
                Assert.Equal(new[] { "000-Number of Entries", "001-Read Inputs 0x1 to 0x8", "002-Read Inputs 0x9 to 0x10" }, Texts(inputs));
                Assert.Equal(new[] { "000-Number of Entries", "001-Analogue Input 1", "002-Analogue Input 2" }, Texts(analogue));
                // The new analogue input copies data type 3 and read-only access from the existing
                // element.
                Assert.Equal(new object[] { 2, 3, Objdict.Access.Read_Only }, new object[] { ((CanTreeNode)inputs.Nodes[0]).var_Value, ((CanTreeNode)analogue.Nodes[2]).var_DataType, ((CanTreeNode)analogue.Nodes[2]).var_Access });
            }
        }

        [Fact]
        public void RemoveNode_RenumbersTheSiblingsAndTheCountFollows()
        {
            using (MainForm f = Start())
            {
                CanPort port = Net(f, 0, 0).MasterCanPort;
                f.portManager.Add_Mapping(Var(0x2000, Objdict.ARRAY, 5, 3));
                CanTreeNode array = f.portManager.GetIndexNode(port, 0x2000);
                // Expanding the array builds the sub-index nodes' old-style ContextMenu, which the
                // next line checks.
                array.Expand();
                Assert.Equal("Remove this Mapping Variable", array.Nodes[3].ContextMenu.MenuItems[0].Text);
                // A different node is selected, so the test shows that the clicked node is
                // removed, not the selected one.
                f.treeViewConfiguretion.SelectedNode = array.Nodes[3];
                Click(f, array.Nodes[1], "Remove this Mapping Variable");
                Assert.Equal(new[] { "000-Number of Entries", "001-Speed1", "002-Speed2" }, Texts(array));
                // Names, sub-indexes and node Names are regenerated from position, and the count
                // in sub-index 0 drops to 2.
                Assert.Equal(new object[] { 2, (byte)2, "2" }, new object[] { ((CanTreeNode)array.Nodes[0]).var_Value, ((CanTreeNode)array.Nodes[2]).var_SubIndex, array.Nodes[2].Name });
                // Removing the whole variable empties the manufacturer segment.
                Click(f, array, "Remove this Variable");
                Assert.Empty(Seg(port, "Manufacture_Segment").Nodes);
            }
        }
    }
}
