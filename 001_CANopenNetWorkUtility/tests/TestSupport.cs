/*
 * Builds the objects the test classes start from: a shown MainForm, network settings, a mapped
 * variable and temp EDS files. It also imitates user input, choosing from a tree node's
 * right-click menu and handling the next modal form through a timer that ticks inside that modal's
 * message loop.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace CANopenNetWork_Utility.Tests
{
    // Helpers the utility's test classes share.
    static class TestSupport
    {
        /// <summary>
        /// Shown, not only constructed, so its controls have handles and tree nodes have real
        /// bounds for Click.
        /// </summary>
        public static MainForm Start()
        {
            MainForm f = new MainForm();
            f.Show();
            return f;
        }

        /// <summary>
        /// Master node 1 on device CAN1 at baud 125; the network name is the only part callers
        /// choose.
        /// </summary>
        public static NewNetWorkInfo Info(string name)
        {
            NewNetWorkInfo info = new NewNetWorkInfo();
            info.m_netWorkName = name;
            info.m_masterNodeId = 1;
            info.m_masterDevice = "CAN1";
            info.m_baudRate = 125;
            return info;
        }

        /// <summary>
        /// Always named Speed, read-write, with value 0; index, kind, data type and count come from
        /// the caller.
        /// </summary>
        public static DataInfor Var(ushort index, int type, int dataType, int number)
        {
            DataInfor d = new DataInfor();
            d.var_Index = index;
            d.var_Name = "Speed";
            d.var_Type = type;
            d.var_DataType = dataType;
            d.var_Number = number;
            d.var_Access = Objdict.Access.Read_Write;
            d.var_Value = 0;
            return d;
        }

        public static CanTreeNode Seg(CanPort p, string name)
        {
            return p.CanPortTreeRoot.GetChildNodeByName(name);
        }

        // Right-clicks node (the tree's MouseDown, which comes first under Mono) and chooses the item of its menu.
        public static void Click(MainForm f, TreeNode node, string item)
        {
            // EnsureVisible comes first so node.Bounds gives a point on screen; the synthetic
            // right-click lands 2 pixels inside the node.
            node.EnsureVisible();
            typeof(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(f.treeViewConfiguretion, new object[] { new MouseEventArgs(MouseButtons.Right, 1, node.Bounds.X + 2, node.Bounds.Y + 2, 0) });
            // Nodes carry either a ContextMenuStrip or an old-style ContextMenu; First throws if
            // no item has exactly that text.
            if (node.ContextMenuStrip != null)
            {
                node.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Text == item).PerformClick();
            }
            else
            {
                node.ContextMenu.MenuItems.Cast<MenuItem>().First(i => i.Text == item).PerformClick();
            }
        }

        public static string Temp(string name, string text)
        {
            // Files go to a shared UtilityTests folder under temp, and reusing a name overwrites
            // the earlier content.
            string dir = Path.Combine(Path.GetTempPath(), "UtilityTests");
            Directory.CreateDirectory(dir);
            string file = Path.Combine(dir, name);
            File.WriteAllText(file, text);
            return file;
        }

        // Runs act on the next modal form (dialog or message box) of this thread from a timer ticking in its loop.
        public static void OnModal(Action<Form> act)
        {
            // Forms open now are excluded, so act only gets a form that appears after this call.
            Form[] before = Application.OpenForms.Cast<Form>().ToArray();
            Timer t = new Timer();
            t.Interval = 50;
            t.Tick += delegate
            {
                // Only a modal form on this thread qualifies; the timer is disposed before act
                // runs, so act is called once even if it opens another modal.
                Form m = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Modal && !x.InvokeRequired && !before.Contains(x));
                if (m != null)
                {
                    t.Dispose();
                    act(m);
                }
            };
            // Start this before the call that shows the modal; each tick then runs inside that
            // modal's own message loop.
            t.Start();
        }
    }
}
