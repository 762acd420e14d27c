/*
 * Runs the utility's Run mode end to end. Each test gets a fresh MainForm with network "Line", a
 * master built from the inline EDS text, and slave node 2 imported from the slave program's EDS
 * file. The tests then call the menu handlers directly and check the log list, menus, tree and
 * views. A second node, created in-process through acoapi, plays the slave program once Run has
 * started. Until pumps the message loop while polling, so the master's events reach the window,
 * and Dispose waits for the Stop event before closing the form.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;
using static CANopenNetWork_Utility.Tests.TestSupport;

namespace CANopenNetWork_Utility.Tests
{
    // Run mode through MainForm's Run and Stop, with slave node 2 of the slave program's
    // EDS on the stand-in bus in this process.
    public class RunModeTests : IDisposable
    {
        /// <summary>
        /// Loopback UDP port handed to acoapi through ACOAPI_BUS_PORT; the port-failure test
        /// occupies it and the next 15 ports.
        /// </summary>
        const int BusPort = 47300;
        /// <summary>
        /// Master dictionary: RPDO1 (0x1400) takes COB-ID 0x182, which under CANopen's default IDs
        /// is TPDO1 of node 2, and its mapping 0x20000108 places 8 bits into 0x2000 sub-index 1
        /// (index, sub-index, bit length).
        /// </summary>
        const string MasterEDS = "[FileInfo]\nFileName=RunMaster.eds\n\n[DeviceInfo]\nVendorName=Test\n\n"
            + "[1000]\nParameterName=Device Type\nObjectType=0x7\nDataType=0x0007\nAccessType=ro\nDefaultValue=0\n\n"
            + "[1400]\nParameterName=RPDO1\nObjectType=0x9\nSubNumber=3\n\n"
            + "[1400sub0]\nParameterName=Number\nObjectType=0x7\nDataType=0x0005\nAccessType=ro\nDefaultValue=2\n\n"
            + "[1400sub1]\nParameterName=COB ID\nObjectType=0x7\nDataType=0x0007\nAccessType=rw\nDefaultValue=0x182\n\n"
            + "[1400sub2]\nParameterName=Type\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=255\n\n"
            + "[1600]\nParameterName=RPDO1 mapping\nObjectType=0x9\nSubNumber=2\n\n"
            + "[1600sub0]\nParameterName=Number\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=1\n\n"
            + "[1600sub1]\nParameterName=Mapped 1\nObjectType=0x7\nDataType=0x0007\nAccessType=rw\nDefaultValue=0x20000108\n\n"
            + "[2000]\nParameterName=Input\nObjectType=0x9\nSubNumber=2\n\n"
            + "[2000sub0]\nParameterName=Number\nObjectType=0x7\nDataType=0x0005\nAccessType=ro\nDefaultValue=1\n\n"
            + "[2000sub1]\nParameterName=Value\nObjectType=0x7\nDataType=0x0005\nAccessType=rw\nDefaultValue=0\nPDOMapping=1\n\n";

        /// <summary>
        /// Resolved four directories up from the test output folder into the slave program's
        /// sources; the constructor's import and StartSlave both read this same file.
        /// </summary>
        static readonly string SlaveEDS = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../003_acoSlave/src/EDS/SlaveDict-1-OK.EDS"));

        readonly MainForm f;
        readonly CANopenNetwork n;
        /// <summary>
        /// Handle of the acoapi node that plays the slave; it stays zero until StartSlave runs, and
        /// Dispose relies on that.
        /// </summary>
        uint hSlave;

        public RunModeTests()
        {
            // Set before the form or any node is created in the test.
            Environment.SetEnvironmentVariable("ACOAPI_BUS_PORT", BusPort.ToString());
            f = Start();
            NewNetWorkInfo info = Info("Line");
            info.m_EDSFileName = Temp("RunMaster.eds", MasterEDS);
            n = f.NewNetwork(1, info);
            // Slave Nodes > Add Slave Node From EDS File: node 2, the first free ID.
            Assert.Equal(2, f.ImportEDSFile(n.m_SlavesNode, SlaveEDS).m_nodeID);
        }

        /// <summary>
        /// The slave node is freed first, and Run is stopped only if it is still on; the wait's
        /// result is ignored, so a missing Stop event only delays disposal by up to 4000 ms.
        /// </summary>
        public void Dispose()
        {
            if (hSlave != 0)
            {
                acoapi.acoFreeNode(hSlave);
            }
            if (f.menuStop.Enabled)
            {
                f.menuStop_Click(null, EventArgs.Empty);
            }
            // The master's last event (Stop) reaches the window before it goes.
            Until(() => n.m_hMaster == 0 || (string)f.txtInfor.Items[f.txtInfor.Items.Count - 1] == "Notes: Master node enter Stop mode!");
            f.Dispose();
        }

        CanPort Slave
        {
            // The only slave under the slaves node, the one the constructor imported; its CanPort
            // holds its dictionary and mapping table.
            get { return ((CanTreeNode)n.m_SlavesNode.Nodes[0]).canPort; }
        }

        // The slave program's node: node 2 from its EDS, on the bus and booted.
        void StartSlave()
        {
            byte id = 2;
            // Import gets id by ref; each acoapi call must return 0, and the port is CAN2 at 125,
            // the same baud rate Info gives the master on CAN1.
            hSlave = acoapi.acoCreateNode("");
            Assert.Equal(0u, acoapi.acoNodeImportEDS(hSlave, SlaveEDS, ref id));
            Assert.Equal(0u, acoapi.acoOpenCANPort(hSlave, "CAN2", 125));
            Assert.Equal(0u, acoapi.acoStartNode(hSlave));
        }

        void SetSlaveValue(byte v)
        {
            // The value goes through one unmanaged byte because acoSetODentry takes a pointer;
            // 0x2000 sub-index 1 is the slave object the tests then expect to arrive as a PDO.
            IntPtr p = System.Runtime.InteropServices.Marshal.AllocHGlobal(1);
            System.Runtime.InteropServices.Marshal.WriteByte(p, v);
            Assert.Equal(0u, acoapi.acoSetODentry(hSlave, 0x2000, 1, (byte)acoapi.e_ODvalueType.vt_UNSIGNED8, 1, p));
            System.Runtime.InteropServices.Marshal.FreeHGlobal(p);
        }

        /// <summary>
        /// Polls done every 10 ms with Application.DoEvents, so queued window messages are handled
        /// on this thread; after 4000 ms it gives up and returns false, which callers turn into a
        /// failed Assert.True.
        /// </summary>
        static bool Until(Func<bool> done)
        {
            Stopwatch w = Stopwatch.StartNew();
            while (!done())
            {
                if (w.ElapsedMilliseconds > 4000)
                {
                    return false;
                }
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
            return true;
        }

        bool Logged(string text)
        {
            // Prefix match against every log line so far, so trailing text such as an error code
            // doesn't matter and an older matching line also counts.
            return Until(() => f.txtInfor.Items.Cast<string>().Any(s => s.StartsWith(text)));
        }

        [Fact]
        public void Run_LocksMenusBuildsTheRunTreeAndStartsTheBootingSlave()
        {
            // A mapping left with its sub-index 0 alone maps nothing; one naming a missing sub-index is warned of.
            Click(f, f.portManager.GetSubIndexNode(n.MasterCanPort, 0x1600, 1), "Remove this Mapping Variable");
            // 0x20000208 asks for 0x2000 sub-index 2, which the warning asserted below reports for
            // the slave's TPDO map at 0x1A00 sub-index 1.
            f.portManager.GetSubIndexNode(Slave, 0x1A00, 1).var_Value = 0x20000208L;
            // The mapping table is checked as soon as Run returns, while log lines and boot-up are
            // awaited by polling.
            f.menuRun_Click(null, EventArgs.Empty);
            Assert.Empty(n.MasterCanPort.mappingTable.Rows);
            Assert.True(Logged("Waring: SlaveDict-1-OKTPDO Map value in index 0x1A00 and subindex 0x01 is invalid!"));
            Assert.False(f.menuFile.Enabled || f.menuProject.Enabled);
            Assert.True(f.menuStop.Enabled);
            // In Run mode the network tree's root is the run-time master node, with one child per
            // slave.
            Assert.Same(n.m_rMasterNode, f.treeViewNetwork.Nodes[0]);
            Assert.Equal(new[] { "SlaveDict-1-OK" }, n.m_rMasterNode.Nodes.Cast<TreeNode>().Select(t => t.Text));
            Assert.True(Logged("Success: the network Line start successfully"));
            // The slave starts only after Run, so the master must see its boot-up and bring it to
            // Operational.
            StartSlave();
            Assert.True(Logged("Receive boot up message from Node 2!"));
            Assert.True(Until(() => acoapi.acoGetNodeState(hSlave) == acoapi.e_acoNodeState.ns_Operational));
        }

        // Run with the slave booted and answered, as the user sees it after Run.
        void RunWithSlave()
        {
            // Master first, then slave; the slave reaching Operational shows the master answered
            // its boot-up.
            f.menuRun_Click(null, EventArgs.Empty);
            StartSlave();
            Assert.True(Until(() => acoapi.acoGetNodeState(hSlave) == acoapi.e_acoNodeState.ns_Operational));
        }

        [Fact]
        public void EventLog_ShowsEmcyMasterStatesAndCountsPDOs()
        {
            RunWithSlave();
            Assert.True(Logged("Notes: Master node enter Operation mode!"));
            // Emergency with error code 0x4200 and a 5-byte zero payload; the log line shows the
            // code in hex.
            Assert.Equal(0u, acoapi.acoSendEmcy(hSlave, 0x4200, 8, 0, new byte[5]));
            Assert.True(Logged("EMCY: Receive EMCY message from Node 2, the error code is 0x4200"));
            // One write must give exactly one PDO, counted once on the master's port and once on
            // the slave's CanPort.
            SetSlaveValue(9);
            Assert.True(Until(() => n.MasterCanPort.PDOMsgCount == 1 && Slave.PDOMsgCount == 1));
            f.menuStop_Click(null, EventArgs.Empty);
            Assert.True(Logged("Notes: Master node enter Stop mode!"));
        }

        [Fact]
        public void Monitor_ShowsTheMappedObjectsOfTheSelectedNodeAndFollowsTheirValues()
        {
            // Set in the configuration before Run, so the slave's byte is shown as signed: 250
            // appears below as 250 - 256 = -6, while 12 stays 12.
            f.portManager.GetSubIndexNode(Slave, 0x2000, 1).var_DataType = (int)Objdict.DataType.INTEGER8;
            RunWithSlave();
            f.menuShowControlView_Click(null, EventArgs.Empty);
            Assert.Same(f.monitorView, f.panelMainView.Controls[0]);
            DataGridView grid = f.monitorView.dataGridView1;
            // With nothing selected, the grid shows the master's mapping table, whose first row
            // follows the received value.
            Assert.Same(n.MasterCanPort.mappingTable, grid.DataSource);
            SetSlaveValue(7);
            Assert.True(Until(() => "7" == (string)n.MasterCanPort.mappingTable.Rows[0]["Value"]));
            // Selecting the slave in the run tree rebinds the grid to that slave's table, whose
            // first row is its TPDO map 0x1A00.
            f.treeViewNetwork.SelectedNode = n.m_rMasterNode.Nodes[0];
            Assert.Same(Slave.mappingTable, grid.DataSource);
            Assert.Equal("0x1A00", Slave.mappingTable.Rows[0]["Index"]);
            SetSlaveValue(12);
            Assert.True(Until(() => "12" == (string)Slave.mappingTable.Rows[0]["Value"]));
            SetSlaveValue(250);
            Assert.True(Until(() => "-6" == (string)Slave.mappingTable.Rows[0]["Value"]));
        }

        [Fact]
        public void NodeStateView_FollowsTheSelectedSlave()
        {
            RunWithSlave();
            f.menuShowNodeStateView_Click(null, EventArgs.Empty);
            Assert.True(f.listViewNetworkState.Visible);
            f.treeViewNetwork.SelectedNode = n.m_rMasterNode.Nodes[0];
            // Row 0 holds the node ID and row 1 its state, both in the second column; later polls
            // read these collections live.
            ListViewItem.ListViewSubItemCollection id = f.listViewNetworkState.Items[0].SubItems, state = f.listViewNetworkState.Items[1].SubItems;
            Assert.True(Until(() => id[1].Text == "2" && state[1].Text == "Operational"));
            // The slave leaves the bus and comes back.
            acoapi.acoCloseCANPort(hSlave);
            Assert.True(Until(() => state[1].Text == "Unknown_state"));
            Assert.True(Logged("Waring: Heartbeat Error Event occur caused by Node 2!"));
            acoapi.acoOpenCANPort(hSlave, "CAN2", 125);
            Assert.True(Until(() => state[1].Text == "Operational"));
        }

        [Fact]
        public void Stop_ClosesTheNetworksUnlocksTheMenusAndRunWorksAgain()
        {
            RunWithSlave();
            f.menuStop_Click(null, EventArgs.Empty);
            // Stop must undo Run's locks, empty the run tree and send the slave to Stopped.
            Assert.True(f.menuFile.Enabled && f.menuProject.Enabled && !f.menuStop.Enabled);
            Assert.Empty(f.treeViewNetwork.Nodes);
            Assert.Same(f.pageConfig, f.toolTabControl.Controls[0]);
            Assert.True(Until(() => acoapi.acoGetNodeState(hSlave) == acoapi.e_acoNodeState.ns_Stopped));
            // A second Run on the same form must also succeed, hence the two success lines in the
            // log.
            f.menuRun_Click(null, EventArgs.Empty);
            Assert.True(f.menuStop.Enabled);
            Assert.Equal(2, f.txtInfor.Items.Cast<string>().Count(s => s.StartsWith("Success: the network Line start successfully")));
            Assert.True(Until(() => acoapi.acoGetNodeState(hSlave) == acoapi.e_acoNodeState.ns_Operational));
        }

        [Fact]
        public void Run_WithAPortThatCannotOpen_LogsShowsTheErrorAndLeavesRunMode()
        {
            // Binding these 16 loopback ports before Run keeps the master from opening its port.
            UdpClient[] busy = Enumerable.Range(BusPort, 16).Select(p => new UdpClient(new IPEndPoint(IPAddress.Loopback, p))).ToArray();
            string shown = null;
            // A WinForms timer ticks inside the message loop of any modal box Run shows. It
            // records the box's title and control texts, then closes the box so menuRun_Click can
            // return.
            Timer closer = new Timer();
            closer.Interval = 50;
            closer.Tick += delegate
            {
                foreach (Form box in Application.OpenForms.Cast<Form>().Where(o => o != f).ToArray())
                {
                    shown = box.Text + box.Controls.Cast<Control>().Aggregate("", (t, c) => t + c.Text);
                    box.Close();
                }
            };
            closer.Start();
            try
            {
                f.menuRun_Click(null, EventArgs.Empty);
            }
            finally
            {
                // The timer is stopped and the ports are freed even if Run throws.
                closer.Dispose();
                foreach (UdpClient u in busy)
                {
                    u.Close();
                }
            }
            Assert.True(Logged("Error: Open the Line master node failed"));
            Assert.True(Logged("Error: Error code:0x"));
            Assert.NotNull(shown);
            // A failed open must leave the form as it was before Run: menus unlocked, Stop
            // disabled, run tree empty.
            Assert.True(f.menuFile.Enabled && f.menuProject.Enabled && !f.menuStop.Enabled);
            Assert.Empty(f.treeViewNetwork.Nodes);
        }
    }
}
