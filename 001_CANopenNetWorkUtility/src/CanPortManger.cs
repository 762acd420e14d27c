/*
 * Builds and edits the CANopen object dictionary of each port as a tree of CanTreeNode objects,
 * with segment children under the port root that are chosen by index range. A port is created
 * either from dialog values (NewPortInfo), which yields a skeleton plus optional objects, or by
 * parsing an EDS file into that skeleton; ExportEDSFile and WriteEDSFile write the tree back out
 * as EDS text. Context-menu handlers add and remove PDOs, SDOs, mapping variables, data types and
 * profile objects, keeping each segment in index order and the count entry at sub-index 0 up to
 * date. For monitoring, buildMappingTable flattens PDO mapping entries into a per-port DataTable
 * held in the shared canOpenDS. freshdata then fills the visible rows, reading directly for a
 * master or through asynchronous SDO reads that OnSDOResult completes. Most lookups resolve
 * against current_CanPort, so the overloads that take a port, CreateCanPort and buildMappingTable
 * set it before working.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.IO;
using System.Runtime.InteropServices;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// One instance can serve several ports. It switches between them through current_CanPort, and
    /// it also keeps scratch fields that freshdata reuses on each refresh.
    /// </summary>
    public class CanPortManger
    {  
        //the value being displayed and checked in the form
        public static DataSet canOpenDS = new DataSet("CanOpen"); 

        //current port operated by the form
        private CanPort m_canPort;
  
        //when changing the node state directly by right-clicking on the menu, the change need be reflected in the EDS file.
        public CanPort m_MasterCanPort = null;

        /// <summary>
        /// The port that every lookup helper and editing method resolves against. The overloads
        /// taking a CanPort, CreateCanPort and buildMappingTable set it; other methods use whatever
        /// was set last, so work on one port after work on another needs this reassigned first.
        /// </summary>
        public CanPort current_CanPort
        {
            get { return m_canPort; }
            set { m_canPort = value; }
        }

        public Hashtable m_ports = new Hashtable();

        /// <summary>
        /// The owning form. Menus built here wire its handlers, and the import, export, freshdata
        /// and the view helpers write to its controls, so it has to be set before any of them run.
        /// </summary>
        public MainForm mainForm = null;
   
        //flag of the monitor  being runing
        public bool b_Run = false;

        public uint m_pNetworkObj = 0;

        public uint m_hMasterNode = 0;
        //when building the CANopen Stack, Count the Error.

        public int buildErrorCount = 0;

        /// <summary>
        /// Backing field of CurrentTreeNode. Add_PDO and Add_SDO also assign it while building and
        /// leave it at the last object they built: the mapping object for a PDO, the SDO object for
        /// an SDO.
        /// </summary>
        private CanTreeNode m_currentTreeNode;

        public CanTreeNode configTreeRootNode ;

        public CanTreeNode networkTreeRootNode;

        public Panel m_Pannel = null;

        /// <summary>
        /// These segment references come from the most recent CreateObjDict call and are
        /// overwritten by each call, so with several ports they refer to the last port built. The
        /// NewPortInfo overload of CreateObjDict inserts its optional objects through node_ComParam
        /// right after building.
        /// </summary>
        public CanTreeNode node_DateType = null;

        public CanTreeNode node_ComParam = null;

        public CanTreeNode node_SDOParam = null;

        public CanTreeNode node_RPDOParam = null;

        public CanTreeNode node_RPDOMapping = null;

        public CanTreeNode node_TPDOParam = null;

        public CanTreeNode node_TPDOMapping = null;

        public CanTreeNode node_Manu = null;

        public CanTreeNode node_DeviceProfile = null;

        public CanTreeNode node_InterFace = null;

        /// <summary>
        /// A shared context menu with one "Add New SubIndex" item, set up in the constructor.
        /// Add_DS401Object attaches this same instance to each object it creates, and its click
        /// runs menu_Add_SubIndex_Click on CurrentTreeNode.
        /// </summary>
        public ContextMenu Menu_Add_SubIndex = new ContextMenu();

        /// <summary>
        /// The row freshdata is refreshing at the moment. It is reassigned for each visible row.
        /// </summary>
        public DataRow currentRow;

        /// <summary>
        /// The callback handed to acoReadSDO for asynchronous reads. Keeping it in a field keeps
        /// the delegate reachable for the life of the instance, which interop callbacks passed to
        /// native code need.
        /// </summary>
        public acoapi.TCOnReadSDOResult SDOResult;

        private byte[] data = new byte[8];
        /// <summary>
        /// The data type code of the entry being read in freshdata. It is passed by ref to
        /// acoGetODentry and by value to acoReadSDO.
        /// </summary>
        private byte pdatatype = 0;

        /// <summary>
        /// The current, last and first visible row of the monitor grid during freshdata. lastRow is
        /// clamped to the table size.
        /// </summary>
        private int row;
        private int lastRow;
        private int firstRow;

        private DataTable tmpTable;

        private DataRow tmp_row;

        /// <summary>
        /// A one-element buffer used to copy a row number into unmanaged memory, where it becomes
        /// the argument of the SDO callback.
        /// </summary>
        private int[] tmpindex = new int[1];

        /// <summary>
        /// The node handle from the last freshdata: the master's own handle, or the remote node's
        /// handle for a slave port.
        /// </summary>
        private uint hnode = 0;

        private uint nodeid = 0;

        /// <summary>
        /// The byte length of the entry read in freshdata. It starts at 8 and is recomputed for
        /// each row from the data type's length.
        /// </summary>
        private uint pdatalen = 8;

        /// <summary>
        /// The unmanaged buffer for the current row. freshdata frees it after a local read;
        /// OnSDOResult frees it after a remote one.
        /// </summary>
        private IntPtr pdata = IntPtr.Zero;

        MenuItem newSubIndexItem = new MenuItem();

        public bool isNetWorkBuildOK = true;

        /// <summary>
        /// Wires the shared sub-index menu to menu_Add_SubIndex_Click and creates the SDO callback
        /// once, so each acoReadSDO call from this instance passes the same delegate.
        /// </summary>
        public CanPortManger()
        {
            newSubIndexItem.Text = "Add New SubIndex";
            Menu_Add_SubIndex.MenuItems.Add(newSubIndexItem);
            newSubIndexItem.Click += new EventHandler(menu_Add_SubIndex_Click);
            SDOResult = new acoapi.TCOnReadSDOResult(OnSDOResult);
        }

        /// <summary>
        /// Returns the port stored on the node. Unlike the overloads taking a CanPort, it leaves
        /// current_CanPort unchanged.
        /// </summary>
        public CanPort getCurrentPort(CanTreeNode node)
        {
            
            return node.canPort;
        }

        public Panel InforPannel
        {
            get
            {
                return this.m_Pannel;
            }
            set
            {
                m_Pannel = value;
            }
        }

        /// <summary>
        /// The node the handlers act on: menu_Remove_Click, menu_Add_SubIndex_Click,
        /// menu_ConfigPDOParameter_Click and ShowNodeView read it, and the EDS import uses it as
        /// the parent for sub-index sections. It has to refer to the node whose menu was opened
        /// before those handlers run.
        /// </summary>
        public CanTreeNode CurrentTreeNode
        {
            get
            {
                return m_currentTreeNode;
            }

            set
            {
                m_currentTreeNode = value;
            }
        }

        // configure the node from the eds file
        public Objdict.ComType ConfigPortInfor(int index)
        {
            // Classifies an object index into its communication type and, as a side effect, adds
            // one to the matching counter on current_CanPort, so calling it twice for one index
            // counts it twice. For example 0x1401 returns RPTO and raises m_rpdoCount; 0x1600
            // returns OTHER and counts nothing. The server range ends at 0x127F and the client
            // range starts at 0x1280.
            if (index >= 0x1200 && index <= 0x127F)
            {
                current_CanPort.sdoServerCount++;
                return Objdict.ComType.SDO_SERVER;
            }
            else if (index >= 0x1280 && index <= 0x12FF)
            {
                current_CanPort.sdoClientCount++;
                return Objdict.ComType.SDO_CLIENT;
            }
            else if (index >= 0x1400 && index <= 0x15FF)
            {
                
                current_CanPort.m_rpdoCount++;
                return Objdict.ComType.RPTO;
            }
            else if (index >= 0x1800 && index <= 0x19FF)
            {
                current_CanPort.m_tpdoCount++;
                return Objdict.ComType.TPDO;
            }
            else
                return Objdict.ComType.OTHER;

        }

        //(CanOpen)get the segment node which holds the index of the given port
        public CanTreeNode GetSegMenetNode(CanPort p, uint index)
        {
            // Makes p the current port and then resolves the segment. Later calls without a port
            // keep using p.
            current_CanPort = p;
            return GetSegMenetNode(index);
        }

        //(CanOpen)get the segment node which holds the index
        public CanTreeNode GetSegMenetNode(uint index)
        {
            // Chooses a segment by index range and finds it by Name under the port root; for
            // example 0x1A03 falls in 0x1A00–0x1BFF and gives the "TPDO_Mapping" node. Indexes in
            // the gaps (0x102A–0x11FF, 0x1300–0x13FF, 0x1C00–0x1FFF) match no range and give null,
            // which the EDS import uses to skip a section.
            CanTreeNode segmentNode = null;
            if (index >= 0 && index <= 0x0FFF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Data_Type");
            }
            else if (index >= 0x1000 && index <= 0x1029)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Communication_Parameters");
            }
            else if (index >= 0x1200 && index <= 0x12FF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("SDO_Parameters");
            }
            else if (index >= 0x1400 && index <= 0x15FF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters");
            }
            else if (index >= 0x1600 && index <= 0x17FF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Mapping");
            }
            else if (index >= 0x1800 && index <= 0x19FF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Parameters");
            }
            else if (index >= 0x1A00 && index <= 0x1BFF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Mapping");
            }
            else if (index >= 0x2000 && index <= 0x5FFF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment");
            }
            else if (index >= 0x6000 && index <= 0x9FFF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Device_Profile_Segment");
            }
            else if (index >= 0xA000 && index <= 0xFFFF)
            {
                segmentNode = current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Interface_Segment");
            }
            return segmentNode;
        }

        //(CanOpen)get the index node of the given port
        public CanTreeNode GetIndexNode(CanPort p, ushort index)
        {
            // Same as GetIndexNode(index) after making p the current port.
            current_CanPort = p;
            return GetIndexNode(index);
        }

        //(CanOpen)get the index node
        public CanTreeNode GetIndexNode(ushort index)
        {
            // Index nodes are named by the decimal form of their index, so 0x1400 is looked up as
            // "5120". When the index lies in no segment, GetSegMenetNode gives null and this call
            // throws rather than returning null.
            return GetSegMenetNode(index).GetChildNodeByName(index.ToString());
        }

        //(CanOpen)get the sub index node of the given port
        public CanTreeNode GetSubIndexNode(CanPort p, ushort index, byte subIndex)
        {
            // Same as GetSubIndexNode(index, subIndex) after making p the current port.
            current_CanPort = p;
            return GetSubIndexNode(index, subIndex);
        }

        //(CanOpen)get the sub index node
        public CanTreeNode GetSubIndexNode(ushort index, byte subIndex)
        {
            // Any failure on the way, including an index in no segment, comes back as null.
            // Sub-index nodes are named by the decimal sub-index, so sub-index 10 is looked up as
            // "10".
            try
            {
                CanTreeNode indexNode = GetIndexNode(index);
                return indexNode.GetChildNodeByName(subIndex.ToString());
            }
            catch
            {
                return null;
            }
        }

        //check that the string is a decimal number
        public static bool IsNumber(string strNumber)
        {
            // A string passes when it holds only digits, dots and minus signs, has at most one dot
            // and at most one minus, and matches the real or the integer pattern. "12.5" and ".5"
            // pass; "5." fails because the real pattern needs a digit after the dot; "1.2.3" fails
            // the two-dot check; "" fails. A lone "-" passes through the integer pattern.
            Regex notNumberPattern = new Regex("[^0-9.-]");
            Regex twoDotPattern = new Regex("[0-9]*[.][0-9]*[.][0-9]*");
            Regex twoMinusPattern = new Regex("[0-9]*[-][0-9]*[-][0-9]*");
            string validRealPattern = "^([-]|[.]|[-.]|[0-9])[0-9]*[.]*[0-9]+$";
            string validIntegerPattern = "^([-]|[0-9])[0-9]*$";
            Regex numberPattern = new Regex("(" + validRealPattern + ")|(" + validIntegerPattern + ")");
            return !notNumberPattern.IsMatch(strNumber) && !twoDotPattern.IsMatch(strNumber) && !twoMinusPattern.IsMatch(strNumber) && numberPattern.IsMatch(strNumber);
        }

        //check that the string is a hexadecimal number
        public static bool Is16Jinz(string str)
        {
            // Checks that every character, after trimming and upper-casing, is 0–9 or A–F. "1f"
            // gives true; "0x1F" gives false at the X, so no prefix is allowed. An empty or
            // all-blank string gives false, because the flag starts false and the loop never runs.
            bool isHex = false;
            char[] chars = str.Trim().ToUpper().ToCharArray();
            for (int k = 0; k < chars.Length; k++)
            {
                if (Regex.IsMatch(chars[k].ToString(), "[0-9]") || Regex.IsMatch(chars[k].ToString(), "[A-F]"))
                {
                    isHex = true;
                }
                else
                {
                    isHex = false;
                    break;
                }
            }
            return isHex;
        }

        //(CanOpen)set the popup menu of a node in the configuration tree
        public void SetConfigTreeMenu(CanTreeNode node)
        {
            // Entries of user data types (0x0040–0x0FFE) other than sub-index 0 get a menu that
            // removes the variable. mainForm has to be set, since its handler is wired here.
            if (node.var_Index >= 0x0040 && node.var_Index < 0x0FFF && node.var_SubIndex > 0)
            {
                ContextMenu removeMenu = new ContextMenu();
                MenuItem removeItem = new MenuItem();
                removeItem.Text = "Remove this variable";
                removeItem.Click += new EventHandler(mainForm.Menu_Remove_Node_Click);
                removeMenu.MenuItems.Add(removeItem);
                node.ContextMenu = removeMenu;
                return;
            }
            // Every other node is handled through its parent object. Entries of the predefined
            // data types below 0x0040 get no menu. The cast assumes the node has a parent.
            CanTreeNode parentNode = (CanTreeNode)node.Parent;
            if (parentNode.var_Index < 0x0040)
            {
                node.ContextMenu = null;
                return;
            }
            // Under mapping objects (0x1600–0x17FF, 0x1A00–0x1BFF) and any object from 0x2000 up,
            // entries above sub-index 0 get a remove menu and sub-index 0 loses its menu. Nodes
            // under other objects keep whatever menu they already have.
            if ((parentNode.var_Index >= 0x1600 && parentNode.var_Index <= 0x17FF)
                || (parentNode.var_Index >= 0x1A00 && parentNode.var_Index <= 0x1BFF)
                || parentNode.var_Index >= 0x2000)
            {
                if (node.var_SubIndex > 0)
                {
                    ContextMenu mappingMenu = new ContextMenu();
                    MenuItem removeMappingItem = new MenuItem();
                    removeMappingItem.Text = "Remove this Mapping Variable";
                    removeMappingItem.Click += new EventHandler(mainForm.Menu_Remove_Node_Click);
                    mappingMenu.MenuItems.Add(removeMappingItem);
                    node.ContextMenu = mappingMenu;
                    return;
                }
                node.ContextMenu = null;
            }
        }
   
        //Display in the CanOpen Editor
        public void CreateObjDict(CanTreeNode ObjDictNode)
        {
            // Clearing first lets the same root be rebuilt without duplicate segments. The method
            // then builds the fixed skeleton: basic data types, the four record types 0x20–0x23,
            // the segments with their add-menus, and the mandatory objects 0x1000, 0x1001 and
            // 0x1018. mainForm has to be set, since its handlers are wired to the menus.
            ObjDictNode.Nodes.Clear();
            CanTreeNode tmpnode;
            // Each basic type gets its decimal index as Name ("1" here, "27" for UNSIGNED64 at
            // 0x1B). The loop after the data type segment finds the types by that name and marks
            // them as VAR, with their own index as data type.
            CanTreeNode boolean = new CanTreeNode("0001-BOOLEAN");
            boolean.nodeType = CanTreeNode.treeNodeType.main_index;
            boolean.var_Index = 0x00000001;
            boolean.Name = boolean.var_Index.ToString();
           
            CanTreeNode Integer8 = new CanTreeNode("0002-INTEGER8");
            Integer8.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer8.var_Index = 0x0002;
            Integer8.Name = Integer8.var_Index.ToString();
            

            CanTreeNode Integer16 = new CanTreeNode("0003-INTEGER16");
            Integer16.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer16.var_Index = 0x0003;
            Integer16.Name = Integer16.var_Index.ToString();
            
            CanTreeNode Integer32 = new CanTreeNode("0004-INTEGER32");
            Integer32.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer32.var_Index = 0x0004;
            Integer32.Name = Integer32.var_Index.ToString();
            

            CanTreeNode Unsigned8 = new CanTreeNode("0005-UNSIGNED8");
            Unsigned8.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned8.var_Index = 0x0005;
            Unsigned8.Name = Unsigned8.var_Index.ToString();
            

            CanTreeNode Unsigned16 = new CanTreeNode("0006-UNSIGNED16");
            Unsigned16.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned16.var_Index = 0x0006;
            Unsigned16.Name = Unsigned16.var_Index.ToString();
            

            CanTreeNode Unsigned32 = new CanTreeNode("0007-UNSIGNED32");
            Unsigned32.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned32.var_Index = 0x0007;
            Unsigned32.Name = Unsigned32.var_Index.ToString();
           

            CanTreeNode Real32 = new CanTreeNode("0008-REAL32");
            Real32.nodeType = CanTreeNode.treeNodeType.main_index;
            Real32.var_Index = 0x0008;
            Real32.Name = Real32.var_Index.ToString();
      

            CanTreeNode Visible_String = new CanTreeNode("0009-VISIBLE_STRING");
            Visible_String.nodeType = CanTreeNode.treeNodeType.main_index;
            Visible_String.var_Index = 0x0009;
            Visible_String.Name = Visible_String.var_Index.ToString();
       
            CanTreeNode Integer24 = new CanTreeNode("0010-INTEGER24");
            Integer24.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer24.var_Index = 0x0010;
            Integer24.Name = Integer24.var_Index.ToString();
         

            CanTreeNode Integer40 = new CanTreeNode("0012-INTEGER40");
            Integer40.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer40.var_Index = 0x0012;
            Integer40.Name = Integer40.var_Index.ToString();
       

            CanTreeNode Integer48 = new CanTreeNode("0013-INTEGER48");
            Integer48.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer48.var_Index = 0x0013;
            Integer48.Name = Integer48.var_Index.ToString();
          

            CanTreeNode Integer56 = new CanTreeNode("0014-INTEGER56");
            Integer56.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer56.var_Index = 0x0014;
            Integer56.Name = Integer56.var_Index.ToString();
          

            CanTreeNode Integer64 = new CanTreeNode("0015-INTEGER64");
            Integer64.nodeType = CanTreeNode.treeNodeType.main_index;
            Integer64.var_Index = 0x0015;
            Integer64.Name = Integer64.var_Index.ToString();
         

            CanTreeNode Real64 = new CanTreeNode("0011-REAL64");
            Real64.nodeType = CanTreeNode.treeNodeType.main_index;
            Real64.var_Index = 0x0011;
            Real64.Name =Real64.var_Index.ToString();
         

            CanTreeNode Unsigned24 = new CanTreeNode("0016-UNSIGNED24");
            Unsigned24.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned24.var_Index = 0x0016;
            Unsigned24.Name = Unsigned24.var_Index.ToString();
          

            CanTreeNode Unsigned40 = new CanTreeNode("0018-UNSIGNED40");
            Unsigned40.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned40.var_Index = 0x0018;
            Unsigned40.Name = Unsigned40.var_Index.ToString();
            

            CanTreeNode Unsigned48 = new CanTreeNode("0019-UNSIGNED48");
            Unsigned48.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned48.var_Index = 0x0019;
            Unsigned48.Name = Unsigned48.var_Index.ToString();
        
            CanTreeNode Unsigned56 = new CanTreeNode("001A-UNSIGNED56");
            Unsigned56.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned56.var_Index =0x001A;
            Unsigned56.Name = Unsigned56.var_Index.ToString();
          

            CanTreeNode Unsigned64 = new CanTreeNode("001B-UNSIGNED64");
            Unsigned64.nodeType = CanTreeNode.treeNodeType.main_index;
            Unsigned64.var_Index = 0x001B;
            Unsigned64.Name = Unsigned64.var_Index.ToString();

            //PDO Comm Cfg
            CanTreeNode PDO_COMM_PARAM = new CanTreeNode("0020-PDO_COMM_PAR");
            // Record type 0x20 lists the entries of a PDO communication object: count, COB-ID,
            // transmission type, inhibit time, compatibility entry and event timer. As with the
            // other record types, its data type field holds its own index.
            PDO_COMM_PARAM.nodeType = CanTreeNode.treeNodeType.main_index;
            PDO_COMM_PARAM.var_Type = Objdict.RECORD;
            PDO_COMM_PARAM.var_DataType = 0x0020;
            PDO_COMM_PARAM.var_Index = 0x20;
            

            CanTreeNode var_number = new CanTreeNode("000-" + "Number of Entries");
            var_number.nodeType = CanTreeNode.treeNodeType.subindex;
            var_number.var_SubIndex = 0;
            var_number.var_Index = PDO_COMM_PARAM.var_Index;
            var_number.var_Name = "Number of Entries";
            var_number.var_DataType = (int)Objdict.DataType.UNSIGNED8;


            CanTreeNode cob_id = new CanTreeNode("001-COB-ID");
            cob_id.nodeType = CanTreeNode.treeNodeType.subindex;
            cob_id.var_Index = PDO_COMM_PARAM.var_Index;
            cob_id.var_SubIndex = 1;
            cob_id.var_DataType = (int)Objdict.DataType.UNSIGNED32;


            CanTreeNode transmiss_type = new CanTreeNode("002-Transmission Type");
            transmiss_type.nodeType = CanTreeNode.treeNodeType.subindex;
            transmiss_type.var_Index = PDO_COMM_PARAM.var_Index;
            transmiss_type.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            transmiss_type.var_SubIndex = 2;
           


            CanTreeNode inhibit_time = new CanTreeNode("003-Inhibit Time");
            inhibit_time.var_Index = PDO_COMM_PARAM.var_Index;
            inhibit_time.nodeType = CanTreeNode.treeNodeType.subindex;
            inhibit_time.var_SubIndex = 3;
            inhibit_time.var_DataType = (int)Objdict.DataType.UNSIGNED16;


            CanTreeNode compatibility = new CanTreeNode("004-Compatibility Entry");
            compatibility.var_Index = PDO_COMM_PARAM.var_Index;
            compatibility.nodeType = CanTreeNode.treeNodeType.subindex;
            compatibility.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            compatibility.var_SubIndex = 4;
            

            CanTreeNode event_time = new CanTreeNode("005-Event Timer");
            event_time.var_Index = PDO_COMM_PARAM.var_Index;
            event_time.nodeType = CanTreeNode.treeNodeType.subindex;
            event_time.var_SubIndex = 5;
            event_time.var_DataType = (int)Objdict.DataType.UNSIGNED16;
           


            PDO_COMM_PARAM.Nodes.Add(var_number);
            PDO_COMM_PARAM.Nodes.Add(cob_id);
            PDO_COMM_PARAM.Nodes.Add(transmiss_type);
            PDO_COMM_PARAM.Nodes.Add(inhibit_time);
            PDO_COMM_PARAM.Nodes.Add(compatibility);
            PDO_COMM_PARAM.Nodes.Add(event_time);

            //PDO Map
            CanTreeNode PDO_Mapping = new CanTreeNode("0021-PDO_Mapping");
            PDO_Mapping.nodeType = CanTreeNode.treeNodeType.main_index;
            PDO_Mapping.var_Index = 0x21;
            PDO_Mapping.var_Name = "PDO_Mapping";
            PDO_Mapping.var_Type = Objdict.RECORD;
            PDO_Mapping.var_DataType = 0x21;
            PDO_Mapping.Name = PDO_Mapping.var_Index.ToString();
            

            var_number = new CanTreeNode("000-" + "Number of Entries");
            var_number.nodeType = CanTreeNode.treeNodeType.subindex;
            var_number.var_SubIndex = 0;
            var_number.var_Index = PDO_Mapping.var_Index;
            var_number.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            PDO_Mapping.Nodes.Add(var_number);
            


            // The mapping record gets 64 UNSIGNED32 entries, sub-indexes 1 to 64, with three-digit
            // hex prefixes. For example, i = 9 gives sub-index 10 and the text "00A-map".
            CanTreeNode[] map = new CanTreeNode[64];

            for (byte i = 0; i < 64; ++i)
            {
                map[i] = new CanTreeNode(string.Format("{0:X3}", (i + 1)) + "-" + "map");
                map[i].nodeType = CanTreeNode.treeNodeType.subindex;

                map[i].var_SubIndex = (byte)(i + 1);
                map[i].var_DataType = (int)Objdict.DataType.UNSIGNED32;
                map[i].var_Index = PDO_Mapping.var_Index;
                PDO_Mapping.Nodes.Add(map[i]);
            }
         

            //SDO Comm Cfg
            CanTreeNode SDO_COMM_PARAM = new CanTreeNode("0022-SDO_COMM_PAR");
            // Record type 0x22 holds the count and the two SDO COB-IDs. Its three entries receive
            // their index only after all of them are built.
            SDO_COMM_PARAM.nodeType = CanTreeNode.treeNodeType.main_index;
            SDO_COMM_PARAM.var_Index = 0x22;
            SDO_COMM_PARAM.var_Type = Objdict.RECORD;
            SDO_COMM_PARAM.var_DataType = 0x22;
           

            CanTreeNode var_SdoNum = new CanTreeNode("000-" + "Number of Entries");
            var_SdoNum.nodeType = CanTreeNode.treeNodeType.subindex;
            var_SdoNum.var_SubIndex= 0;
              var_SdoNum.var_DataType= (int)Objdict.DataType.UNSIGNED8;
            

            CanTreeNode vCOB_ID_Req = new CanTreeNode("001-" + "COB-ID Req");
            vCOB_ID_Req.nodeType = CanTreeNode.treeNodeType.subindex;
			 vCOB_ID_Req.var_SubIndex =1;
              vCOB_ID_Req.var_DataType= (int)Objdict.DataType.UNSIGNED32;
            

            CanTreeNode vCOB_ID_Res = new CanTreeNode("002-" + "COB-ID Res");
            vCOB_ID_Res.nodeType = CanTreeNode.treeNodeType.subindex;
			 vCOB_ID_Res.var_SubIndex =2;
              vCOB_ID_Res.var_DataType= (int)Objdict.DataType.UNSIGNED32;

              var_SdoNum.var_Index = SDO_COMM_PARAM.var_Index;
              vCOB_ID_Req.var_Index = SDO_COMM_PARAM.var_Index;
			 vCOB_ID_Res.var_Index = SDO_COMM_PARAM.var_Index;

            SDO_COMM_PARAM.Nodes.Add(var_SdoNum);
            SDO_COMM_PARAM.Nodes.Add(vCOB_ID_Req);
            SDO_COMM_PARAM.Nodes.Add(vCOB_ID_Res);
         




            
            //Identity
            CanTreeNode Identity = new CanTreeNode("0023-IDENTITY");
            // Record type 0x23 lists the four identity fields. Object 0x1018, further down, uses
            // 0x23 as its data type.
            Identity.nodeType = CanTreeNode.treeNodeType.main_index;
            Identity.var_Index = 0x0023;
            Identity.var_Type = Objdict.RECORD;
            Identity.var_DataType = 0x0023;
            

            CanTreeNode PDO_var_number = new CanTreeNode("000-" + "Number of Entries");
            PDO_var_number.nodeType = CanTreeNode.treeNodeType.subindex;
            PDO_var_number.var_SubIndex = 0;
            PDO_var_number.var_DataType = (int)Objdict.DataType.UNSIGNED8;


            CanTreeNode vendorID = new CanTreeNode("001-" + "Vendor ID");
            vendorID.nodeType = CanTreeNode.treeNodeType.subindex;
            vendorID.var_SubIndex = 1;
            vendorID.var_DataType = (int)Objdict.DataType.UNSIGNED32;


            CanTreeNode productCode = new CanTreeNode("002-" + "Product Code");
            productCode.nodeType = CanTreeNode.treeNodeType.subindex;
            productCode.var_SubIndex = 2;
            productCode.var_DataType = (int)Objdict.DataType.UNSIGNED32;


            CanTreeNode revisionNumber = new CanTreeNode("003-" + "Revision Number");
            revisionNumber.nodeType = CanTreeNode.treeNodeType.subindex;
            revisionNumber.var_SubIndex = 3;
            revisionNumber.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            

            CanTreeNode serialNumber = new CanTreeNode("004-" + "Serial Number");
            serialNumber.nodeType = CanTreeNode.treeNodeType.subindex;
            serialNumber.var_SubIndex = 4;
            serialNumber.var_DataType = (int)Objdict.DataType.UNSIGNED32;

            PDO_var_number.var_Index = Identity.var_Index;
            vendorID.var_Index = Identity.var_Index;
            productCode.var_Index = Identity.var_Index;
            revisionNumber.var_Index = Identity.var_Index;
            serialNumber.var_Index = Identity.var_Index;

            Identity.Nodes.Add(PDO_var_number);
            Identity.Nodes.Add(vendorID);
            Identity.Nodes.Add(productCode);
            Identity.Nodes.Add(revisionNumber);
            Identity.Nodes.Add(serialNumber);
            

            //data type segment
            #region data type segment

            node_DateType = new CanTreeNode("Data Type");
            // The segment Names are the keys GetSegMenetNode looks up. Renaming one would make
            // lookups for its whole index range miss.
            node_DateType.Name = "Data_Type";
            node_DateType.ContextMenu = new ContextMenu();
            MenuItem newDataTypeItem = new MenuItem();
            newDataTypeItem.Text = "Create New Data Type";
            newDataTypeItem.Click += new EventHandler(mainForm.menuNewDataType);
            node_DateType.ContextMenu.MenuItems.Add(newDataTypeItem);
            node_DateType.nodeType = CanTreeNode.treeNodeType.segment;

            node_DateType.Nodes.Add(boolean);
            node_DateType.Nodes.Add(Integer8);
            node_DateType.Nodes.Add(Integer16);
            node_DateType.Nodes.Add(Integer32);
            node_DateType.Nodes.Add(Unsigned8);
            node_DateType.Nodes.Add(Unsigned16);
            node_DateType.Nodes.Add(Unsigned32);
            node_DateType.Nodes.Add(Real32);
            node_DateType.Nodes.Add(Visible_String);
            node_DateType.Nodes.Add(Integer24);
            node_DateType.Nodes.Add(Integer40);
            node_DateType.Nodes.Add(Integer48);
            node_DateType.Nodes.Add(Integer56);
            node_DateType.Nodes.Add(Integer64);
            node_DateType.Nodes.Add(Real64);
            node_DateType.Nodes.Add(Unsigned24);
            node_DateType.Nodes.Add(Unsigned40);
            node_DateType.Nodes.Add(Unsigned48);
            node_DateType.Nodes.Add(Unsigned56);
            node_DateType.Nodes.Add(Unsigned64);
            node_DateType.Nodes.Add(PDO_COMM_PARAM);
            node_DateType.Nodes.Add(PDO_Mapping);
            node_DateType.Nodes.Add(SDO_COMM_PARAM);
            node_DateType.Nodes.Add(Identity);


            // Only the names 0 to 27 are tried, which covers the basic types 0x01–0x1B. The record
            // types 0x20–0x23 lie outside the loop and keep RECORD as their type.
            for (int i = 0; i <= 27; i++)
            {
                tmpnode = node_DateType.GetChildNodeByName(i.ToString());
                if (tmpnode != null)
                {
                    tmpnode.var_Type = Objdict.VAR;
                    tmpnode.var_DataType = tmpnode.var_Index;
                }
            }
            #endregion

            //communicaiton Parameter segment
            #region Communication Parameters

            node_ComParam = new CanTreeNode("Communication Parameters");
            node_ComParam.nodeType = CanTreeNode.treeNodeType.segment;
            node_ComParam.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem tlsm = new ToolStripMenuItem("Set Communication Parameters");
            tlsm.Click += new EventHandler(mainForm.menuAddCommunition_Click);
            node_ComParam.ContextMenuStrip.Items.Add(tlsm);
            node_ComParam.Name = "Communication_Parameters";

            #endregion

            //SDO Rarameter segment
            #region SDO Parameters

            node_SDOParam = new CanTreeNode("SDO Parameters");
            node_SDOParam.nodeType = CanTreeNode.treeNodeType.segment;
          
            node_SDOParam.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem newSSDOItem = new ToolStripMenuItem("Add SDO Server");
            ToolStripMenuItem newCSDOItem = new ToolStripMenuItem("Add SDO Client");
            newSSDOItem.Click += new EventHandler(mainForm.menuAddSSDO_Click);
            newCSDOItem.Click += new EventHandler(mainForm.menuAddCSDO_Click);
            node_SDOParam.ContextMenuStrip.Items.Add(newSSDOItem);
            node_SDOParam.ContextMenuStrip.Items.Add(newCSDOItem);
            node_SDOParam.Name = "SDO_Parameters";
            #endregion

            //RPDO Rarameter segment
            #region RPDO Parameters     
            node_RPDOParam = new CanTreeNode("RPDO Parameters");
            node_RPDOParam.nodeType = CanTreeNode.treeNodeType.segment;
            node_RPDOParam.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem newRpdoToolStripMenuItem = new ToolStripMenuItem("Add Receive PDO");
            newRpdoToolStripMenuItem.Click += new EventHandler(mainForm.menuAddRPDO_Click);
            node_RPDOParam.ContextMenuStrip.Items.Add(newRpdoToolStripMenuItem);
            node_RPDOParam.Name = "RPDO_Parameters";
            #endregion

            // The mapping segment wires the same mainForm handler as the RPDO parameter segment,
            // so both menus lead to the same action. The TPDO pair below follows the same pattern.
            node_RPDOMapping = new CanTreeNode("RPDO Mapping");
            node_RPDOMapping.nodeType = CanTreeNode.treeNodeType.segment;
            node_RPDOMapping.ContextMenuStrip = new ContextMenuStrip();
            newRpdoToolStripMenuItem = new ToolStripMenuItem("Add Receive PDO");
            newRpdoToolStripMenuItem.Click += new EventHandler(mainForm.menuAddRPDO_Click);
            node_RPDOMapping.ContextMenuStrip.Items.Add(newRpdoToolStripMenuItem);
            node_RPDOMapping.Name = "RPDO_Mapping";
        
            //TPDO Rarameter segment
            #region TPDO Parameters            
            node_TPDOParam = new CanTreeNode("TPDO Parameters");
            node_TPDOParam.nodeType = CanTreeNode.treeNodeType.segment;
            node_TPDOParam.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem newTpdoToolStripMenuItem = new ToolStripMenuItem("Add transmit PDO");
            newTpdoToolStripMenuItem.Click += new EventHandler(mainForm.menuAddTPDO_Click);
            node_TPDOParam.ContextMenuStrip.Items.Add(newTpdoToolStripMenuItem);
            node_TPDOParam.Name = "TPDO_Parameters";
   
            node_TPDOMapping = new CanTreeNode("TPDO Mapping");
            node_TPDOMapping.nodeType = CanTreeNode.treeNodeType.segment;
            node_TPDOMapping.ContextMenuStrip = new ContextMenuStrip();
            newTpdoToolStripMenuItem = new ToolStripMenuItem("Add transmit PDO");
            newTpdoToolStripMenuItem.Click += new EventHandler(mainForm.menuAddTPDO_Click);
            node_TPDOMapping.ContextMenuStrip.Items.Add(newTpdoToolStripMenuItem);
            node_TPDOMapping.Name = "TPDO_Mapping";            
 
            #endregion

            //Manufacture segment
            #region Manufacture Segment
            node_Manu = new CanTreeNode("Manufacture Segment");
            node_Manu.nodeType = CanTreeNode.treeNodeType.segment;
            node_Manu.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem newMem = new ToolStripMenuItem("Add Mapping Variable");
            newMem.Click += new EventHandler(mainForm.menuAddMapping_Click);
            node_Manu.ContextMenuStrip.Items.Add(newMem);
            node_Manu.Name = "Manufacture_Segment";
			
            #endregion

            //Device profile segment
            #region Device profile Segment
            node_DeviceProfile = new CanTreeNode("Device Profile Segment");
            node_DeviceProfile.nodeType = CanTreeNode.treeNodeType.segment;
            node_DeviceProfile.Name = "Device_Profile_Segment";
            node_DeviceProfile.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem import401 = new ToolStripMenuItem("Import DS-401");
            import401.Click += new EventHandler(mainForm.menuImport401_Click);
            node_DeviceProfile.ContextMenuStrip.Items.Add(import401);
            #endregion

            //Interface Segment
            #region Interface Segment
            node_InterFace = new CanTreeNode("Interface Segment");
            node_InterFace.Name = "Interface_Segment";
            node_InterFace.nodeType = CanTreeNode.treeNodeType.segment;

            // The mandatory objects 0x1000, 0x1001 and 0x1018 live in the communication segment.
            // ExportEDSFile lists exactly these three under [MandatoryObjects] and leaves them out
            // of [OptionalObjects].
            CanTreeNode device_Type = new CanTreeNode("1000-Device Type");
            device_Type.nodeType = CanTreeNode.treeNodeType.main_index;
            device_Type.var_Index = 0x1000;
            device_Type.var_Name = "Device Type";
            device_Type.var_Type = Objdict.VAR;
            device_Type.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            CanTreeNode device_Type_0 = new CanTreeNode("000" + "-" + device_Type.var_Name);
            device_Type_0.nodeType = CanTreeNode.treeNodeType.subindex;
            device_Type_0.var_SubIndex = 0;
            // Each mandatory entry is read-only with value 0, except the identity count, which
            // starts at 4 for its four fields.
            device_Type_0.var_Value = 0;
            device_Type_0.var_Access = Objdict.Access.Read_Only;
            device_Type_0.var_Index = 0x1000;
            device_Type_0.var_Type = Objdict.VAR;
            device_Type_0.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            device_Type_0.Name = "0";

            device_Type.Nodes.Add(device_Type_0);


            CanTreeNode error_Register = new CanTreeNode("1001-Error Register");
            error_Register.nodeType = CanTreeNode.treeNodeType.main_index;
            error_Register.var_Index = 0x1001;
            CanTreeNode error_Register_0 = new CanTreeNode("000" + "-" + "Error Register");
            error_Register_0.nodeType = CanTreeNode.treeNodeType.subindex;
            error_Register_0.var_SubIndex = 0;
            error_Register_0.var_Value = 0;
            error_Register_0.var_Name = "Error Register";
            error_Register_0.var_Access = Objdict.Access.Read_Only;
            error_Register_0.var_Index = 0x1001;
            error_Register_0.var_Type = Objdict.VAR;
            error_Register_0.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            error_Register_0.var_PdoMapping = 0;

            error_Register.Nodes.Add(error_Register_0);

            CanTreeNode identi = new CanTreeNode("1018-Identity");
            identi.nodeType = CanTreeNode.treeNodeType.main_index;
            identi.var_Index = 0x1018;
            identi.var_Type = Objdict.RECORD;
            identi.var_DataType = 0x23;
            identi.var_Name = "Identity";
            CanTreeNode identi_0 = new CanTreeNode("000-" + "Number of Entries");
            identi_0.nodeType = CanTreeNode.treeNodeType.subindex;
            identi_0.var_SubIndex = 0;
            identi_0.var_Value = 4;
            identi_0.var_Index = 0x1018;
            identi_0.var_Access = Objdict.Access.Read_Only;
            identi_0.var_Type = Objdict.VAR;
            identi_0.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            identi_0.Name = identi_0.var_SubIndex.ToString();

            CanTreeNode identi_1 = new CanTreeNode("001" + "-" + "Vendor ID");
            identi_1.nodeType = CanTreeNode.treeNodeType.subindex;
            identi_1.var_SubIndex = 1;
            identi_1.var_Index = 0x1018;
            identi_1.var_Access = Objdict.Access.Read_Only;
            identi_1.var_Type = Objdict.VAR;
            identi_1.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            identi_1.Name = identi_1.var_SubIndex.ToString();

            CanTreeNode identi_2 = new CanTreeNode("002" + "-" + "Produce Code");
            identi_2.nodeType = CanTreeNode.treeNodeType.subindex;
            identi_2.var_SubIndex = 2;
            identi_2.var_Index = 0x1018;
            identi_2.var_Access = Objdict.Access.Read_Only;
            identi_2.var_Type = Objdict.VAR;
            identi_2.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            identi_2.Name = identi_2.var_SubIndex.ToString();

            CanTreeNode identi_3 = new CanTreeNode("003" + "-" + "Revision number");
            identi_3.nodeType = CanTreeNode.treeNodeType.subindex;
            identi_3.var_SubIndex = 3;
            identi_3.var_Index = 0x1018;
            identi_3.var_Access = Objdict.Access.Read_Only;
            identi_3.var_Type = Objdict.VAR;
            identi_3.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            identi_3.Name = identi_3.var_SubIndex.ToString();

            CanTreeNode identi_4 = new CanTreeNode("004" + "-" + "Serial number");
            identi_4.nodeType = CanTreeNode.treeNodeType.subindex;
            identi_4.var_SubIndex = 4;
            identi_4.var_Index = 0x1018;
            identi_4.var_Access = Objdict.Access.Read_Only;
            identi_4.var_Type = Objdict.VAR;
            identi_4.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            identi_4.Name = identi_4.var_SubIndex.ToString();


            identi.Nodes.Add(identi_0);
            identi.Nodes.Add(identi_1);
            identi.Nodes.Add(identi_2);
            identi.Nodes.Add(identi_3);
            identi.Nodes.Add(identi_4);
            // These are added in index order: 0x1000, 0x1001, 0x1018. The NewPortInfo overload
            // inserts its optional objects by position into this list and depends on that order.
            node_ComParam.Nodes.Add(device_Type);
            node_ComParam.Nodes.Add(error_Register);
            node_ComParam.Nodes.Add(identi);


            #endregion

            // Marking the root as portRoot makes ShowNodeView show the port settings view for it.
            ObjDictNode.nodeType = CanTreeNode.treeNodeType.portRoot;
            // Nine segments go under the root, in index order. node_InterFace is built above but
            // is not added here.
            ObjDictNode.Nodes.AddRange(new System.Windows.Forms.TreeNode[] { 
												  node_DateType,
												  node_ComParam,
												  node_SDOParam,
												   node_RPDOParam,
                                                   node_RPDOMapping,
                                                  node_TPDOParam,
                                                  node_TPDOMapping,
												  node_Manu,
                                                  node_DeviceProfile});
 
            
        }

        public void CreateObjDict(CanTreeNode ObjDictNode,NewPortInfo infor)
        {
            // Builds the skeleton first. Everything below adds to it and reads node_ComParam,
            // current_CanPort and mainForm, which CreateCanPort sets before calling.
            CreateObjDict(ObjDictNode);
           
            // With node guarding, 0x100C and 0x100D are inserted just before the segment's last
            // node, 0x1018. So [1000,1001,1018] becomes [1000,1001,100C,1018] and then
            // [1000,1001,100C,100D,1018], keeping index order.
            if (infor.netWorkManager == Objdict.NetWorkManger.NodeGuard)
            {
                // These optional objects get a main node with no object type and one read-write
                // UNSIGNED32 entry at sub-index 0. With one child, WriteEDSFile writes the entry's
                // keys straight under the main section header.
                CanTreeNode guardTime = new CanTreeNode();
                guardTime.nodeType = CanTreeNode.treeNodeType.main_index;
                guardTime.var_Index = 0x100C;
                guardTime.var_Name = "Guard Time";
                guardTime.Text = string.Format("{0:X4}-", guardTime.var_Index) + guardTime.var_Name;
                guardTime.Name = guardTime.var_Index.ToString();
                node_ComParam.Nodes.Insert(node_ComParam.Nodes.Count - 1, guardTime);
                
                
                CanTreeNode guardTime_0 = new CanTreeNode("000" + "-" + "Guard Time");
                guardTime_0.nodeType = CanTreeNode.treeNodeType.subindex;
                guardTime_0.var_Access = Objdict.Access.Read_Write;
                guardTime_0.var_Name = "Guard Time";
                guardTime_0.var_Index = 0x100C;
                guardTime_0.var_SubIndex = 0;
                guardTime_0.var_Access = Objdict.Access.Read_Write;              guardTime_0.var_Type=Objdict.VAR;
                guardTime_0.var_DataType = (int)Objdict.DataType.UNSIGNED32;
                guardTime.Nodes.Add(guardTime_0);

                guardTime = new CanTreeNode();
                guardTime.nodeType = CanTreeNode.treeNodeType.main_index;
                guardTime.var_Index = 0x100D;
                guardTime.var_Name = "Life Time Factor";
                guardTime.Text = string.Format("{0:X4}-", guardTime.var_Index) + guardTime.var_Name;
                guardTime.Name = guardTime.var_Index.ToString();
                node_ComParam.Nodes.Insert(node_ComParam.Nodes.Count - 1, guardTime);

                guardTime_0 = new CanTreeNode("000" + "-" + "Life Time Factor");
                guardTime_0.nodeType = CanTreeNode.treeNodeType.subindex;
                guardTime_0.var_Access = Objdict.Access.Read_Write;
                guardTime_0.var_Name = "Life Time Factor";
                guardTime_0.var_Index = 0x100D;
                guardTime_0.var_SubIndex = 0;
                guardTime_0.var_Access = Objdict.Access.Read_Write; guardTime_0.var_Type = Objdict.VAR;
                guardTime_0.var_DataType = (int)Objdict.DataType.UNSIGNED32;
                guardTime.Nodes.Add(guardTime_0);
            }
            // The SYNC objects 0x1005–0x1007 go in at fixed positions 2, 3 and 4, right after
            // 0x1001. With guarding, [1000,1001,100C,100D,1018] ends as
            // [1000,1001,1005,1006,1007,100C,100D,1018]; without it, as
            // [1000,1001,1005,1006,1007,1018].
            if (infor.isGenSYNC)
            {
                CanTreeNode sync = new CanTreeNode();
                sync.nodeType = CanTreeNode.treeNodeType.main_index;
                sync.var_Index = 0x1005;
                sync.var_Name = "SYNC Cob ID";
                sync.Text = string.Format("{0:X4}-", sync.var_Index) + sync.var_Name;
                sync.Name = sync.var_Index.ToString();
                node_ComParam.Nodes.Insert(2, sync);
                CanTreeNode sync_0 = new CanTreeNode("000-" + "SYNC Cob ID");
                sync_0.nodeType = CanTreeNode.treeNodeType.subindex;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Name = "SYNC Cob ID";
                sync_0.var_Index = 0x1005;
                sync_0.var_SubIndex = 0;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Type =  Objdict.VAR;
                sync_0.var_DataType =  (int)Objdict.DataType.UNSIGNED32;
              
                sync.Nodes.Add(sync_0);

                sync = new CanTreeNode();
                sync.nodeType = CanTreeNode.treeNodeType.main_index;
                sync.var_Index = 0x1006;
                sync.var_Name = "Communication Cycle Period";
                sync.Text = string.Format("{0:X4}-", sync.var_Index) + sync.var_Name;
                sync.Name = sync.var_Index.ToString();
                node_ComParam.Nodes.Insert(3, sync);
                sync_0 = new CanTreeNode("000" + "-" + "Communication Cycle Period");
                sync_0.nodeType = CanTreeNode.treeNodeType.subindex;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Name = "Communication Cycle Period";
                sync_0.var_Index = 0x1006;
                sync_0.var_SubIndex = 0;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Type =  Objdict.VAR;
                sync_0.var_DataType =  (int)Objdict.DataType.UNSIGNED32;

                sync.Nodes.Add(sync_0);

                sync = new CanTreeNode();
                sync.nodeType = CanTreeNode.treeNodeType.main_index;
                sync.var_Index = 0x1007;
                sync.var_Name = "Synchronous Window Length";
                sync.Text = string.Format("{0:X4}-", sync.var_Index) + sync.var_Name;
                sync.Name = sync.var_Index.ToString();
                node_ComParam.Nodes.Insert(4, sync);
                sync_0 = new CanTreeNode("000" + "-" + "Synchronous Window Length");
                sync_0.nodeType = CanTreeNode.treeNodeType.subindex;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Name = "Synchronous Window Length";
                sync_0.var_Index = 0x1007;
                sync_0.var_SubIndex = 0;
                sync_0.var_Access = Objdict.Access.Read_Write;
                sync_0.var_Type =  Objdict.VAR;
                sync_0.var_DataType =  (int)Objdict.DataType.UNSIGNED32;

                sync.Nodes.Add(sync_0);
            }

            // Each Add_PDO call takes the next free index in its range, so three receive PDOs
            // become 0x1400, 0x1401 and 0x1402, each with its mapping object 0x200 higher.
            if (infor.RPDOCount > 0)
            {
                for (int i = 0; i < infor.RPDOCount; i++)
                {
                    Add_PDO(0);
                }
            }

            if (infor.TPDOCount > 0)
            {
                for (int i = 0; i < infor.TPDOCount; i++)
                {
                    Add_PDO(1);
                }
            }

            // Clients are added before servers. Add_SDO selects each new node in the configuration
            // tree, so the last SDO added stays selected.
            if (infor.SDOClientCount > 0)
            {
                for (int i = 0; i < infor.SDOClientCount; i++)
                {
                    Add_SDO(1);
                }
            }

            if (infor.SDOServerCount > 0)
            {
                for (int i = 0; i < infor.SDOServerCount; i++)
                {
                    Add_SDO(0);
                }
            }

          
       
        }

        //import an existing EDS file to the CANopen editor
        public void CreateObjDict(CanTreeNode ObjDictNode, string edsFileName)
        {
            // Imports an EDS file over a fresh skeleton. Sections with a numeric index become main
            // index nodes, placed in index order in their segment; "sub" sections become entries
            // of the main index read just before them. current_CanPort and mainForm must be set,
            // which CreateCanPort does before calling.
            CreateObjDict(ObjDictNode);

					
                // Repaints the form before the long parse and then shows the progress bar. The bar
                // moves in fixed steps as object categories are met.
                mainForm.Update();
				mainForm.Refresh();			
            
		        mainForm.toolStripProgressBar1.Visible=true;
                mainForm.toolStripProgressBar1.Value=10;

            // The port name is the file name without folder and extension. For example
            // "C:\cfg\Motor.EDS" gives "Motor".
            ObjDictNode.Text = Path.GetFileNameWithoutExtension(edsFileName);

            // The port takes the file's base name, and the stored EDS path points at a file of
            // that name in an EDSFiles folder under the current directory: "Motor" gives "<current
            // dir>\EDSFiles\Motor.EDS". This replaces the path CreateCanPort set from the previous
            // name.
            current_CanPort.m_Name = ObjDictNode.Text;

            current_CanPort.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(@".\") + "EDSFiles\\" + current_CanPort.m_Name + ".EDS";

            // The reader is closed also when the import throws.
            using (StreamReader sr = File.OpenText(edsFileName))
            {
            string line;
            // IsDefault marks a "$NODEID+" default. It is reset at each DefaultValue key, so one
            // entry's flag never carries over to the next.
            bool IsDefault = false;
            // Loop invariant: line holds the next line not yet handled, or null at the end of the
            // file. The section parsers below stop on the next "[" header and leave it in line, so
            // that header is dispatched on the next pass without another read.
            line = sr.ReadLine();
            while (line!=null)
            {
                line = line.Trim();
                // Blank lines between sections are skipped here, including the "" that ends
                // [FileInfo] and [DeviceInfo].
                if (line == "")
                {
                    line = sr.ReadLine();
                    continue;
               }

                if (line.StartsWith("[") && line.EndsWith("]"))
                {
                    // [FileInfo] is read up to the next empty line, which leaves line as "" for
                    // the outer loop to skip. The section has to end with an empty line: at the
                    // end of the file ReadLine gives null, which differs from "", and the
                    // StartsWith call then throws. The using block still closes the reader.
                    if (line == "[FileInfo]")
                    {
                        while ((line = sr.ReadLine()) != "")
                        {
                            if (line.StartsWith("FileName"))
                            {

                            }
                            else if (line.StartsWith("FileVersion"))
                            {

                            }
                            else if (line.StartsWith("EDSVersion"))
                            {

                            }
                            else if (line.StartsWith("Description"))
                            {

                            }
                            else if (line.StartsWith("CreationTime"))
                            {

                            }
                            else if (line.StartsWith("CreationDate"))
                            {

                            }
                            else if (line.StartsWith("CreatedBy"))
                            {

                            }
                            else if (line.StartsWith("ModificationTime"))
                            {

                            }
                            else if (line.StartsWith("ModificationDate"))
                            {

                            }
                            else if (line.StartsWith("ModifiedBy"))
                            {

                            }
                        }

                    }
                    else if (line == "[DeviceInfo]")
                    {
                        // [DeviceInfo] is consumed in the same way, up to an empty line that has
                        // to be present.
                        while ((line = sr.ReadLine()) != "")
                        {
                            if (line.StartsWith("VendorName"))
                            {
                            }
                            else if (line.StartsWith("VendorNumber"))
                            {
                            }
                            else if (line.StartsWith("ProductNumber"))
                            {
                            }
                            else if (line.StartsWith("RevisionNumber"))
                            {

                            }
                            else if (line.StartsWith("OrderCode"))
                            {
                            }
                            else if (line.StartsWith("SimpleBootUpMaster"))
                            {

                            }
                            else if (line.StartsWith("SimpleBootUpSlave"))
                            {

                            }
                            else if (line.StartsWith("Granularity"))
                            {
                            }
                            else if (line.StartsWith("GroupMessaging"))
                            {
                            }
                            else if (line.StartsWith("NrOfRXPDO"))
                            {

                            }
                            else if (line.StartsWith("NrOfTXPDO"))
                            {

                            }
                            else if (line.StartsWith("LSS_Supported"))
                            {
                            }
                        }
                    }
                    else
                    {
                        CanTreeNode subNode;
                        // A header with "sub" after its first character is a sub-index section,
                        // such as "[1A00sub1F]". The hex digits from position 8 to the closing
                        // bracket give the sub-index: Substring(8, 11 − 9) is "1F", i.e. 31. These
                        // positions assume a four-digit index.
                        if (line.IndexOf("sub") > 0)
                        {
                            subNode = new CanTreeNode();
                            subNode.nodeType = CanTreeNode.treeNodeType.subindex;
                            // The entry belongs to CurrentTreeNode, the main index parsed last, so
                            // a sub section needs its main section earlier in the file.
                            subNode.var_Index = CurrentTreeNode.var_Index;
                            subNode.var_SubIndex = Convert.ToByte(line.Substring(8, line.Length - 9), 16);
                            subNode.Name = subNode.var_SubIndex.ToString();
                            subNode.var_Value = 0;

                            // Reads key=value lines until the next header and leaves that header
                            // in line for the outer loop. At the end of the file line becomes null
                            // and both loops end.
                            while ((line = sr.ReadLine()) != null)			 //saving the EDS sub usingIndexInfor
                            {
                                line = line.Trim();
                                if (line.StartsWith("["))
                                {
                                    break;
                                }
                                else if (line.StartsWith("ParameterName"))
                                {
                                    subNode.var_Name = line.Substring((line.IndexOf("=") + 1));
                                    subNode.Text = string.Format("{0:X3}", subNode.var_SubIndex) + "-" + subNode.var_Name;
                                }
                                else if (line.StartsWith("ObjectType"))
                                {
                                    // A value over two characters is taken only with a 0x or 0X
                                    // prefix, which Convert.ToInt32 with base 16 accepts, so "0x7"
                                    // gives 7. Values of one or two characters are read as
                                    // decimal. A longer value without a prefix, such as "007",
                                    // leaves the type unchanged.
                                    if (line.Substring(line.IndexOf("=") + 1).Length > 2)
                                    {
                                        if (line.Substring(line.IndexOf("=") + 1, 2) == "0x" || line.Substring(line.IndexOf("=") + 1, 2) == "0X")
                                        {
                                            subNode.var_Type = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1), 16);
                                        }
                                    }
                                    else
                                    {
                                        subNode.var_Type = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                    }

                                }
                                else if (line.StartsWith("DataType"))
                                {
                                    // Here only a lower-case "0x" prefix is accepted, and the
                                    // prefix is skipped before conversion: "DataType=0x0007" gives
                                    // 7.
                                    if (line.Substring(line.IndexOf("=") + 1).Length > 2)
                                    {
                                        if (line.Substring(line.IndexOf("=") + 1, 2) == "0x")
                                        {
                                            subNode.var_DataType = Convert.ToInt32(line.Substring(line.IndexOf("=") + 3), 16);
                                        }
                                    }
                                    else
                                    {
                                        subNode.var_DataType = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                    }

                                }
                                else if (line.StartsWith("DefaultValue"))
                                {
                                    // For "$NODEID+0x180", IsDefault is set, everything up to the
                                    // "+" is dropped, 0x180 = 384 is read and the port's node ID
                                    // is added, so node 5 gives 389 (0x185). Longer plain values
                                    // must pass IsNumber, an empty value gives 0, and one or two
                                    // characters are read as decimal. "$NODEID" without a "+"
                                    // keeps the value at 0 and so yields the node ID alone.
                                    IsDefault = false;
                                    string tmpstr = line.Substring(line.IndexOf("=") + 1);
                                    if (tmpstr.Length > 2)
                                    {
                                        if (tmpstr.Substring(0, 1) == "$")
                                        {
                                            IsDefault = true;
                                            tmpstr = tmpstr.Substring(tmpstr.IndexOf("+") + 1);
                                        }
                                        if (tmpstr.Substring(0, 2) == "0x" || tmpstr.Substring(0, 2) == "0X")
                                        {
                                            subNode.var_Value = Convert.ToInt64(tmpstr.Substring(2), 16);
                                        }
                                        else if (IsNumber(tmpstr))
                                        {
                                            subNode.var_Value = Convert.ToInt64(tmpstr);
                                        }
                                    }
                                    else if (tmpstr.Length == 0)
                                    {
                                        subNode.var_Value = 0;
                                    }
                                    else
                                    {
                                        subNode.var_Value = Convert.ToInt64(tmpstr);
                                    }
                                    if (IsDefault)
                                    {
                                        subNode.var_Value = Convert.ToUInt64(subNode.var_Value)+current_CanPort.m_nodeID;
                                    }
                                }
                                else if (line.StartsWith("AccessType"))
                                {

                                    // Access strings are "ro", "rw" and "rww" (both read-write)
                                    // and "Const". Any other text, "wo" included, leaves
                                    // Access.None.
                                    Objdict.Access acc = Objdict.Access.None;
                                    switch (line.Substring(line.IndexOf("=") + 1))
                                    {
                                        case "ro":
                                            acc = Objdict.Access.Read_Only;
                                            break;
                                        case "rw":
                                        case "rww":
                                            acc = Objdict.Access.Read_Write;
                                            break;
                                        case "Const":
                                            acc = Objdict.Access.Constant;
                                            break;
                                    }
                                    subNode.var_Access = acc;

                                }
                                else if (line.StartsWith("PDOMapping"))
                                {
                                    // PDOMapping is read as a decimal number. A non-numeric value
                                    // throws and ends the import.
                                    subNode.var_PdoMapping = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                }
                            }

                            // The entry is appended in file order, after any entries already under
                            // the main node.
                            CurrentTreeNode.Nodes.Add(subNode);

                            // For an array, the main node takes the entry's data type; with
                            // several entries, the last one read wins.
                            if (CurrentTreeNode.var_Type == (int)Objdict.TreeNodeType.array)
                            {
                                CurrentTreeNode.var_DataType = subNode.var_DataType;
                            }
                        }
                        else if (IsNumber(line.Substring(1, 1)))
                        {
                            bool isRoot = false;
                            CanTreeNode mainIndexNode = new CanTreeNode();
                            // CurrentTreeNode is set before the section is read, so the "sub"
                            // sections that follow attach to this node. If the section is skipped
                            // below, CurrentTreeNode still points at this detached node, and its
                            // sub sections go to a node that never enters the tree.
                            CurrentTreeNode = mainIndexNode;
                            mainIndexNode.nodeType = CanTreeNode.treeNodeType.main_index;
                            // The hex text between the brackets is the index.
                            mainIndexNode.var_Index = Convert.ToUInt16(line.Substring(1, line.Length - 2), 16);
                            mainIndexNode.Name = mainIndexNode.var_Index.ToString();
                            // An index outside every segment (0x1F80, say) has no place in the tree;
                            // its section is skipped.
                            if (GetSegMenetNode(mainIndexNode.var_Index) == null)
                            {
                                line = sr.ReadLine();
                                continue;
                            }
                            mainIndexNode.ContextMenuStrip = new ContextMenuStrip();
                            // Counts the communication objects on the port. The progress bar jumps
                            // to a fixed value per category rather than tracking the position in
                            // the file.
                            if (CurrentTreeNode.var_Index >= 0x1200 && CurrentTreeNode.var_Index <= 0x127F)
                            {
                                mainForm.toolStripProgressBar1.Value = 20;
                                current_CanPort.sdoServerCount++;
                            }
                            else if (CurrentTreeNode.var_Index >= 0x1280 && CurrentTreeNode.var_Index <= 0x12ff)
                            {
                                mainForm.toolStripProgressBar1.Value = 40;
                                current_CanPort.sdoClientCount++;
                            }
                            else if ((CurrentTreeNode.var_Index >= 0x1400) && CurrentTreeNode.var_Index <= 0x15ff)
                            {
                                mainForm.toolStripProgressBar1.Value = 60;
                                current_CanPort.rPDOCount++;
                            }
                            else if (CurrentTreeNode.var_Index >= 0x1800 && CurrentTreeNode.var_Index <= 0x19FF)
                            {
                                mainForm.toolStripProgressBar1.Value = 80;
                                current_CanPort.tPDOCount++;
                            }

                            // PDO parameter objects (0x1400–0x15FF, 0x1800–0x19FF) get "PDO
                            // Parameter Configuration", and mapping objects (0x1600–0x17FF,
                            // 0x1A00–0x1BFF) get "Add Mapping Variable"; both also get a remove
                            // item. SDO objects and objects in 0x2000–0x5FFF get only a remove
                            // item.
                            if (CurrentTreeNode.var_Index >= 0x1400 && CurrentTreeNode.var_Index <= 0x1BFF)
                            {
                                if (CurrentTreeNode.var_Index <= 0x15ff || (CurrentTreeNode.var_Index >= 0x1800 && CurrentTreeNode.var_Index <= 0x19ff))
                                {
                                    ToolStripMenuItem menuConfigPDOPara = new ToolStripMenuItem("PDO Parameter Configuration");
                                    menuConfigPDOPara.Click += new EventHandler(menu_ConfigPDOParameter_Click);
                                    mainIndexNode.ContextMenuStrip.Items.Add(menuConfigPDOPara);
                                }
                                else
                                {
                                    ToolStripMenuItem addMapping = new ToolStripMenuItem("Add Mapping Variable");
                                    addMapping.Click += new EventHandler(menu_Add_SubIndex_Click);
                                    mainIndexNode.ContextMenuStrip.Items.Add(addMapping);
                                }
                                ToolStripMenuItem removePDO = new ToolStripMenuItem("Remove this PDO");
                                removePDO.Click += new EventHandler(menu_Remove_Click);
                                mainIndexNode.ContextMenuStrip.Items.Add(removePDO);
                            }
                            else if (CurrentTreeNode.var_Index >= 0x1200 && CurrentTreeNode.var_Index <= 0x12FF)
                            {
                                ToolStripMenuItem removePDO = new ToolStripMenuItem("Remove this SDO");
                                removePDO.Click += new EventHandler(menu_Remove_Click);
                                mainIndexNode.ContextMenuStrip.Items.Add(removePDO);
                            }
                            else if (CurrentTreeNode.var_Index >= 0x2000 && CurrentTreeNode.var_Index < 0x6000)
                            {
                                ToolStripMenuItem removePDO = new ToolStripMenuItem("Remove this Mapping");
                                removePDO.Click += new EventHandler(menu_Remove_Click);
                                mainIndexNode.ContextMenuStrip.Items.Add(removePDO);
                            }
                            // An object already in the tree with this index, such as the
                            // skeleton's 0x1000, 0x1001 or 0x1018, is removed. The file's version
                            // then replaces it instead of appearing twice.
                            if (GetIndexNode(mainIndexNode.var_Index) != null)
                            {
                                GetIndexNode(mainIndexNode.var_Index).Remove();
                            }
                            // The insertion point is the number of leading nodes whose index is
                            // not greater than the new one, which keeps the segment sorted:
                            // importing 0x1005 into [1000,1001,1018] gives position 2.
                            int i = 0;
                            foreach (CanTreeNode tmpIndexNode in GetSegMenetNode(mainIndexNode.var_Index).Nodes)
                            {
                                if (tmpIndexNode.var_Index > mainIndexNode.var_Index)
                                {
                                    break;
                                }
                                i++;
                            }

                            // Reads the same keys as for sub sections, with two differences:
                            // ObjectType and DataType accept both 0x and 0X, and AccessType does
                            // not know "rww".
                            while ((line = sr.ReadLine()) != null)			 //saving the EDS sub usingIndexInfor
                            {
                                line = line.Trim();
                                if (line.StartsWith("["))
                                {
                                    break;
                                }
                                else if (line.StartsWith("ParameterName"))
                                {
                                    mainIndexNode.var_Name = line.Substring((line.IndexOf("=") + 1));
                                    mainIndexNode.Text = string.Format("{0:X4}", mainIndexNode.var_Index) + "-" + mainIndexNode.var_Name;
                                }
                                else if (line.StartsWith("ObjectType"))
                                {
                                    if (line.Substring(line.IndexOf("=") + 1).Length > 2)
                                    {
                                        if (line.Substring(line.IndexOf("=") + 1, 2) == "0x" || line.Substring(line.IndexOf("=") + 1, 2) == "0X")
                                        {
                                            mainIndexNode.var_Type = Convert.ToInt32(line.Substring(line.IndexOf("=") + 3), 16);
                                        }
                                    }
                                    else
                                    {
                                        mainIndexNode.var_Type = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                    }
                                }
                                else if (line.StartsWith("DataType"))
                                {
                                    if (line.Substring(line.IndexOf("=") + 1).Length > 2)
                                    {
                                        if (line.Substring(line.IndexOf("=") + 1, 2) == "0x" || line.Substring(line.IndexOf("=") + 1, 2) == "0X")
                                        {
                                            mainIndexNode.var_DataType = Convert.ToInt32(line.Substring(line.IndexOf("=") + 3), 16);
                                        }
                                    }
                                    else
                                    {
                                        mainIndexNode.var_DataType = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                    }  
                                	// A DataType key on the main section marks it as a plain
                                	// variable. isRoot then adds a sub-index 0 copy below it.
                                	isRoot=true;
                                }
                                else if (line.StartsWith("DefaultValue"))
                                {
                                    string tmpstr;
                                    IsDefault = false;
                                    tmpstr = line.Substring(line.IndexOf("=") + 1);
                                    if (tmpstr.Length > 2)
                                    {
                                        if (tmpstr.Substring(0, 1) == "$")
                                        {
                                            IsDefault = true;
                                            tmpstr = tmpstr.Substring(tmpstr.IndexOf("+") + 1);
                                        }
                                        if (tmpstr.Substring(0, 2) == "0x" || tmpstr.Substring(0, 2) == "0X")
                                        {
                                            mainIndexNode.var_Value = Convert.ToInt64(tmpstr.Substring(2), 16);
                                        }
                                        else if (IsNumber(tmpstr))
                                        {
                                            mainIndexNode.var_Value = Convert.ToInt64(tmpstr);
                                        }

                                    }
                                    else
                                    {
                                        mainIndexNode.var_Value = Convert.ToInt64(tmpstr);
                                    }
                                    if (IsDefault)
                                    {
                                        mainIndexNode.var_Value = Convert.ToUInt64(mainIndexNode.var_Value) + current_CanPort.m_nodeID;
                                    }
                                }
                                else if (line.StartsWith("AccessType"))
                                {

                                    Objdict.Access acc = Objdict.Access.None;
                                    switch (line.Substring(line.IndexOf("=") + 1))
                                    {
                                        case "ro":
                                            acc = Objdict.Access.Read_Only;
                                            break;
                                        case "rw":
                                            acc = Objdict.Access.Read_Write;
                                            break;
                                        case "Const":
                                            acc = Objdict.Access.Constant;
                                            break;
                                    }
                                    mainIndexNode.var_Access = acc;

                                }
                                else if (line.StartsWith("PDOMapping"))
                                {
                                    mainIndexNode.var_PdoMapping = Convert.ToInt32(line.Substring(line.IndexOf("=") + 1));
                                }
                                
                            }

                            // The node is placed at the position found before its keys were read.
                            GetSegMenetNode(mainIndexNode.var_Index).Nodes.Insert(i, CurrentTreeNode);
							// A variable object gets one child, sub-index 0, which copies the main
							// node's name, access, type, data type, value and PDO mapping. That
							// single child is what WriteEDSFile writes under the main header and
							// what GetSubIndexNode finds for sub-index 0.
							if(isRoot)
							{	
								CanTreeNode subnode0=new CanTreeNode();
	                            subnode0.nodeType=CanTreeNode.treeNodeType.subindex;
	                            subnode0.var_SubIndex=0;
	                            subnode0.var_Access=CurrentTreeNode.var_Access;
    	                        subnode0.var_DataType=CurrentTreeNode.var_DataType;
        	                    subnode0.var_Index=CurrentTreeNode.var_Index;
             	                subnode0.var_Type=CurrentTreeNode.var_Type;
								subnode0.var_Value=CurrentTreeNode.var_Value;
								subnode0.var_PdoMapping=CurrentTreeNode.var_PdoMapping;
								subnode0.var_Name=CurrentTreeNode.var_Name;
								subnode0.Text="000-"+CurrentTreeNode.var_Name;
								CurrentTreeNode.Nodes.Add(subnode0);
							}
                        }
                        else
                        {
                            // Any other section header is dropped by reading on. Its key lines
                            // then fall to the final else and are skipped one by one.
                            line = sr.ReadLine();
                        }
                    }
                }
                else
                {
                    // Key lines outside a recognised section reach here and are skipped.
                    line = sr.ReadLine();
                }

            }
            // The progress bar is hidden only after the whole file has been read. An exception
            // leaves it visible.
            mainForm.toolStripProgressBar1.Value=100;
            mainForm.toolStripProgressBar1.Visible=false;
            sr.Close();
            }


        }

        /// <summary>
        /// Creates or reuses the port of a tree root and fills the tree from an EDS file. A null
        /// root is replaced by a new node, which is reachable afterwards only through the returned
        /// port's CanPortTreeRoot.
        /// </summary>
        public CanPort CreateCanPort(CanTreeNode ObjDictNode, string fileName)
        {
           

            CanPort port = null;
         
            if (ObjDictNode == null)
            {
                ObjDictNode = new CanTreeNode();
            }
            // Re-importing into a node that already has a port keeps that port object, and with it
            // its network. Only the four communication counters are reset, and the import then
            // counts them again.
            if (ObjDictNode.canPort == null)
            {
                port = new CanPort();
            }
            else
            {
                port = ObjDictNode.canPort;
                port.rPDOCount = 0;
                port.tPDOCount = 0;
                port.sdoClientCount = 0;
                port.sdoServerCount = 0;
                port.m_CANopenNetWork = ObjDictNode.canPort.m_CANopenNetWork;
            }
            // The port is made current and linked both ways (root to port, port to manager) before
            // CreateObjDict runs, because the import resolves segments through current_CanPort.
            // The EDS path set here from the old name is replaced during the import by one built
            // from the file's name.
            port.CanPortTreeRoot = ObjDictNode;
            port.m_EDSFileInfor.EDSFilePath = Path.GetFullPath(@".\") + "EDSFiles\\" + port.m_Name + ".EDS";
            ObjDictNode.m_NodeView = mainForm.port_ConfigView;
            ObjDictNode.canPort = port;
            current_CanPort = port;
            current_CanPort.portManger = this;

            CreateObjDict(ObjDictNode, fileName);
            // The root menu is rebuilt on each call, so repeated imports do not stack menu items.
            ObjDictNode.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem importEDS = new ToolStripMenuItem();
            importEDS.Text = "Import EDS File";
            importEDS.Click += new EventHandler(mainForm.menuImportEDSFile_Click);
            ToolStripMenuItem exportEDS = new ToolStripMenuItem();
            exportEDS.Text = "Export EDS File";
            exportEDS.Click += new EventHandler(mainForm.menuExportEDSFile_Click);
            ToolStripMenuItem menuremove = new ToolStripMenuItem();
            menuremove.Text = "Remove the selected CAN port";
            menuremove.Click += new EventHandler(mainForm.Menu_Remove_Node_Click);
            ObjDictNode.ContextMenuStrip.Items.Add(importEDS);
            ObjDictNode.ContextMenuStrip.Items.Add(exportEDS);
            ObjDictNode.ContextMenuStrip.Items.Add(menuremove);

            return current_CanPort;
        }

        /// <summary>
        /// Always creates a new port, filled from the dialog values, and builds its tree. Unlike
        /// the file overload, it sets no root context menu.
        /// </summary>
        public CanPort CreateCanPort(CanTreeNode ObjDictNode, NewPortInfo info)
        {
            if (ObjDictNode == null)
            {
                ObjDictNode = new CanTreeNode();
            }
            CanPort port = new CanPort();
            port.CanPortTreeRoot = ObjDictNode;
            
            port.m_Name = info.port_Name;
            port.whoAmI = info.port_WhoAMI;
            port.m_nodeID = info.port_ID;
            port.m_baudRate = info.baudrate;
            // A master port is also remembered in m_MasterCanPort, replacing any earlier one.
            if (port.whoAmI == Objdict.WhoAmI.Master)
            {
                 m_MasterCanPort=port;
            }
            ObjDictNode.m_NodeView = mainForm.port_ConfigView;
            ObjDictNode.Name = info.port_Name;
            current_CanPort = port;
            ObjDictNode.canPort = current_CanPort;
            current_CanPort.portManger = this;
            CreateObjDict(ObjDictNode, info);
       
            return current_CanPort;
        }

        //(CanOpen)create a new data type on the tree
        public void Create_NewDataTpye_Click(object sender, System.EventArgs e)
        {
            // Finds the lowest free user data type index from 0x0040: with 0x0040 and 0x0041
            // taken, the dialog is offered 0x0042. Names are decimal, so 0x0040 is looked up as
            // "64". If 0x0040–0x0FFE are all taken, the loop ends at 0x0FFF, which is offered as
            // it is.
            ushort index = 0x0040;
            for (; index < 0x0FFF; index++)
            {
                if (GetSegMenetNode(0x0000).GetChildNodeByName(index.ToString()) == null)
                {
                    break;
                }
            }
            string name;
            Dlg_NewDataType dlgNDataType = new Dlg_NewDataType(index,this);
            dlgNDataType.ShowDialog();
            // The dialog may change the index. Add_NewDataType refuses an index that already
            // exists and reports it in txtInfor.
            if (dlgNDataType.DialogResult == DialogResult.OK)
            {
                name = dlgNDataType.name;
                index = dlgNDataType.index;
                Add_NewDataType(index, name);
            }
        }

        //(CanOpen)remvoe the selected node from the tree
       
		private void Delete_Node_Click(object sender, System.EventArgs e)
        {
            // The children are cleared first, then the node is detached from the tree.
            CurrentTreeNode.Nodes.Clear();
            CurrentTreeNode.Remove();
        }

        //(CanOpen)Export a configruetion file to an EDS file
        public Boolean ExportEDSFile(CanPort p, string edsFileName)
        {
            // Sets the port first, since the export reads all its segments through
            // current_CanPort.
            current_CanPort = p;
            return ExportEDSFile(edsFileName);
        }


        //(CanOpen)Export a configruetion file to an EDS file
        public Boolean ExportEDSFile(string edsFileName)
        {
            // An existing file is replaced. The method returns false when WriteEDSFile rejects an
            // entry, after deleting the partial file; other exceptions are rethrown after the same
            // cleanup.
            if (File.Exists(edsFileName))
            {
                File.Delete(edsFileName);
            }
            StreamWriter sw = File.CreateText(edsFileName);
            // The file stays hidden while it is being written and is made normal only on success.
            // On a write error or an exception it is closed and deleted, so a partial EDS never remains.
            try
            {
            File.SetAttributes(edsFileName, FileAttributes.Hidden);
            sw.WriteLine("[FileInfo]");
            // FileName is the part after the last backslash: "C:\cfg\Motor.EDS" gives "Motor.EDS".
            // A path written with forward slashes is copied whole.
            sw.WriteLine("FileName=" + edsFileName.Substring(edsFileName.LastIndexOf("\\") + 1));
            sw.WriteLine("FileVersion=" + current_CanPort.m_EDSFileInfor.FileVersion);
            sw.WriteLine("FileRevision=" + current_CanPort.m_EDSFileInfor.FileRevision);
            sw.WriteLine("EDSVersion=" + current_CanPort.m_EDSFileInfor.EDSVersion);
            sw.WriteLine("Description=" + current_CanPort.m_EDSFileInfor.Description);
            
            // One timestamp serves both creation and modification. It is written as 12-hour time
            // and as an MM-dd-yyyy date.
            DateTime now = DateTime.Now;
            string dayTime=now.ToString("HH:mm");
            string[] times;
            string time12;
            times = dayTime.Split(':');
            // The time is converted from 24-hour to 12-hour form. For example 15:07 becomes "3:07
            // PM", 12:07 "12:07 PM" and 0:07 "12:07 AM".
            if (Convert.ToInt32(times[0].Trim()) >= 12)
            {
                time12 = Convert.ToString((Convert.ToInt32(times[0]) + 11) % 12 + 1) + ":" + times[1] + " PM";
            }
            else
            {
                time12 = Convert.ToString((Convert.ToInt32(times[0]) + 11) % 12 + 1) + ":" + times[1] + " AM";
            }
            sw.WriteLine("CreationTime=" + time12);
            sw.WriteLine("CreationDate=" + string.Format("{0:MM-dd-yyyy}", now));
            sw.WriteLine("CreatedBy=Advantech");
            
            sw.WriteLine("ModificationTime=" + time12);
            sw.WriteLine("ModificationDate=" + string.Format("{0:MM-dd-yyyy}", now));
            sw.WriteLine("ModifiedBy=Advantech IAG Corp");
            sw.WriteLine("");
            sw.WriteLine("[DeviceInfo]");
            sw.WriteLine("VendorName=Advantech");
            sw.WriteLine("VendorNumber=0x13FE");
            sw.WriteLine("ProductName="+current_CanPort.m_EDSFileInfor.ProductName);
            sw.WriteLine("ProductNumber=0");
            sw.WriteLine("RevisionNumber=1");
            sw.WriteLine("OrderCode=Advantech CAN Device");
            sw.WriteLine("BaudRate_10=1");
            sw.WriteLine("BaudRate_20=1");
            sw.WriteLine("BaudRate_50=1");
            sw.WriteLine("BaudRate_125=1");
            sw.WriteLine("BaudRate_250=1");
            sw.WriteLine("BaudRate_500=1");
            sw.WriteLine("BaudRate_800=1");
            sw.WriteLine("BaudRate_1000=1");
            // The boot-up flags follow the port role: a master writes SimpleBootUpMaster=1, and
            // any other role writes SimpleBootUpSlave=1.
            if (current_CanPort.whoAmI == Objdict.WhoAmI.Master)
            {
                sw.WriteLine("SimpleBootUpMaster=1");
                sw.WriteLine("SimpleBootUpSlave=0");
            }
            else
            {
                sw.WriteLine("SimpleBootUpMaster=0");
                sw.WriteLine("SimpleBootUpSlave=1");
            }
            sw.WriteLine("Granularity=8");
            sw.WriteLine("DynamicChannelsSupported=0");
            sw.WriteLine("CompactPDO=0");
            sw.WriteLine("GroupMessaging=0");
            // The PDO counts are the number of objects in the RPDO and TPDO parameter segments of
            // current_CanPort, not the port's counters.
            sw.WriteLine("NrOfRXPDO=" + GetSegMenetNode(0x1400).Nodes.Count);
            sw.WriteLine("NrOfTXPDO=" + GetSegMenetNode(0x1800).Nodes.Count);
            sw.WriteLine("LSS_Supported=0");

            sw.WriteLine("");
            sw.WriteLine("[DummyUsage]");
            sw.WriteLine("Dummy0001=0");
            sw.WriteLine("Dummy0002=0");
            sw.WriteLine("Dummy0003=0");
            sw.WriteLine("Dummy0004=0");
            sw.WriteLine("Dummy0005=1");
            sw.WriteLine("Dummy0006=1");
            sw.WriteLine("Dummy0007=1");
            sw.WriteLine("");
            sw.WriteLine("[Comments]");
            sw.WriteLine("Lines=0");
            sw.WriteLine("");
            sw.WriteLine("[MandatoryObjects]");


            // The three mandatory objects are fixed; they are the ones the skeleton places in the
            // communication segment.
            int objectCount = 3;
            sw.WriteLine("SupportedObjects=" + objectCount.ToString());
            sw.WriteLine("1=0x1000");
            sw.WriteLine("2=0x1001");
            sw.WriteLine("3=0x1018");




            sw.WriteLine("");
            sw.WriteLine("[OptionalObjects]");
            // Optional objects are the other communication objects, then the SDO, RPDO parameter,
            // RPDO mapping, TPDO parameter and TPDO mapping segments, in tree order, numbered from
            // 1 as in "1=0x100C". Device profile objects appear in no object list, although
            // WriteEDSFile still writes their sections.
            ArrayList indexs = new ArrayList();
            objectCount = 0;

            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("Communication_Parameters").Nodes)
            {
                if (node.var_Index != 0x1000 && node.var_Index != 0x1001 && node.var_Index != 0x1018)
                {
                    objectCount++;
                    indexs.Add(node.var_Index);
                }
            }

            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("SDO_Parameters").Nodes)
            {
                objectCount++;
                indexs.Add(node.var_Index);
            }
            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters").Nodes)
            {
                objectCount++;
                indexs.Add(node.var_Index);
            }
            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("RPDO_Mapping").Nodes)
            {
                objectCount++;
                indexs.Add(node.var_Index);
            }

            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("TPDO_Parameters").Nodes)
            {
                objectCount++;
                indexs.Add(node.var_Index);
            }

            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("TPDO_Mapping").Nodes)
            {
                objectCount++;
                indexs.Add(node.var_Index);
            }

            sw.WriteLine("SupportedObjects=" + objectCount.ToString());


            for (int i = 0; i < indexs.Count; i++)
            {
                sw.WriteLine((i + 1).ToString() + "=0x" + string.Format("{0:X4}", indexs[i]));
            }
          

            sw.WriteLine("");
            sw.WriteLine("[ManufacturerObjects]");
            indexs.Clear();
            objectCount = 0;

            // Manufacturer objects come from the manufacture segment in tree order, which
            // Add_Mapping and the import keep sorted.
            foreach (CanTreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment").Nodes)
            {

                objectCount++;
                indexs.Add(node.var_Index);
            }
            sw.WriteLine("SupportedObjects=" + objectCount.ToString());
            for (int i = 0; i < indexs.Count; i++)
            {
                sw.WriteLine((i + 1).ToString() + "=0x" + string.Format("{0:X4}", indexs[i]));
            }
            #region
            // Object sections for every segment except the data types are written last, by
            // recursion from the port root.
            if (!WriteEDSFile(sw, current_CanPort.CanPortTreeRoot))
            {
                sw.Close();
                File.Delete(edsFileName);
                return false;
            }
            #endregion
            }
            catch
            {
                sw.Close();
                File.Delete(edsFileName);
                throw;
            }

            sw.Close();

            // Only a completed file is made visible again.
            File.SetAttributes(edsFileName, FileAttributes.Normal);
            return true;
        }

        /// <summary>
        /// A recursive writer: segments are descended into, main index nodes write their section
        /// header, and sub-index nodes write their keys. The data type segment is skipped by its
        /// display text "Data Type", so a change to that text would export the types too. A false
        /// from any level ends the whole export.
        /// </summary>
        public bool WriteEDSFile(StreamWriter sw, TreeNode myNode)
        {

            long nodeIdOffset,cobIdOffset;
            foreach (CanTreeNode node in myNode.Nodes)
            {
                if (node.nodeType == CanTreeNode.treeNodeType.segment && node.Text != "Data Type")
                {
                    if (!WriteEDSFile(sw, node))
                    {
                        return false;
                    }
                }
                else if (node.nodeType == CanTreeNode.treeNodeType.main_index)
                {
                    // An object with one child writes only its header; the child's keys then
                    // appear directly under it, because its parent has a single node. An object
                    // without children writes nothing.
                    if (node.Nodes.Count == 1)
                    {
                        sw.WriteLine("");
                        sw.WriteLine("[" + string.Format("{0:X4}", node.var_Index) + "]");
                        if (!WriteEDSFile(sw, node))
                        {
                            return false;
                        }
                    }
                    else if (node.Nodes.Count > 1)
                    {
                      
                        // A multi-entry object writes a header with its name, its object type and
                        // a SubNumber equal to its child count, followed by one section per child.
                        sw.WriteLine("");
                        sw.WriteLine("[" + string.Format("{0:X4}", node.var_Index) + "]");
                        sw.WriteLine("ParameterName=" + node.var_Name);
                        sw.WriteLine("ObjectType=" + node.var_Type.ToString());
                        sw.WriteLine("SubNumber=" + node.Nodes.Count);
                        if (!WriteEDSFile(sw, node))
                        {
                            return false;
                        }
                    }
                }
                else if (node.nodeType == CanTreeNode.treeNodeType.subindex)
                {
                    // An entry whose CheckError returns false stops the export and reports, for
                    // example, "[1A00sub02] is invalid" in txtInfor.
                    if (!node.CheckError())
                    {
                        mainForm.txtInfor.Items.Add("Error: the value[" + string.Format("{0:X4}", node.var_Index) + "sub" + string.Format("{0:X2}", node.var_SubIndex) + "] is invalid");
                        return false;
                    }
                    if (node.Parent.Nodes.Count > 1)
                    {
                        sw.WriteLine("");
                        // The sub-index is written as unpadded hex: sub-index 10 of 0x1A00 gives
                        // "[1A00subA]", which the import parses back as 10.
                        sw.WriteLine("[" + string.Format("{0:X4}", node.var_Index) + "sub" + string.Format("{0:X}", node.var_SubIndex) + "]");
                    }
                    sw.WriteLine("ParameterName=" + node.var_Name);
                    sw.WriteLine("ObjectType=" + node.var_Type.ToString());
                    // DataType is written as two-digit hex: 7 gives "0x07".
                    sw.WriteLine("DataType=0x" + string.Format("{0:X2}", node.var_DataType));


                    // Object 0x1014 is written relative to the node ID: value 0x85 on node 5 gives
                    // "DefaultValue=$NODEID+0x80". The import turns that back into 0x80 plus the
                    // node ID of the port reading it.
                    if (node.var_Index == 0x1014)
                    {
                        nodeIdOffset = Convert.ToInt64(node.var_Value) - node.canPort.m_nodeID;
                        sw.WriteLine("DefaultValue=$NODEID+0x" + string.Format("{0:X}",nodeIdOffset));

                    }
                    else if (node.var_Index >= 0x1200 && node.var_Index < 0x1400)
                    {
                        // SDO objects 0x1200–0x13FF: sub-index 0 is plain hex. Entries of 0x1200
                        // are written relative to the node ID, so 0x605 on node 5 becomes
                        // "$NODEID+0x600"; entries of the other SDO objects are plain hex.
                        if (node.var_SubIndex == 0)
                        {
                            sw.WriteLine("DefaultValue=0x" + string.Format("{0:X}", node.var_Value));
                        }
                        else
                        {
                            if (node.var_Index == 0x1200)
                            {

                                cobIdOffset = Convert.ToInt64(node.var_Value) - node.canPort.m_nodeID;
                                sw.WriteLine("DefaultValue=$NODEID+0x" + string.Format("{0:X}", cobIdOffset));
                            }
                            else
                            {
                                sw.WriteLine("DefaultValue=0x" + string.Format("{0:X}", node.var_Value));
                            }
                        }
                    }
                    else if ((node.var_Index >= 0x1600 && node.var_Index <= 0x17ff) || (node.var_Index >= 0x1a00 && node.var_Index <= 0x1bff))
                    {
                        // Mapping entries are rewritten before writing. The hex form of the value
                        // is split into a four-digit index and a two-digit sub-index, for example
                        // 0x60000108 into 0x6000 and 0x01. The first six digits are kept and the
                        // length string of the target's data type from
                        // Objdict.DataType_Lenth_Hashtable is appended. The split assumes eight
                        // hex digits, so a mapped index of 0x1000 or more. Any failure sets the
                        // entry to 0, and the result is stored on the tree node, so exporting also
                        // changes the configuration.
                        if (node.var_SubIndex > 0)
                        {
                            CanTreeNode tmpNode = node;
                            if (Convert.ToInt32(tmpNode.var_Value) > 0)
                            {
                                string tmpString = string.Format("{0:X}", tmpNode.var_Value);
                                try
                                {
                                    ushort tmpindex = Convert.ToUInt16(tmpString.Substring(0, 4), 16);
                                    byte tmpSubIndex = Convert.ToByte(tmpString.Substring(4, 2),16);
                                    string dataTypeName = GetSegMenetNode(0x0000).GetChildNodeByName(GetSegMenetNode(tmpindex).GetChildNodeByName(tmpindex.ToString()).GetChildNodeByName(tmpSubIndex.ToString()).var_DataType.ToString()).var_Name;
                                    string completeLenth = tmpString.Substring(0, 6) + Objdict.DataType_Lenth_Hashtable[dataTypeName];
                                    tmpNode.var_Value = Convert.ToUInt64(completeLenth, 16);
                                }
                                catch
                                {
                                    tmpNode.var_Value = 0;
                                }



                            }
                        }
                        sw.WriteLine("DefaultValue=0x" + string.Format("{0:X}", node.var_Value));
                    }
                    else if ((node.var_Index >= 0x1400 && node.var_Index <= 0x15ff) || (node.var_Index >= 0x1800 && node.var_Index <= 0x19ff))
                    {
                        // On a master port, the COB-ID (sub-index 1) of a PDO parameter object is
                        // written relative to the node ID: 0x205 on node 5 gives "$NODEID+0x200".
                        // Other entries and other roles are written as plain hex.
                        if ((node.canPort.whoAmI == Objdict.WhoAmI.Master) && node.var_SubIndex == 1)
                        {
                            sw.WriteLine("DefaultValue=$NODEID+0x" + string.Format("{0:X}", (Convert.ToUInt64(node.var_Value) - node.canPort.m_nodeID)));
                        }
                        else
                        {
                            sw.WriteLine("DefaultValue=0x" + string.Format("{0:X}", node.var_Value));
                        }

                    }
                    else if (node.var_Index<0x1200 ||node.var_Index>0x1400)
                    {
						// The remaining indexes, such as the communication, manufacturer and
						// profile objects, are written as plain hex.
						sw.WriteLine("DefaultValue=0x" + string.Format("{0:X}", node.var_Value));
                    }
                    // Access.None writes no AccessType line.
                    if (node.var_Access == Objdict.Access.Read_Only)
                    {
                        sw.WriteLine("AccessType=ro");
                    }
                    else if (node.var_Access == Objdict.Access.Write_Only)
                    {
                        sw.WriteLine("AccessType=wo");
                    }
                    else if (node.var_Access == Objdict.Access.Read_Write)
                    {
                        sw.WriteLine("AccessType=rw");
                    }
                    else if (node.var_Access == Objdict.Access.Constant)
                    {
                        sw.WriteLine("AccessType=Const");
                    }
                    sw.WriteLine("PDOMapping=" + node.var_PdoMapping);
                   
                }
            }
            return true;
        }

        //(MainForm)Add a PDO
        public void Add_PDO(int pdoType)
        {
           
            // Builds one PDO: a parameter record at the next free index of its range, and a
            // mapping object 0x200 higher with one empty entry. pdoType 0 is receive (from 0x1400)
            // and 1 is transmit (from 0x1800). The role checks below read the port of the
            // RPDO_Parameters node assigned here, for both types.
            m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters");
            CanTreeNode pdo = new CanTreeNode();
            pdo.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem configPDOPara = new ToolStripMenuItem("PDO Parameter Configuration");
            configPDOPara.Click += new EventHandler(menu_ConfigPDOParameter_Click);
            ToolStripMenuItem remveItem = new ToolStripMenuItem("Remove this PDO");
            remveItem.Click += new EventHandler(menu_Remove_Click);
            pdo.ContextMenuStrip.Items.Add(configPDOPara);
            pdo.ContextMenuStrip.Items.Add(remveItem);

            pdo.nodeType = CanTreeNode.treeNodeType.main_index;
            pdo.var_Type = Objdict.RECORD;
            pdo.var_DataType = 0x20;
            CanTreeNode subIndex0 = new CanTreeNode();
            subIndex0.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex0.var_SubIndex = 0;
            subIndex0.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            // Sub-index 0 holds the count of the five entries after it.
            subIndex0.var_Value = 5;
            subIndex0.Name = "0";


            CanTreeNode subIndex1 = new CanTreeNode();
            subIndex1.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex1.var_SubIndex = 1;
            subIndex1.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            subIndex1.var_Value = 0;
            subIndex1.Name = "1";

            CanTreeNode subIndex2 = new CanTreeNode();
            subIndex2.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex2.var_SubIndex = 2;
            subIndex2.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            subIndex2.var_Value = 0;
            subIndex2.Name = "2";


            CanTreeNode subIndex3 = new CanTreeNode();
            subIndex3.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex3.var_SubIndex = 3;
            subIndex3.var_DataType = (int)Objdict.DataType.UNSIGNED16;
            subIndex3.var_Value = 0;
            subIndex3.Name = "3";


            CanTreeNode subIndex4 = new CanTreeNode();
            subIndex4.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex4.var_SubIndex = 4;
            subIndex4.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            subIndex4.var_Value = 0;
            subIndex4.Name = "4";


            CanTreeNode subIndex5 = new CanTreeNode();
            subIndex5.nodeType = CanTreeNode.treeNodeType.subindex;
            subIndex5.var_SubIndex = 5;
            subIndex5.var_DataType = (int)Objdict.DataType.UNSIGNED16;
            subIndex5.var_Value = 0;
            subIndex5.Name = "5";


            CanTreeNode[] subIndexs = { subIndex0, subIndex1, subIndex2, subIndex3, subIndex4, subIndex5 };

            subIndexs[0].Text = "000-Number of Entries";
            subIndexs[1].Text = "001-COB-ID";
            subIndexs[2].Text = "002-Transmission Type";
            subIndexs[3].Text = "003-inhibit time";
            subIndexs[4].Text = "004-compatibility";
            subIndexs[5].Text = "005-event timer";




            // index counts the occupied indexes from the start of the range and becomes the insert
            // position. With 0x1400 and 0x1401 present, the loop stops at 0x1402 with index 2, and
            // the new object becomes the segment's third node.
            uint index = 0;
            ushort tmpIndex = 0;
            if (pdoType == 0)
            {
                tmpIndex = 0x1400;
                for (; tmpIndex < 0x15ff; tmpIndex++)
                {
                    if (GetIndexNode(tmpIndex) == null)
                    {
                        break;
                    }
                    index++;

                }
                pdo.var_Index = tmpIndex;
                pdo.Name = index.ToString();
                subIndexs[0].var_Index = pdo.var_Index;
                subIndexs[1].var_Index = pdo.var_Index;
                subIndexs[2].var_Index = pdo.var_Index;
                subIndexs[3].var_Index = pdo.var_Index;
                subIndexs[4].var_Index = pdo.var_Index;
                subIndexs[5].var_Index = pdo.var_Index;
                if (m_currentTreeNode.canPort.whoAmI == Objdict.WhoAmI.Master)
                {
                   
                    
                        // On a master, the receive COB-ID is 0x200 + 0x100 × n + node ID, where n
                        // is the offset from 0x1400: 0x1401 on node 5 gives 0x305. Other roles
                        // keep 0.
                        subIndex1.var_Value = 0x200 + 0x100 * (subIndex1.var_Index - 0x1400) + m_currentTreeNode.canPort.m_nodeID;
                   
                }

                // The counter rises here, but the number in the display text comes from the index,
                // so 0x1402 is shown as "Receive PDO 3" whatever the counter holds.
                current_CanPort.rPDOCount++;
                pdo.Text = string.Format("{0:X4}", pdo.var_Index) + "-Receive PDO " + Convert.ToString(pdo.var_Index - 0x1400 + 1) + " Parameter";
                pdo.Name = pdo.var_Index.ToString();
                m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters");
            }
            else if (pdoType == 1)
            {
                index = 0;
                tmpIndex = 0x1800;
                for (; tmpIndex < 0x19ff; tmpIndex++)
                {
                    if (GetIndexNode(tmpIndex) == null)
                    {
                        break;
                    }
                    index++;
                }
                pdo.var_Index = tmpIndex;
                pdo.Name = pdo.ToString();
                subIndexs[0].var_Index = pdo.var_Index;
                subIndexs[1].var_Index = pdo.var_Index;
                subIndexs[2].var_Index = pdo.var_Index;
                subIndexs[3].var_Index = pdo.var_Index;
                subIndexs[4].var_Index = pdo.var_Index;
                subIndexs[5].var_Index = pdo.var_Index;
                if (m_currentTreeNode.canPort.whoAmI == Objdict.WhoAmI.Master)
                {
                  
                        // Transmit PDOs use 0x180 in the same formula: 0x1800 on node 5 gives
                        // 0x185.
                        subIndex1.var_Value = 0x180 + 0x100 * (subIndex1.var_Index - 0x1800) + m_currentTreeNode.canPort.m_nodeID;
                    
                }

                current_CanPort.tPDOCount++;
                pdo.Text = string.Format("{0:X4}", pdo.var_Index) + "-Transmit PDO " + Convert.ToString(pdo.var_Index - 0x1800 + 1) + " Parameter";
                pdo.Name = pdo.var_Index.ToString();
                m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("TPDO_Parameters");

            }
            // var_Name is the text after the "XXXX-" prefix, such as "Receive PDO 1 Parameter".
            pdo.var_Name = pdo.Text.Substring(5);
            m_currentTreeNode.Nodes.Insert((int)index, pdo);
            m_currentTreeNode = pdo;

            m_currentTreeNode.Nodes.Add(subIndexs[0]);
            m_currentTreeNode.Nodes.Add(subIndexs[1]);
            m_currentTreeNode.Nodes.Add(subIndexs[2]);
            m_currentTreeNode.Nodes.Add(subIndexs[3]);
            m_currentTreeNode.Nodes.Add(subIndexs[4]);
            m_currentTreeNode.Nodes.Add(subIndexs[5]);


            // Sub-index 0 is read-only, while the COB-ID and the transmission type are read-write.
            // Sub-indexes 3 to 5 keep the CanTreeNode default access.
            subIndexs[0].var_Access = Objdict.Access.Read_Only;
            subIndexs[1].var_Access = Objdict.Access.Read_Write;
            subIndexs[2].var_Access = Objdict.Access.Read_Write;



            CanTreeNode PdoMap = new CanTreeNode();
            PdoMap.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem removeMapItem = new ToolStripMenuItem("Remove this PDO");
            removeMapItem.Click += new EventHandler(menu_Remove_Click);
            ToolStripMenuItem newMapItem = new ToolStripMenuItem("Add New Mapping Variable");
            newMapItem.Click += new EventHandler(menu_Add_SubIndex_Click);
            PdoMap.ContextMenuStrip.Items.Add(newMapItem);
            PdoMap.ContextMenuStrip.Items.Add(removeMapItem);
            PdoMap.nodeType = CanTreeNode.treeNodeType.main_index;
            PdoMap.var_Type = Objdict.ARRAY;
            PdoMap.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            // The mapping object sits 0x200 above its parameter object: 0x1400 maps to 0x1600 and
            // 0x1800 to 0x1A00. menu_Remove_Click relies on this offset to remove the pair
            // together.
            PdoMap.var_Index = Convert.ToUInt16(pdo.var_Index + 0x200);
            PdoMap.Name = PdoMap.var_Index.ToString();



            if (pdoType == 0)
            {
                PdoMap.Text = string.Format("{0:X4}", PdoMap.var_Index) + "-Receive PDO " + Convert.ToString(pdo.var_Index - 0x1400 + 1) + " Mapping";
                // The mapping's var_Name uses the PDO counter while its Text uses the index, so
                // after a removal the two can show different numbers.
                PdoMap.var_Name = "Receive PDO " + current_CanPort.rPDOCount.ToString() + " Mapping";
                m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("RPDO_Mapping");
            }
            else if (pdoType == 1)
            {
                PdoMap.Text = string.Format("{0:X4}", PdoMap.var_Index) + "-Transmit PDO " + Convert.ToString(pdo.var_Index - 0x1800 + 1) + " Mapping";
                PdoMap.var_Name = "Transmit PDO " + current_CanPort.tPDOCount.ToString() + " Mapping";
                m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("TPDO_Mapping");
            }
            PdoMap.Name = PdoMap.var_Index.ToString();
            // The mapping goes in at the same position as its parameter object, which keeps the
            // two segments parallel.
            m_currentTreeNode.Nodes.Insert((int)index, PdoMap);
            m_currentTreeNode = PdoMap;
            CanTreeNode subMapIndex0 = new CanTreeNode();
            subMapIndex0.nodeType = CanTreeNode.treeNodeType.subindex;
            subMapIndex0.var_SubIndex = 0;
            subMapIndex0.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            // The mapping starts with a count of one: a single entry, mapping0, with value 0.
            subMapIndex0.var_Value = 0x01;
            // CurrentTreeNode returns m_currentTreeNode, which is PdoMap at this point, so both
            // entries take the mapping object's index.
            subMapIndex0.var_Index = CurrentTreeNode.var_Index;
            subMapIndex0.Text = "000-Number of Entries";
            subMapIndex0.var_Name = subMapIndex0.Text.Substring(4);
            subMapIndex0.var_Access = Objdict.Access.Read_Only;
            subMapIndex0.Name = subMapIndex0.var_SubIndex.ToString();

            CanTreeNode subMapIndex1 = new CanTreeNode();
            subMapIndex1.nodeType = CanTreeNode.treeNodeType.subindex;
            subMapIndex1.var_SubIndex = 1;
            subMapIndex1.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            subMapIndex1.var_Value = 0;
            subMapIndex1.var_Index = CurrentTreeNode.var_Index;
            subMapIndex1.Text = "001-mapping0";
            subMapIndex1.var_Name = "mapping0";
            subMapIndex1.var_Access = Objdict.Access.Read_Write;
            subMapIndex1.Name = subMapIndex1.var_SubIndex.ToString();

            m_currentTreeNode.Nodes.Add(subMapIndex0);
            m_currentTreeNode.Nodes.Add(subMapIndex1);
        }

        //(MainForm)Add a SDO
        public void Add_SDO(int sdoType)
        {
            // Builds one SDO object. sdoType 0 is a server at the first free index of
            // 0x1200–0x127E; sdoType 1 is a client at the first free index of 0x1280–0x12FF. The
            // node ID is read through the SDO_Parameters node assigned below.
            ushort tmpIndex = 0;
            m_currentTreeNode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("SDO_Parameters");
            CanTreeNode sdoNode = new CanTreeNode();
            sdoNode.ContextMenuStrip = new ContextMenuStrip();
            ToolStripMenuItem menu = new ToolStripMenuItem("Remove this SDO");
            menu.Click += new EventHandler(menu_Remove_Click);
            sdoNode.ContextMenuStrip.Items.Add(menu);
            sdoNode.nodeType = CanTreeNode.treeNodeType.main_index;
            sdoNode.var_Type = Objdict.RECORD;
            sdoNode.var_DataType = 0x02;
            CanTreeNode subsdoIndex0 = new CanTreeNode();
            subsdoIndex0.nodeType = CanTreeNode.treeNodeType.subindex;
            subsdoIndex0.var_SubIndex = 0;
            subsdoIndex0.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            // The main node's value holds the entry count: 2 at first, and 3 once sub-index 3 is
            // added.
            sdoNode.var_Value = 2;
            CanTreeNode subsdoIndex1 = new CanTreeNode();
            subsdoIndex1.nodeType = CanTreeNode.treeNodeType.subindex;
            subsdoIndex1.var_SubIndex = 1;
            subsdoIndex1.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            CanTreeNode subsdoIndex2 = new CanTreeNode();
            subsdoIndex2.nodeType = CanTreeNode.treeNodeType.subindex;
            subsdoIndex2.var_SubIndex = 2;
            subsdoIndex2.var_DataType = (int)Objdict.DataType.UNSIGNED32;
            CanTreeNode subsdoIndex3 = new CanTreeNode();
            subsdoIndex3.nodeType = CanTreeNode.treeNodeType.subindex;
            subsdoIndex3.var_SubIndex = 3;
            subsdoIndex3.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            subsdoIndex3.var_Value = 0;
            CanTreeNode[] subSDOIndex = { subsdoIndex0, subsdoIndex1, subsdoIndex2, subsdoIndex3 };

            // For servers, index counts the occupied indexes before the free one and becomes the
            // insert position, as in Add_PDO.
            uint index = 0;

            if (sdoType == 0)
            {
                tmpIndex = 0x1200;
                for (; tmpIndex < 0x127f; tmpIndex++)
                {
                    if (GetIndexNode(tmpIndex) == null)
                    {
                        break;
                    }
                    index++;

                }
                sdoNode.var_Index = tmpIndex;
                sdoNode.Name = tmpIndex.ToString();
                sdoNode.var_Name = "Server SDO " + (sdoNode.var_Index - 0x1200 + 1).ToString() + " Parameter";
                sdoNode.Text = string.Format("{0:X4}", sdoNode.var_Index) + "-Server SDO " + (sdoNode.var_Index - 0x1200 + 1).ToString() + " Parameter";
                subSDOIndex[0].Text = "000-Number of Entries";
                subSDOIndex[0].var_Name = "000-Number of Entries";
                subSDOIndex[1].Text = "001-COB-ID Client->Server";
                subSDOIndex[1].var_Name = subSDOIndex[1].Text;
                // Server COB-IDs are 0x600 and 0x580 plus the node ID, so node 5 gives 0x605 and
                // 0x585. Only the server at 0x1200 keeps them; the block after the branches clears
                // them for any higher index.
                subSDOIndex[1].var_Value = 0x600 + m_currentTreeNode.canPort.m_nodeID;
                subSDOIndex[2].Text = "002-COB-ID Server->Client";
                subSDOIndex[2].var_Name = subSDOIndex[2].Text;
                subSDOIndex[2].var_Value = 0x580 + m_currentTreeNode.canPort.m_nodeID;
                subSDOIndex[3].Text = "003-Node ID of the SDO Client";
                subSDOIndex[3].var_Name = subSDOIndex[3].Text;


                //for sequential displaying
                m_currentTreeNode.Nodes.Insert((int)index, sdoNode);
                current_CanPort.sdoServerCount++;
                mainForm.treeViewConfiguretion.SelectedNode = sdoNode;
            }
            else if (sdoType == 1)
            {
                tmpIndex = 0x1280;
                for (; tmpIndex <= 0x12ff; tmpIndex++)
                {
                    if (GetIndexNode(tmpIndex) == null)
                    {
                        break;
                    }
                }

                sdoNode.var_Index = tmpIndex;
                sdoNode.Name = tmpIndex.ToString();
                sdoNode.var_Name = "Client SDO " + (sdoNode.var_Index - 0x1280 + 1).ToString() + " Parameter";
                sdoNode.Text = string.Format("{0:X4}", sdoNode.var_Index) + "-Client SDO " + (sdoNode.var_Index - 0x1280 + 1).ToString() + " Parameter";
                subSDOIndex[0].Text = "000-Number of Entries";
                subSDOIndex[1].Text = "001-COB-ID Client->Server";
                subSDOIndex[2].Text = "002-COB-ID Server->Client";
                subSDOIndex[3].Text = "003-Node ID of the SDO Server";
                //for sequential displaying
                foreach (CanTreeNode subNode in m_currentTreeNode.Nodes)
                {
                    if (sdoNode.var_Index < subNode.var_Index)
                    {
                        break;
                    }
                    else
                    {
                        index++;
                    }
                }

                m_currentTreeNode.Nodes.Insert((int)index, sdoNode);
                current_CanPort.sdoClientCount++;
                mainForm.treeViewConfiguretion.SelectedNode = sdoNode;
            }
            #region Creat Sub Index     
            tmpIndex = 0;
            for (; tmpIndex <= 3; tmpIndex++)
            {
                // All four entries take their Text as their name and start read-only. The name set
                // for sub-index 0 above is overwritten here.
                subSDOIndex[tmpIndex].var_Name = subSDOIndex[tmpIndex].Text;
                subSDOIndex[tmpIndex].var_Index = sdoNode.var_Index;
                subSDOIndex[tmpIndex].var_Access = Objdict.Access.Read_Only;
            }
            // Every SDO object other than 0x1200, clients included, gets writable COB-IDs reset to
            // 0.
            if (sdoNode.var_Index > 0x1200)
            {
                subSDOIndex[1].var_Access = Objdict.Access.Read_Write;
                subSDOIndex[1].var_Value = 0;
                subSDOIndex[2].var_Access = Objdict.Access.Read_Write;
                subSDOIndex[2].var_Value = 0;

            }
            m_currentTreeNode = sdoNode;
            subSDOIndex[0].var_Value = 2;
            m_currentTreeNode.Nodes.Add(subSDOIndex[0]);
            m_currentTreeNode.Nodes.Add(subSDOIndex[1]);
            m_currentTreeNode.Nodes.Add(subSDOIndex[2]);
            // Sub-index 3 is added for a client, or for a server that is not the first one
            // counted, and the count then becomes 3. The first server on a new port gets entries
            // 0–2 only.
            if ((sdoType == 0 && current_CanPort.sdoServerCount > 1) || sdoType == 1)
            {
                sdoNode.var_Value = 3;
                subsdoIndex0.var_Value = 3;
                subSDOIndex[3].var_Access = Objdict.Access.Read_Write;
                m_currentTreeNode.Nodes.Add(subSDOIndex[3]);
            }
            #endregion

        }

        //(CANopen)Remove a IndexInfor from the tree
        public void menu_Remove_Click(object sender, System.EventArgs e)
        {
            // rootNode is the main index object of the clicked node: the parent object for an
            // entry, or the node itself for a main index node.
            CanTreeNode rootNode = GetSegMenetNode(CurrentTreeNode.var_Index).GetChildNodeByName(CurrentTreeNode.var_Index.ToString());
            // A main node without children is removed with no further bookkeeping.
            if (CurrentTreeNode.Nodes.Count == 0 && CurrentTreeNode.nodeType != CanTreeNode.treeNodeType.subindex)
            {
                CurrentTreeNode.Remove();
                return;
            }

            ((CanTreeNode)rootNode.Nodes[0]).var_Value = Convert.ToInt32((rootNode.Nodes[0] as CanTreeNode).var_Value) - 1;
            // Removing an entry lowers the count in sub-index 0 and moves later entries down by
            // one: removing sub-index 2 from entries 0–4 turns 3 and 4 into 2 and 3, and their
            // text prefix "003-" into "002-". For a main index node, these steps touch its own
            // entries just before it is removed.
            for (int j = CurrentTreeNode.var_SubIndex + 1; j < rootNode.Nodes.Count; j++)
            {
                CanTreeNode sibling = rootNode.GetChildNodeByName(j.ToString());
                sibling.var_SubIndex -= 1;
                sibling.Text = string.Format("{0:X3}", sibling.var_SubIndex) + sibling.Text.Substring(3);
            }
            CanTreeNode mappingNode;
            CanTreeNode parameterNode;
            // The menu item's text, which ToolStripItem.ToString returns, selects the bookkeeping.
            // Removing a PDO also drops the partner object 0x200 away and lowers the PDO counter;
            // removing an SDO lowers the server or client counter. Any other text, such as "Remove
            // this Mapping", removes only the node.
            if (sender.ToString() == "Remove this PDO")
            {
                // A parameter object removes its mapping (0x1401 gives 0x1601); a mapping object
                // removes its parameters (0x1A02 gives 0x1802).
                if (CurrentTreeNode.var_Index >= 0x1400 && CurrentTreeNode.var_Index <= 0x15ff || CurrentTreeNode.var_Index >= 0x1800 && CurrentTreeNode.var_Index <= 0x19ff)
                {
                    mappingNode = GetIndexNode((ushort)(CurrentTreeNode.var_Index + 0x200));
                    mappingNode.Remove();
                }
                else
                {
                    parameterNode = GetIndexNode((ushort)(CurrentTreeNode.var_Index - 0x200));
                    parameterNode.Remove();
                }
                // 0x1400–0x17FF, whether parameters or mapping, counts as receive; anything else
                // counts as transmit.
                if (CurrentTreeNode.var_Index >= 0x1400 && CurrentTreeNode.var_Index <= 0x17ff)
                {
                    CurrentTreeNode.canPort.rPDOCount--;
                }
                else
                {
                    CurrentTreeNode.canPort.tPDOCount--;
                }
            }
            else if (sender.ToString() == "Remove this SDO")
            {
                if (CurrentTreeNode.var_Index >= 0x1200 && CurrentTreeNode.var_Index <= 0x127f)
                {
                    CurrentTreeNode.canPort.sdoServerCount--;
                }
                else
                {
                    CurrentTreeNode.canPort.sdoClientCount--;
                }
            }
            CurrentTreeNode.Remove();
        }

        private void menu_ChangeNodeState_Click(object sender, System.EventArgs e)
        {

        }

        //(CanOpen)
        public void menu_ConfigPDOParameter_Click(object sender, System.EventArgs e)
        {
            // Clears the info list, centres the dialog over the main form (left = form.Left +
            // (form.Width − dialog.Width) / 2) and opens it modally. CurrentTreeNode is passed as
            // both the current node and the PDO parameter node.
            Dlg_PDOParameter dialog = new Dlg_PDOParameter();
            mainForm.txtInfor.Items.Clear();
            dialog.Left = mainForm.Left + (mainForm.Width - dialog.Width) / 2;
            dialog.Top = mainForm.Top + (mainForm.Height - dialog.Height) / 2;
            dialog.m_CurrentNode = CurrentTreeNode;
            dialog.m_PDOParameterNode = CurrentTreeNode;
            dialog.ShowDialog();

        }

        //(CanOpen)
        public void menu_Add_SubIndex_Click(object sender, System.EventArgs e)
        {
            // Adds one entry to the object of CurrentTreeNode, and the kind of entry depends on
            // the index range. The branches that append directly also raise the count in sub-index
            // 0.
            CanTreeNode pNode;
            CanTreeNode csNode;
            // Manufacturer objects: the new entry's sub-index is the current child count, so an
            // object with entries 0–2 gets sub-index 3 and the text "003-<name>3". The entry
            // copies CurrentTreeNode's DataInfor but gets no data type.
            if (CurrentTreeNode.var_Index >= 0x2000 && CurrentTreeNode.var_Index <= 0x5fff)
            {
                pNode = GetSegMenetNode(CurrentTreeNode.var_Index).GetChildNodeByName(CurrentTreeNode.var_Index.ToString());
                ((CanTreeNode)pNode.Nodes[0]).var_Value = Convert.ToInt32((pNode.Nodes[0] as CanTreeNode).var_Value) + 1;
                csNode = new CanTreeNode();
                csNode.m_DataInfor = CurrentTreeNode.m_DataInfor;
                csNode.nodeType = CanTreeNode.treeNodeType.subindex;
                csNode.var_SubIndex = (byte)(pNode.Nodes.Count);
                csNode.Name = csNode.var_SubIndex.ToString();
                csNode.var_Name = pNode.var_Name + csNode.Name;
                csNode.Text = string.Format("{0:X3}", pNode.Nodes.Count) + "-" + csNode.var_Name;
                pNode.Nodes.Add(csNode);
                mainForm.treeViewConfiguretion.SelectedNode = csNode;

            }
            else if (CurrentTreeNode.var_Index >= 0x6000)
            {
                // Profile objects take the data type of entry 1 and build the text from entry 1's
                // Tag format, so entry 1 has to carry a Tag. For a range format, with L the data
                // type's length read as hex, sub-index n shows n·L − (L − 1) to n·L; for L = 8,
                // the value Add_DS401 uses for entry 1, sub-index 2 shows "Read Inputs 0x9 to
                // 0x10". A "{0:d}" format shows the sub-index, as in "Analogue Input 3".
                pNode = GetSegMenetNode(CurrentTreeNode.var_Index).GetChildNodeByName(CurrentTreeNode.var_Index.ToString());
                ((CanTreeNode)pNode.Nodes[0]).var_Value = Convert.ToInt32((pNode.Nodes[0] as CanTreeNode).var_Value) + 1;
                csNode = new CanTreeNode();
                csNode.m_DataInfor = CurrentTreeNode.m_DataInfor;
                csNode.nodeType = CanTreeNode.treeNodeType.subindex;
                csNode.var_SubIndex = (byte)(pNode.Nodes.Count);
                csNode.Name = csNode.var_SubIndex.ToString();
                csNode.var_Name = pNode.var_Name + csNode.Name;
                csNode.var_Type = Objdict.VAR;
                csNode.var_DataType = ((CanTreeNode)pNode.Nodes[1]).var_DataType;

                string displayStr;
                displayStr = ((CanTreeNode)(pNode.Nodes[1])).Tag.ToString();

                // The placeholder tests use IndexOf > 0, so a format that begins with its
                // placeholder is left unformatted.
                if (displayStr.IndexOf("{0:X}") > 0)
                {
                    // The enum name of the data type, such as "UNSIGNED8", is the key into the
                    // length table.
                    string dataType = Convert.ToString((Objdict.DataType)(csNode.var_DataType));
                    int dataLenth = Convert.ToInt32(Objdict.DataType_Lenth_Hashtable[dataType].ToString(), 16);
                    if (displayStr.IndexOf("{1:X}") > 0)
                    {
                        displayStr = string.Format(displayStr, (csNode.var_SubIndex * dataLenth - (dataLenth - 1)), csNode.var_SubIndex * dataLenth);
                    }
                    else
                    {
                        displayStr = string.Format(displayStr, (csNode.var_SubIndex));
                    }
                }
                else if (displayStr.IndexOf("{0:d}") > 0)
                {
                    displayStr = string.Format(displayStr, (csNode.var_SubIndex));
                }
                csNode.Text = string.Format("{0:X3}", pNode.Nodes.Count) + "-" + displayStr;
                pNode.Nodes.Add(csNode);

                mainForm.treeViewConfiguretion.SelectedNode = csNode;
            }
            else if (CurrentTreeNode.var_Index >= 0x0040 && CurrentTreeNode.var_Index <= 0x0fff)//add to the records
            {
                // A user data type gets its count entry on first use. The new entry is then
                // numbered by the child count: after the count entry exists, it is sub-index 1
                // with the text "001-<name>1", UNSIGNED8 and read-write.
                if (CurrentTreeNode.Nodes.Count == 0)
                {
                    CanTreeNode sNode = new CanTreeNode("000-Number of Entries");
                    sNode.nodeType = CanTreeNode.treeNodeType.subindex;
                    sNode.var_Index = CurrentTreeNode.var_Index;
                    sNode.var_Name = CurrentTreeNode.Nodes.Count.ToString();
                    sNode.var_SubIndex = (byte)(CurrentTreeNode.Nodes.Count);
                    sNode.var_Value = 0;
                    sNode.var_Type = Objdict.VAR;
                    sNode.var_DataType = (int)Objdict.DataType.UNSIGNED8;
                    sNode.Name = "0";
                    CurrentTreeNode.Nodes.Add(sNode);
                }
                CanTreeNode newVarInfor = new CanTreeNode(string.Format("{0:X3}", m_currentTreeNode.Nodes.Count) + "-" + m_currentTreeNode.var_Name + (m_currentTreeNode.Nodes.Count).ToString());
                newVarInfor.var_Index = m_currentTreeNode.var_Index;
                newVarInfor.var_Type = Objdict.VAR;
                newVarInfor.var_Access = Objdict.Access.Read_Write;
                newVarInfor.Name = (m_currentTreeNode.Nodes.Count + 1).ToString();
                newVarInfor.nodeType = CanTreeNode.treeNodeType.subindex;
                newVarInfor.var_DataType = (int)Objdict.DataType.UNSIGNED8;
                newVarInfor.var_Value = 0;
                newVarInfor.var_Name = m_currentTreeNode.var_Name + m_currentTreeNode.Nodes.Count.ToString();
                newVarInfor.var_SubIndex = (byte)(m_currentTreeNode.Nodes.Count);

                m_currentTreeNode.Nodes.Add(newVarInfor);
                ((CanTreeNode)CurrentTreeNode.Nodes[0]).var_Value = Convert.ToInt32((CurrentTreeNode.Nodes[0] as CanTreeNode).var_Value) + 1;
                mainForm.treeViewConfiguretion.SelectedNode = newVarInfor;
            }
            else if (CurrentTreeNode.var_Index >= 0x1600 && CurrentTreeNode.var_Index <= 0x17ff || CurrentTreeNode.var_Index >= 0x1a00 && CurrentTreeNode.var_Index <= 0x1bff)
            {
                // A mapping object with object type 0 asks for the variable to map through
                // Dlg_AddPDOMapping and builds its entries with Creat_Sub_Maping. Otherwise one
                // UNSIGNED32 mapping entry is appended.
                if (CurrentTreeNode.var_Type == 0)            //if the var_Type is 0. Pop up the dialog for adding a new Index
                {
                    Dlg_AddPDOMapping tmpDlg;
                    tmpDlg = new Dlg_AddPDOMapping();
                    tmpDlg.m_PortManger = this;
                    tmpDlg.Left = mainForm.Left + (mainForm.Width - tmpDlg.Width) / 2;
                    tmpDlg.Top = mainForm.Top + (mainForm.Height - tmpDlg.Height) / 2;
                    if (tmpDlg.ShowDialog() == DialogResult.OK)
                    {
                        CurrentTreeNode.var_Type = tmpDlg.var_Type;
                        CurrentTreeNode.m_DataInfor = tmpDlg.varInfor;
                        Creat_Sub_Maping(CurrentTreeNode);
                    }
                }
                else
                {
                    CanTreeNode newVarInfor = new CanTreeNode(string.Format("{0:X3}", m_currentTreeNode.Nodes.Count) + "-" + m_currentTreeNode.var_Name + (m_currentTreeNode.Nodes.Count).ToString());
                    newVarInfor.var_Index = m_currentTreeNode.var_Index;
                    newVarInfor.var_Type = Objdict.VAR;
                    newVarInfor.var_Access = Objdict.Access.Read_Write;
                    newVarInfor.nodeType = CanTreeNode.treeNodeType.subindex;
                    newVarInfor.var_DataType = (int)Objdict.DataType.UNSIGNED32;
                    newVarInfor.var_Value = 0;
                    newVarInfor.var_Name = m_currentTreeNode.var_Name + m_currentTreeNode.Nodes.Count.ToString();
                    // With entries 0 and 1 present, the new entry is sub-index 2 with the text
                    // "002-mapping1", which follows the "mapping0" that Add_PDO creates.
                    newVarInfor.Text = string.Format("{0:X3}", m_currentTreeNode.Nodes.Count) + "-mapping" + (m_currentTreeNode.Nodes.Count - 1).ToString();
                    newVarInfor.var_SubIndex = (byte)(m_currentTreeNode.Nodes.Count);

                    m_currentTreeNode.Nodes.Add(newVarInfor);
                    ((CanTreeNode)newVarInfor.Parent.Nodes[0]).var_Value = Convert.ToInt32((newVarInfor.Parent.Nodes[0] as CanTreeNode).var_Value) + 1;
                    mainForm.treeViewConfiguretion.SelectedNode = newVarInfor;
                    // Besides the count in sub-index 0, the object's own value is raised by one.
                    m_currentTreeNode.var_Value = Convert.ToInt64(m_currentTreeNode.var_Value) + 1;

                }
            }
        }




        //(MainForm)Create PDO mapping (called by the menu_Add_SubIndex_Click  )
        public void Creat_Sub_Maping(CanTreeNode mapRootNode)
        {
            // Builds the entries of mapRootNode from its DataInfor according to its object type: a
            // variable gets one sub-index 0, an array gets a count plus var_Number entries, and a
            // record gets one entry per field of its data type. Other object types add nothing.
            CurrentTreeNode = mapRootNode;
            DataInfor varInfor = mapRootNode.m_DataInfor;
            switch (mapRootNode.var_Type)
            {
                case (int)Objdict.TreeNodeType.variable:
                    #region single variable
                    {
                        // The single sub-index 0 takes its name, access, data type and index from
                        // the DataInfor and is marked PDO-mappable.
                        CanTreeNode subNode0 = new CanTreeNode();
                        subNode0.m_DataInfor = varInfor;
                        subNode0.nodeType = CanTreeNode.treeNodeType.subindex;
                        subNode0.Text = "000-" + varInfor.var_Name;
                        subNode0.var_SubIndex = 0;
                        subNode0.var_Access = varInfor.var_Access;
                        subNode0.var_DataType = varInfor.var_DataType;
                        subNode0.var_Index = varInfor.var_Index;
                        subNode0.var_PdoMapping = 1;
                        subNode0.Name = subNode0.var_SubIndex.ToString();
                        mapRootNode.Nodes.Add(subNode0);
                        mainForm.treeViewConfiguretion.SelectedNode = subNode0;
                    }
                    #endregion
                    break;
                case ((int)Objdict.TreeNodeType.array):
                    #region array

                    // The array's count entry takes its sub-index from var_SunIndex and its value
                    // from var_Number. With var_Number 3, the entries are sub-indexes 1–3, with
                    // texts ending <name>0 to <name>2.
                    CanTreeNode subNode1 = new CanTreeNode();
                    subNode1.Text = "000-Number of Entries";
                    subNode1.var_Index = mapRootNode.var_Index;
                    subNode1.var_Name = subNode1.Text.Substring(4);
                    subNode1.var_SubIndex = varInfor.var_SunIndex;
                    subNode1.var_Value = varInfor.var_Number;
                    subNode1.nodeType = CanTreeNode.treeNodeType.subindex;
                    subNode1.var_Access = Objdict.Access.Read_Only;
                    subNode1.var_Type = Objdict.VAR;
                    subNode1.var_DataType = (int)Objdict.DataType.UNSIGNED8;
                    subNode1.Name = "0";
                    mapRootNode.Nodes.Add(subNode1);
                    // These entries are not given an index or a data type here.
                    CanTreeNode[] subNodes = new CanTreeNode[varInfor.var_Number];
                    for (byte i = 0; i < varInfor.var_Number; ++i)
                    {
                        subNodes[i] = new CanTreeNode();
                        subNodes[i].m_DataInfor = varInfor;
                        subNodes[i].var_Type = Objdict.VAR;
                        subNodes[i].var_SubIndex = (byte)(i + 1);
                        subNodes[i].var_Name = varInfor.var_Name;
                        subNodes[i].Text = string.Format("{0:X3}", i + 1) + "-" + varInfor.var_Name + i.ToString();
                        subNodes[i].Name = (i + 1).ToString();
                        subNodes[i].nodeType = CanTreeNode.treeNodeType.subindex;
                        subNodes[i].var_PdoMapping = 1;
                        mapRootNode.Nodes.Add(subNodes[i]);
                    }
                    #endregion
                    break;
                case ((int)Objdict.TreeNodeType.record):
                    #region record
                    CanTreeNode subNode = new CanTreeNode("000-Number of Entries");
                    // The record layout is the data type node named by the decimal data type code,
                    // such as "64" for 0x0040. Its children after sub-index 0 become the fields,
                    // so a type with three children yields a count of 2 and entries 1 and 2, which
                    // take the fields' data types and names.
                    CanTreeNode tmpNode = GetStuctTypeRootNode(varInfor.var_DataType.ToString());
                    subNode.m_DataInfor = varInfor;
                    subNode.nodeType = CanTreeNode.treeNodeType.subindex;
                    mapRootNode.Nodes.Add(subNode);
                    subNode.var_Type = (int)Objdict.TreeNodeType.variable;
                    subNode.var_DataType = (int)Objdict.DataType.UNSIGNED8;
                    subNode.var_Access = Objdict.Access.Read_Only;
                    subNode.var_Value = tmpNode.Nodes.Count - 1;
                    subNode.var_Index = mapRootNode.var_Index;
                    subNode.var_SubIndex = 0;
                    subNode.Name = "0";

                    CanTreeNode[] subNodes1 = new CanTreeNode[tmpNode.Nodes.Count - 1];

                    for (byte i = 0; i < subNodes1.Length; i++)
                    {
                        subNodes1[i] = new CanTreeNode();
                        subNodes1[i].m_DataInfor = tmpNode.m_DataInfor;
                        subNodes1[i].var_Index = subNode.var_Index;
                        subNodes1[i].nodeType = CanTreeNode.treeNodeType.subindex;
                        subNodes1[i].var_SubIndex = (byte)(i + 1);
                        subNodes1[i].Name = subNodes1[i].var_SubIndex.ToString();
                        subNodes1[i].var_Type = (int)Objdict.TreeNodeType.variable;
                        subNodes1[i].var_DataType = ((CanTreeNode)tmpNode.Nodes[i + 1]).var_DataType;
                        subNodes1[i].var_Value = 0;
                        subNodes1[i].var_PdoMapping = 1;
                        subNodes1[i].nodeType = CanTreeNode.treeNodeType.subindex;
                        subNodes1[i].var_Name = ((CanTreeNode)GetSegMenetNode(0x0000).GetChildNodeByName(varInfor.var_DataType.ToString()).Nodes[i + 1]).var_Name;
                        subNodes1[i].Text = string.Format("{0:X3}", i + 1) + "-" + subNodes1[i].var_Name;
                        subNodes1[i].Name = subNodes1[i].var_SubIndex.ToString();
                        mapRootNode.Nodes.Add(subNodes1[i]);
                    }
                    // The first field is selected, which needs the type to have at least one field
                    // after sub-index 0.
                    mainForm.treeViewConfiguretion.SelectedNode = subNodes1[0];
                    break;
                    #endregion

            }


        }

        //(CanOpen) add a mapping variable
        public void Add_Mapping(DataInfor varInfor)
        {
            // Adds a manufacturer object from the dialog's DataInfor. The main node goes before
            // the first node with a higher index, or at the end, which keeps the segment sorted;
            // Creat_Sub_Maping then adds its entries.
            CanTreeNode newNode = null;

            //add the index IndexInfor
            newNode = new CanTreeNode();

            newNode.m_DataInfor = varInfor;
            newNode.nodeType = CanTreeNode.treeNodeType.main_index;
            newNode.Name = varInfor.var_Index.ToString();
            newNode.var_Index = varInfor.var_Index;
            newNode.Text = string.Format("{0:X4}", varInfor.var_Index) + "-" + varInfor.var_Name;
            newNode.var_Type = varInfor.var_Type;
            newNode.var_DataType = varInfor.var_DataType;
            newNode.ContextMenu = new ContextMenu();
            MenuItem removeItem = new MenuItem();
            removeItem.Text = "Remove this Variable";
            removeItem.Click += new EventHandler(mainForm.Menu_Remove_Node_Click);
            newNode.ContextMenu.MenuItems.Add(removeItem);


            CanTreeNode rootnode = current_CanPort.CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment");
            Boolean isInsert = false;
            if (rootnode.Nodes.Count > 0)
            {
                foreach (TreeNode node in rootnode.Nodes)
                {
                    if ((node as CanTreeNode).var_Index > newNode.var_Index)
                    {
                        isInsert = true;
                        rootnode.Nodes.Insert(node.Index, newNode);

                        break;
                    }

                }
                if (!isInsert)
                {
                    rootnode.Nodes.Add(newNode);
                }
            }
            else
            {
                rootnode.Nodes.Add(newNode);
            }

            #region add the subIndexes.
            Creat_Sub_Maping(newNode);
            #endregion
        }

        //(CanOpen)add a new data type
        public void Add_NewDataType(ushort index, string name)
        {
            
            // Adds a user data type as an empty record at the end of the data type segment, or
            // reports the index as taken. The text is "00" plus lower-case hex, so 0x4A gives
            // "004a-<name>". Entries are added later through the node's "Add New Variable" item.
            if ((current_CanPort.CanPortTreeRoot.GetChildNodeByName("Data_Type")).GetChildNodeByName(index.ToString()) == null)
            {
                CanTreeNode root = current_CanPort.CanPortTreeRoot.GetChildNodeByName("Data_Type");

                CanTreeNode node = new CanTreeNode();
                node.ContextMenuStrip = new ContextMenuStrip();
                ToolStripMenuItem addDataTypeMenuItem = new ToolStripMenuItem("Add New Variable");
                ToolStripMenuItem removeDataTypeMenuItem = new ToolStripMenuItem("Remove this Data Type");
                node.ContextMenuStrip.Items.Add(addDataTypeMenuItem);
                node.ContextMenuStrip.Items.Add(removeDataTypeMenuItem);

                addDataTypeMenuItem.Click += new EventHandler(menu_Add_SubIndex_Click);
                removeDataTypeMenuItem.Click += new EventHandler(mainForm.Menu_Remove_Node_Click);

                node.Text = "00" + Convert.ToString(index, 16) + "-" + name;
                node.Name = index.ToString();
                node.var_Name = name;
                node.var_Type = Objdict.RECORD;

                node.nodeType = CanTreeNode.treeNodeType.main_index;
                node.var_Index = index;
                root.Nodes.Add(node);
            }
            else
            {
                mainForm.txtInfor.Items.Add("Error: the data type in 0x" + string.Format("{0:X4}", index) + "is already exist!");
            }


        }

        //(CanOpen)add the generic I/O objects of CiA 401 to the device profile segment. Each is an
        //array with its count and one entry; the entry's Tag is the text format that
        //menu_Add_SubIndex_Click fills for the entries added later.
        public void Add_DS401()
        {
            // Add_DS401Object reports and skips an index that already exists, so a second import
            // adds nothing.
            Add_DS401Object(0x6000, "Read Input 8-bit", "Read Inputs 0x{0:X} to 0x{1:X}", (int)Objdict.DataType.UNSIGNED8, Objdict.Access.Read_Only);
            Add_DS401Object(0x6200, "Write Output 8-bit", "Write Outputs 0x{0:X} to 0x{1:X}", (int)Objdict.DataType.UNSIGNED8, Objdict.Access.Read_Write);
            Add_DS401Object(0x6401, "Read Analogue Input 16-bit", "Analogue Input {0:d}", (int)Objdict.DataType.INTEGER16, Objdict.Access.Read_Only);
            Add_DS401Object(0x6411, "Write Analogue Output 16-bit", "Analogue Output {0:d}", (int)Objdict.DataType.INTEGER16, Objdict.Access.Read_Write);
        }

        /// <summary>
        /// Builds one profile array with a count of 1 and entry 1 formatted with 1 and 8. This
        /// gives "Read Inputs 0x1 to 0x8", or "Analogue Input 1" for the single-placeholder
        /// formats, where the 8 is unused.
        /// </summary>
        private void Add_DS401Object(ushort index, string name, string entryFormat, int dataType, Objdict.Access access)
        {
            CanTreeNode segment = current_CanPort.CanPortTreeRoot.GetChildNodeByName("Device_Profile_Segment");
            if (segment.GetChildNodeByName(index.ToString()) != null)
            {
                mainForm.txtInfor.Items.Add("Error: the object 0x" + string.Format("{0:X4}", index) + " is already exist!");
                return;
            }
            CanTreeNode indexNode = new CanTreeNode(string.Format("{0:X4}", index) + "-" + name);
            indexNode.nodeType = CanTreeNode.treeNodeType.main_index;
            indexNode.var_Index = index;
            indexNode.var_Type = Objdict.ARRAY;
            indexNode.var_DataType = dataType;
            // Entries added later copy the index's data, access and PDO mapping among them.
            indexNode.var_Access = access;
            indexNode.var_PdoMapping = 1;
            // The shared Menu_Add_SubIndex menu lets the user add entries 2, 3 and so on through
            // menu_Add_SubIndex_Click.
            indexNode.ContextMenu = Menu_Add_SubIndex;

            CanTreeNode number = new CanTreeNode("000-Number of Entries");
            number.nodeType = CanTreeNode.treeNodeType.subindex;
            number.var_Index = index;
            number.var_SubIndex = 0;
            number.var_DataType = (int)Objdict.DataType.UNSIGNED8;
            number.var_Access = Objdict.Access.Read_Only;
            number.var_Value = 1;

            CanTreeNode entry = new CanTreeNode("001-" + string.Format(entryFormat, 1, 8));
            entry.nodeType = CanTreeNode.treeNodeType.subindex;
            entry.var_Index = index;
            entry.var_SubIndex = 1;
            entry.var_DataType = dataType;
            entry.var_Access = access;
            entry.var_PdoMapping = 1;
            entry.Tag = entryFormat;

            indexNode.Nodes.Add(number);
            indexNode.Nodes.Add(entry);
            // The segment stays sorted by index.
            int i = 0;
            while (i < segment.Nodes.Count && ((CanTreeNode)segment.Nodes[i]).var_Index < index)
            {
                i++;
            }
            segment.Nodes.Insert(i, indexNode);
        }

        //@ build the mapping table(a DataTable) for data exchange
        public void buildMappingTable(CanPort port)
        {
            // Flattens the port's PDO mappings into its monitor table, one row per mapping entry.
            // A row holds the entry's own index and sub-index, its name and raw value, and the
            // data type and current value of the object it points to. Lookups use current_CanPort,
            // which is set to port here.
            string hexString;

            mainForm.monitorView.portManager = this;
            current_CanPort = port;
            // The table is created once per port and added to the shared canOpenDS. Its name joins
            // the port name and GUID, which keeps table names distinct within the DataSet, and all
            // six columns are strings.
            if (port.mappingTable == null)
            {
                port.mappingTable = new DataTable(port.m_Name+"-"+port.m_GUID.ToString());
                DataColumn column;

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "Index";
                column.AutoIncrement = false;
                column.Caption = "Index";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "SubIndex";
                column.AutoIncrement = false;
                column.Caption = "SubIndex";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "Name";
                column.AutoIncrement = false;
                column.Caption = "Name";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "MappingInfo";
                column.AutoIncrement = false;
                column.Caption = "Value";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "Type";
                column.AutoIncrement = false;
                column.Caption = "Mapping Type";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                column = new System.Data.DataColumn();
                column.DataType = System.Type.GetType("System.String");
                column.ColumnName = "Value";
                column.AutoIncrement = false;
                column.Caption = "Mapping Value";
                column.ReadOnly = false;
                column.Unique = false;
                port.mappingTable.Columns.Add(column);

                canOpenDS.Tables.Add(port.mappingTable);

            }
            DataRow dtRow;
            CanTreeNode tmp = null;
            // 0x1600 resolves to the RPDO mapping segment, and 0x1A00 later to the TPDO one. The
            // rows are rebuilt from scratch on each call.
            CanTreeNode MappingRootNode = GetSegMenetNode(0x1600);

            port.mappingTable.Clear();


            foreach (TreeNode rootNode in MappingRootNode.Nodes)
            {
                // A mapping object with one child is read through that child. Objects with more
                // children skip sub-index 0, the count.
                if (rootNode.Nodes.Count == 1)
                {
                    tmp = (CanTreeNode)rootNode.Nodes[0];
                    dtRow = port.mappingTable.NewRow();

                    dtRow["Index"] = "0x" + string.Format("{0:X4}", ((CanTreeNode)rootNode.Nodes[0]).var_Index);
                    dtRow["SubIndex"] = "0x" + string.Format("{0:X2}", ((CanTreeNode)rootNode.Nodes[0]).var_SubIndex);
                    dtRow["Name"] = ((CanTreeNode)rootNode.Nodes[0]).var_Name.ToString();
                    dtRow["MappingInfo"] = "0x" + string.Format("{0:X}", ((CanTreeNode)rootNode.Nodes[0]).var_Value);
                    // The value's eight hex digits split into index and sub-index: 0x60000108
                    // gives "60000108", index 0x6000, and sub-index 0x01 from the two digits
                    // before the last two.
                    hexString = string.Format("{0:X8}", tmp.var_Value);
                    ushort tmpIndex = Convert.ToUInt16(hexString.Substring(0, 4), 16);
                    byte tmpsubIndex = Convert.ToByte(hexString.Substring(hexString.Length - 4, 2), 16);
                    // In this one-child case a mapping whose target is missing is skipped
                    // silently; the multi-entry case below also writes a warning.
                    if (GetSubIndexNode(tmpIndex, tmpsubIndex) == null)
                    {
                        continue;
                    }
                    // For a one-child mapping the type comes from the target object; in the
                    // multi-entry case it comes from the target entry.
                    dtRow["Type"] = (Objdict.DataType)(GetIndexNode(tmpIndex).var_DataType);
                    dtRow["Value"] = GetIndexNode(tmpIndex).GetChildNodeByName(tmpsubIndex.ToString()).var_Value.ToString();
                    // Rows are keyed by the mapping entry's index and sub-index strings, as in
                    // "(Index='0x1600') and (SubIndex='0x01')". A second row with the same key
                    // only updates the name of the first.
                    if (port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')").Length == 0)
                    {
                        port.mappingTable.Rows.Add(dtRow);
                    }
                    else
                    {
                        port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Name"] = ((CanTreeNode)rootNode.Nodes[0]).var_Name;
                    }
                }
                else if (rootNode.Nodes.Count > 1)
                {
                    for (int j = 1; j < rootNode.Nodes.Count; j++)
                    {
                        tmp = (CanTreeNode)rootNode.Nodes[j];
                        dtRow = port.mappingTable.NewRow();
                        dtRow["SubIndex"] = "0x" + string.Format("{0:X2}", tmp.var_SubIndex);
                        dtRow["Index"] = "0x" + string.Format("{0:X4}", tmp.var_Index);
                        dtRow["Name"] = ((CanTreeNode)rootNode.Nodes[j]).var_Name.ToString();
                        dtRow["MappingInfo"] = "0x" + string.Format("{0:X}", ((CanTreeNode)rootNode.Nodes[j]).var_Value);

                        hexString = string.Format("{0:X8}", tmp.var_Value);
                        ushort tmpIndex = Convert.ToUInt16(hexString.Substring(0, 4), 16);
                        byte tmpsubIndex = Convert.ToByte(hexString.Substring(hexString.Length - 4, 2), 16);
                        CanTreeNode tmpNode = GetIndexNode(tmpIndex);
                        if (tmpNode == null)
                        {
                            mainForm.txtInfor.Items.Add("Waring: " + tmp.canPort.m_Name + "RPDO Map value in index 0x" + string.Format("{0:X4}", tmp.var_Index) + " and subindex 0x" + string.Format("{0:X2}", tmp.var_SubIndex) + " is invalid!");
                            continue;
                        }
                        tmpNode = tmpNode.GetChildNodeByName(tmpsubIndex.ToString());
                        if (tmpNode != null)
                        {
                            dtRow["Type"] = (Objdict.DataType)tmpNode.var_DataType;
                            dtRow["Value"] = tmpNode.var_Value.ToString();
                        }
                        else
                        {
                            mainForm.txtInfor.Items.Add("Waring: " + tmp.canPort.m_Name + "RPDO Map value in index 0x" + string.Format("{0:X4}", tmp.var_Index) + " and subindex 0x" + string.Format("{0:X2}", tmp.var_SubIndex) + " is invalid!");
                            continue;
                        }
                        if (port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')").Length == 0)
                        {
                            port.mappingTable.Rows.Add(dtRow);
                        }
                        else
                        {
                            // A repeated key here updates the name, type and value of the existing
                            // row.
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Name"] = ((CanTreeNode)rootNode.Nodes[j]).var_Name;
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Type"] = dtRow["Type"];
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Value"] = dtRow["Value"];
                        }

                    }

                }

            }
            // The TPDO pass repeats the same steps. In its one-child case, a repeated key is
            // dropped without updating the existing row.
            MappingRootNode = GetSegMenetNode(0x1A00);

            foreach (TreeNode rootNode in MappingRootNode.Nodes)
            {
                if (rootNode.Nodes.Count == 1)
                {
                    tmp = (CanTreeNode)rootNode.Nodes[0];
                    dtRow = port.mappingTable.NewRow();
                    dtRow["Index"] = "0x" + string.Format("{0:X4}", ((CanTreeNode)rootNode.Nodes[0]).var_Index);
                    dtRow["SubIndex"] = "0x" + string.Format("{0:X2}", ((CanTreeNode)rootNode.Nodes[0]).var_SubIndex);
                    dtRow["Name"] = ((CanTreeNode)rootNode.Nodes[0]).var_Name.ToString();
                    dtRow["MappingInfo"] = "0x" + string.Format("{0:X}", ((CanTreeNode)rootNode.Nodes[0]).var_Value);
                    hexString = string.Format("{0:X8}", tmp.var_Value);
                    ushort tmpIndex = Convert.ToUInt16(hexString.Substring(0, 4), 16);
                    byte tmpsubIndex = Convert.ToByte(hexString.Substring(hexString.Length - 4, 2), 16);
                    if (GetSubIndexNode(tmpIndex, tmpsubIndex) == null)
                    {
                        continue;
                    }
                    dtRow["Type"] = (Objdict.DataType)GetIndexNode(tmpIndex).var_DataType;
                    dtRow["Value"] = GetIndexNode(tmpIndex).GetChildNodeByName(tmpsubIndex.ToString()).var_Value.ToString();
                    if (port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')").Length == 0)
                    {
                        port.mappingTable.Rows.Add(dtRow);
                    }
                }
                else if (rootNode.Nodes.Count > 1)
                {
                    for (int j = 1; j < rootNode.Nodes.Count; j++)
                    {
                        tmp = (CanTreeNode)rootNode.Nodes[j];
                        dtRow = port.mappingTable.NewRow();
                        dtRow["Index"] = "0x" + string.Format("{0:X4}", tmp.var_Index);
                        dtRow["SubIndex"] = "0x" + string.Format("{0:X2}", tmp.var_SubIndex);
                        dtRow["Name"] = ((CanTreeNode)rootNode.Nodes[j]).var_Name.ToString();
                        dtRow["MappingInfo"] = "0x" + string.Format("{0:X}", ((CanTreeNode)rootNode.Nodes[j]).var_Value);

                        hexString = string.Format("{0:X8}", tmp.var_Value);
                        ushort tmpIndex = Convert.ToUInt16(hexString.Substring(0, 4), 16);
                        byte tmpsubIndex = Convert.ToByte(hexString.Substring(hexString.Length - 4, 2), 16);
                        CanTreeNode tmpNode = GetIndexNode(tmpIndex);
                        if (tmpNode == null)
                        {
                            mainForm.txtInfor.Items.Add("Waring: " + tmp.canPort.m_Name + "TPDO Map value in index 0x" + string.Format("{0:X4}", tmp.var_Index) + " and subindex 0x" + string.Format("{0:X2}", tmp.var_SubIndex) + " is invalid!");
                            continue;
                        }
                        tmpNode = tmpNode.GetChildNodeByName(tmpsubIndex.ToString());
                        if (tmpNode != null)
                        {
                            dtRow["Type"] = (Objdict.DataType)tmpNode.var_DataType;
                            dtRow["Value"] = tmpNode.var_Value.ToString();
                        }
                        else
                        {
                            mainForm.txtInfor.Items.Add("Waring: " + tmp.canPort.m_Name + "TPDO Map value in index 0x" + string.Format("{0:X4}", tmp.var_Index) + " and subindex 0x" + string.Format("{0:X2}", tmp.var_SubIndex) + " is invalid!");
                            continue;
                        }
                        if (port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')").Length == 0)
                        {
                            port.mappingTable.Rows.Add(dtRow);
                        }
                        else
                        {
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Name"] = ((CanTreeNode)rootNode.Nodes[j]).var_Name;
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Type"] = dtRow["Type"];
                            port.mappingTable.Select("(Index='" + dtRow["Index"] + "') and (SubIndex='" + dtRow["SubIndex"] + "')")[0]["Value"] = dtRow["Value"];
                        }

                    }

                }
            }
        }

        //(CanOpen) SDO Response  NO.0
        public void OnSDOResult(UInt32 hNode, byte NodeId, UInt16 wIndex, byte SubIndex, Byte dataType, UInt32 dataLen, IntPtr pData, UInt32 abortCode, IntPtr pvArg)
        {
            // The row number goes into this local buffer, not the field of the same name, so the
            // callback shares no buffer with freshdata.
            int[] tmpindex = new int[1];
            // pvArg points to the row number that freshdata stored before the asynchronous SDO
            // read. The callback uses it to find the row to update, and frees it.
            Marshal.Copy(pvArg, tmpindex, 0, 1);
            Marshal.FreeHGlobal(pvArg);
            // An aborted read (the slave gone, say) carries no value; the row keeps its last one.
            if (abortCode != 0)
            {
                return;
            }
            // pData is readable only during the callback; the grid's table is changed on the window's thread.
            string value = Objdict.formatValue(pData, dataType, dataLen);
            // Rows belong to the mapping table of m_canPort as it stands when the answer arrives.
            DataTable table = m_canPort.mappingTable;
            mainForm.UIInvoke(delegate
            {
                table.Rows[tmpindex[0]]["Value"] = value;
                table.Rows[tmpindex[0]].AcceptChanges();
                mainForm.monitorView.Refresh();
            });
        }

        //(CanOpen) OD Data Changed event--add the address of the function that will be called when there is change to the OD data (by the data link layer)  NO.1
        public uint OnODDataChangedEvent(UInt32 hNode, UInt16 Index, Byte SubIndex, Byte DataType, UInt32 DataLen, IntPtr pData, IntPtr pvArg)
        {
            // Returns 0 and ignores its arguments.
            return 0;
        }

              
        //(CanOpen)fresh the data of device and master 
        public void freshdata(CanPort p)
        {
            // Refreshes the network state view and the visible monitor rows of p. Failures
            // anywhere are swallowed by the outer catch, and one failing row ends the row loop.
            try
            {
                acoapi.e_acoNodeState ns = acoapi.e_acoNodeState.ns_Unknown_state;
                //fresh the node states
                if (p.whoAmI == Objdict.WhoAmI.Master)
                {
                    // A master uses its own handle. A slave port is reached as a remote node of
                    // the network, and a failure there returns before anything is shown.
                    hnode = p.m_CANopenNetWork.m_hMaster;


                }
                else
                {
                    try
                    {
                        hnode = acoapi.acoGetRemoteNode(p.m_CANopenNetWork.m_hNetwork, p.m_nodeID);
                        // Guarding keeps the slave's state current; a slave gone silent turns unknown.
                        acoapi.acoReqNodeGuard(p.m_CANopenNetWork.m_hNetwork, p.m_nodeID);
                    }
                    catch
                    {
                        return;
                    }
                }
                ns = acoapi.acoGetNodeState(hnode);
              
                // The four known states pass through unchanged. Any other state is shown as
                // unknown, and CurrentTreeNode gets image 8.
                switch (ns)
                {
                    case acoapi.e_acoNodeState.ns_Initialisation:
                        
                    case acoapi.e_acoNodeState.ns_Operational:
                        
                    case acoapi.e_acoNodeState.ns_Pre_operational:
                        
                    case acoapi.e_acoNodeState.ns_Stopped:
                        
                        break;
                    default:
                        ns = acoapi.e_acoNodeState.ns_Unknown_state;
                        CurrentTreeNode.ImageIndex = 8;
                        CurrentTreeNode.SelectedImageIndex = 8;
                        break;
                }
                nodeid = acoapi.acoGetNodeId(hnode);
                mainForm.listViewNetworkState.Items[0].SubItems[1].Text = nodeid.ToString();
                // The state name loses its "ns_" prefix, so ns_Operational is shown as
                // "Operational".
                mainForm.listViewNetworkState.Items[1].SubItems[1].Text = ns.ToString().Substring(3);
                mainForm.listViewNetworkState.Refresh();
                //to fresh the data
                pdata = IntPtr.Zero;
                // A port without a mapping table has nothing to refresh.
                tmpTable = p.mappingTable;
                if (tmpTable == null)
                {
                    return;
                }
                
                // Only rows on screen are read. With 50 rows, the first displayed at 10 and 20
                // displayed, lastRow is 20 + 10 − 1 = 29. With 15 rows, first 0 and 20
                // displayable, it is clamped to 15 and then to 14.
                firstRow = mainForm.monitorView.dataGridView1.FirstDisplayedScrollingRowIndex;
                lastRow = mainForm.monitorView.dataGridView1.DisplayedRowCount(true);
                if (lastRow > p.mappingTable.Rows.Count)
                {
                    lastRow = p.mappingTable.Rows.Count;
                }
                lastRow += firstRow - 1;
                if (lastRow > p.mappingTable.Rows.Count - 1)
                {
                    lastRow = p.mappingTable.Rows.Count - 1;
                }
                for (row = firstRow; row <= lastRow; row++)
                {
                    try
                    {
                        tmp_row = p.mappingTable.Rows[row];
                        currentRow = tmp_row;
                        // Each row's Index and SubIndex name a mapping entry, and the hex form of
                        // that entry's value gives the target: "60000108" yields index 0x6000 and
                        // sub-index 0x01.
                        ushort tmpIndex = Convert.ToUInt16(string.Format("{0:X}", (GetSubIndexNode(Convert.ToUInt16(tmp_row["Index"].ToString().Substring(2), 16), Convert.ToByte(tmp_row["SubIndex"].ToString().Substring(2), 16))).var_Value).Substring(0, 4), 16);
                        byte tmpSubIndex = Convert.ToByte(string.Format("{0:X}", (GetSubIndexNode(Convert.ToUInt16(tmp_row["Index"].ToString().Substring(2), 16), Convert.ToByte(tmp_row["SubIndex"].ToString().Substring(2), 16))).var_Value).Substring(4, 2), 16);
                        pdatatype = (byte)GetDataType(tmpIndex, tmpSubIndex);
                        // The byte length is the data type's length from
                        // Objdict.DataType_Lenth_Hashtable, read as hex and divided by 8, so a
                        // length of 0x10 gives 2 bytes. The type is looked up under its enum name.
                        pdatalen = (byte)(Convert.ToInt32((string)(Objdict.DataType_Lenth_Hashtable[Convert.ToString((Objdict.DataType)pdatatype)]), 16) / 8);

                        // A master reads the entry from its own dictionary at once: an unmanaged
                        // buffer of that length is filled, formatted into the row and freed.
                        // AcceptChanges then leaves the row unmodified.
                        if (p.whoAmI == Objdict.WhoAmI.Master)
                        {
                            pdata = Marshal.AllocHGlobal((int)pdatalen);
                            acoapi.acoGetODentry(hnode, tmpIndex, tmpSubIndex, ref pdatatype, ref pdatalen, pdata);
                            currentRow["Value"] = Objdict.formatValue(pdata, pdatatype, pdatalen);
                            Marshal.FreeHGlobal(pdata);
                            currentRow.AcceptChanges();
                        }
                        else
                        {
                            // A slave row is read through an asynchronous SDO request: a 4-byte
                            // buffer carries the row number to OnSDOResult, which frees it. The
                            // node ID comes from CurrentTreeNode's port, and the 10 ms sleep
                            // spaces consecutive requests.
                            pdata = Marshal.AllocHGlobal(4);
                            tmpindex[0] = row;
                            Marshal.Copy(tmpindex, 0, pdata, 1);
                            acoapi.acoReadSDO(hnode, CurrentTreeNode.canPort.m_nodeID, tmpIndex, tmpSubIndex, pdatatype, SDOResult, pdata);
                            System.Threading.Thread.Sleep(10);
                        }


                    }
                    catch
                    {
                        // A row that cannot be resolved ends the loop here, as does a first index
                        // of −1 when no row is shown.
                        break;
                    }
                }
            }
            catch
            {
            }
        }

        
        //(CanOpen) show the monitor view
        public void ShowMonitorView()
        {
            // Binds the monitor grid to the current port's mapping table and sets widths by column
            // position: 0 Index, 1 SubIndex, 3 MappingInfo, 4 Type. Errors, such as a table not
            // yet built, are swallowed.
            try
            {
                mainForm.monitorView.portManager = this;
                mainForm.monitorView.BringToFront();
                mainForm.monitorView.dataGridView1.DataSource = current_CanPort.mappingTable;

                mainForm.monitorView.dataGridView1.Columns[0].Width = 70;
                mainForm.monitorView.dataGridView1.Columns[1].Width = 60;
                mainForm.monitorView.dataGridView1.Columns[3].Width = 80;
                mainForm.monitorView.dataGridView1.Columns[4].Width = 80;
            }
            catch
            {
            }
        }

        //(CanOpen) show a access window for the selected node for changing the value of node
        public void ShowNodeView()
        {
            // Disables every editor view, then re-enables only the one that matches
            // CurrentTreeNode's kind and fills it from the node. Segment and unrecognised nodes
            // show the picture instead.
            mainForm.panelMainView.Enabled = false;
            mainForm.main_IndexView.Enabled = false;
            mainForm.sub_IndexView.Enabled = false;
            mainForm.port_ConfigView.Enabled = false;
             
            switch (CurrentTreeNode.nodeType)
            {
                case CanTreeNode.treeNodeType.portRoot:
                    mainForm.panelMainView.Enabled = true;
                    mainForm.port_ConfigView.Enabled = true;
                   mainForm.port_ConfigView.label4.Visible = false;
                   mainForm. port_ConfigView.cmportdevice.Visible = false;
                   mainForm. port_ConfigView.labBaudrate.Visible = false;
                   mainForm. port_ConfigView.cmbaudrate.Visible = false;
                   mainForm.port_ConfigView.labBaudrate.Visible = false;
                   mainForm. port_ConfigView.cmPortType.Enabled = false; 
                   mainForm.port_ConfigView.txtPortID.Text = CurrentTreeNode.canPort.m_nodeID.ToString();
                    mainForm.port_ConfigView.txtPortName.Text = CurrentTreeNode.canPort.m_Name; 
                    
                    mainForm.port_ConfigView.portManager = this;
                    mainForm.port_ConfigView.current_Node = CurrentTreeNode; 
                    
                    // The role combo is selected by the enum's numeric value, so its items have to
                    // follow the WhoAmI order.
                    mainForm.port_ConfigView.cmPortType.SelectedIndex = (int)(CurrentTreeNode.canPort.whoAmI);
                    // A master also shows its device and baud rate; 500 is shown as "500k".
                    if (CurrentTreeNode.canPort.whoAmI == Objdict.WhoAmI.Master)
                    {
                        mainForm.port_ConfigView.label4.Visible = true;
                        mainForm.port_ConfigView.cmportdevice.Visible = true;
                        mainForm.port_ConfigView.labBaudrate.Visible = true;
                        mainForm.port_ConfigView.cmbaudrate.Visible = true;
                        mainForm.port_ConfigView.cmbaudrate.Text = CurrentTreeNode.canPort.m_baudRate.ToString() +"k";
                        mainForm.port_ConfigView.cmportdevice.Text = CurrentTreeNode.canPort.m_Device;
                    }
                   
                    mainForm.port_ConfigView.BringToFront();
                    break;
                case CanTreeNode.treeNodeType.segment:
                    mainForm.CANopen_pic.BringToFront();
                  
                    break;
                case CanTreeNode.treeNodeType.main_index:
                    mainForm.panelMainView.Enabled = true;
                    mainForm.main_IndexView.Enabled = true;
                    mainForm.main_IndexView.Enabled = true;
                    mainForm.main_IndexView.cmTpye.Enabled = false;
                    mainForm.main_IndexView.cmDataType.Enabled = false;
                    mainForm.main_IndexView.cmTpye.Visible = true;
                    mainForm.main_IndexView.cmDataType.Visible = true;
                    mainForm.main_IndexView.label5.Visible = true;
                    mainForm.main_IndexView.label4.Visible = true;

                      
                    mainForm.main_IndexView.portManager = this;
                    mainForm.main_IndexView.current_Node = CurrentTreeNode;
                    mainForm.main_IndexView.varIndex = CurrentTreeNode.var_Index;
                    mainForm.main_IndexView.varTpye = CurrentTreeNode.var_Type;
                    mainForm.main_IndexView.varName = CurrentTreeNode.var_Name;
                    mainForm.main_IndexView.txtVarName.ReadOnly = true;





                    // For objects in the manufacturer, profile and interface segments: arrays can
                    // change their data type, records show their data type's name (or nothing when
                    // the type is not found), and variables hide the type controls and allow
                    // renaming.
                    if (GetSegMenetNode(CurrentTreeNode.var_Index)== current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment")
                        || GetSegMenetNode(CurrentTreeNode.var_Index)== current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Device_Profile_Segment")
                        || GetSegMenetNode(CurrentTreeNode.var_Index)== current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Interface_Segment"))
                    {
                        if (CurrentTreeNode.var_Type == (int)Objdict.TreeNodeType.array)
                        {
                            mainForm.main_IndexView.cmDataType.Visible = true;
                            mainForm.main_IndexView.cmDataType.Enabled = true;
                        }
                        else if (CurrentTreeNode.var_Type == Objdict.RECORD)
                        {
                            mainForm.main_IndexView.cmDataType.Text = GetSegMenetNode(0x0000).GetChildNodeByName(CurrentTreeNode.var_DataType.ToString())?.var_Name;
                        }
                        else if (CurrentTreeNode.var_Type == Objdict.VAR)
                        {
                            mainForm.main_IndexView.cmDataType.Visible = false;
                            mainForm.main_IndexView.cmTpye.Visible = false;
                            mainForm.main_IndexView.label4.Visible = false;
                            mainForm.main_IndexView.label5.Visible = false;
                            mainForm.main_IndexView.txtVarName.Enabled = true;
                            mainForm.main_IndexView.txtVarName.ReadOnly = false;
                        }
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Data_Type"))
                    {
                        mainForm.main_IndexView.txtVarName.ReadOnly = true;
                        mainForm.main_IndexView.cmDataType.Visible = false;
                        mainForm.main_IndexView.cmTpye.Visible = false;
                        mainForm.main_IndexView.label4.Visible = false;
                        mainForm.main_IndexView.label5.Visible = false;
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Communication_Parameters")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("SDO_Parameters")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters")
                        
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Parameters")    
                        ||GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Mapping")
                        ||GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Mapping"))
                    {
                        mainForm.main_IndexView.txtVarName.ReadOnly = true;
                        mainForm.main_IndexView.cmDataType.Visible = false;
                        mainForm.main_IndexView.cmTpye.Visible = false;
                        mainForm.main_IndexView.label4.Visible = false;
                        mainForm.main_IndexView.label5.Visible = false;
                    }
                    else
                    {
                        mainForm.main_IndexView.txtVarName.ReadOnly = false;
                        mainForm.main_IndexView.cmDataType.Visible = false;
                        mainForm.main_IndexView.cmTpye.Visible = false;
                        mainForm.main_IndexView.label4.Visible = false;
                        mainForm.main_IndexView.label5.Visible = false;
                    }
             
                    mainForm.main_IndexView.BringToFront();
                    break;
                
                case CanTreeNode.treeNodeType.subindex:
                    // Sub-index nodes get their context menu refreshed first. The view then starts
                    // from a common state: value editable; name, data type and access locked;
                    // mapping controls hidden. A null value is replaced by 0 on the node.
                    SetConfigTreeMenu(CurrentTreeNode);
                    mainForm.panelMainView.Enabled = true;
                    mainForm.sub_IndexView.Enabled = true;
                    mainForm.sub_IndexView.portManager = this;
                    mainForm.sub_IndexView.current_Node = CurrentTreeNode;
                    mainForm.sub_IndexView.varIndex = CurrentTreeNode.var_Index;
                    mainForm.sub_IndexView.varSubIndex = CurrentTreeNode.var_SubIndex;
                    mainForm.sub_IndexView.varAccess = CurrentTreeNode.var_Access;
                    mainForm.sub_IndexView.varDataType = CurrentTreeNode.var_DataType;
                    mainForm.sub_IndexView.varName = CurrentTreeNode.var_Name;
                    mainForm.sub_IndexView.varValue = CurrentTreeNode.var_Value;
                    mainForm.sub_IndexView.txtVarName.ReadOnly = true;
                    mainForm.sub_IndexView.cmDataType.Enabled = false;
                    mainForm.sub_IndexView.cmVarAccess.Enabled = false;
                    mainForm.sub_IndexView.txtVarValue.ReadOnly = false;
                    mainForm.sub_IndexView.cmVarAccess.Visible = true;
                    mainForm.sub_IndexView.cmDataType.Visible = true;
                    mainForm.sub_IndexView.cmmappingvar.Visible = false;
                    mainForm.sub_IndexView.ckIsMapping.Visible = false;
                    mainForm.sub_IndexView.txtVarValue.Visible = true;
                    mainForm.sub_IndexView.btnHD.Enabled = true;
                    mainForm.sub_IndexView.btnHD.Visible = false;
                
                    mainForm.sub_IndexView.varValue = CurrentTreeNode.var_Value;
                    mainForm.sub_IndexView.label6.Visible = true;
                    mainForm.sub_IndexView.label7.Visible = true;
                    mainForm.sub_IndexView.ckIsMapping.Checked = false;
                    if (CurrentTreeNode.var_Value == null)
                    {
                        CurrentTreeNode.var_Value = 0;
                    }
                   
                    // Mapping entries, and the single entry under a VAR-type mapping, show their
                    // value as eight hex digits and offer the manufacturer variables to pick from.
                    if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Mapping")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Mapping"))
                    {
                        mainForm.sub_IndexView.btnHD.Visible = false;
                        if (CurrentTreeNode.var_SubIndex != 0 || ((CanTreeNode)CurrentTreeNode.Parent).var_Type == Objdict.VAR)
                        {
                            mainForm.sub_IndexView.cmmappingvar.Visible = true;
                            mainForm.sub_IndexView.cmmappingvar.Items.Clear();
                            // tmpstr is parsed as "0x" followed by four index digits and two
                            // sub-index digits, so "0x60000108" gives 0x6000, sub-index 0x01. Text
                            // of any other shape is ignored by the catch.
                            string tmpstr = mainForm.sub_IndexView.txtVarValue.Text;
                            mainForm.sub_IndexView.txtVarName.ReadOnly = false;
                            mainForm.sub_IndexView.txtVarValue.ReadOnly = false;
                            mainForm.sub_IndexView.cmVarAccess.Enabled = true;
                            if (((CanTreeNode)CurrentTreeNode.Parent).var_Type != Objdict.RECORD && ((CanTreeNode)CurrentTreeNode.Parent).var_Type != Objdict.ARRAY)
                            {
                                mainForm.sub_IndexView.cmDataType.Enabled = true;
                            }
                            mainForm.sub_IndexView.txtVarValue.Enabled = false;

                            mainForm.sub_IndexView.varValue = string.Format("{0:X8}", CurrentTreeNode.var_Value);
                            loadMappingVariable(mainForm.sub_IndexView.cmmappingvar);
                            try
                            {
                                CanTreeNode tmpnode = GetSubIndexNode(Convert.ToUInt16(tmpstr.Substring(2, 4), 16), Convert.ToByte(tmpstr.Substring(6, 2), 16));
                                if (tmpnode != null)
                                {
                                    // The text uses the same lower-case "[xxxxsubyy]name" form as
                                    // loadMappingVariable, so it matches one of the listed items.
                                    mainForm.sub_IndexView.cmmappingvar.Text = "[" + string.Format("{0:x4}", tmpnode.var_Index) + "sub" + string.Format("{0:x2}", tmpnode.var_SubIndex) + "]" + tmpnode.var_Name;
                                }
                            }
                            catch
                            {
                            }
                        }
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("RPDO_Parameters")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("TPDO_Parameters"))
                    {
                        mainForm.sub_IndexView.btnHD.Visible = false;
                        // PDO parameter entries other than sub-index 0 become editable, including
                        // their access.
                        if (CurrentTreeNode.var_SubIndex != 0)
                        {
                            mainForm.sub_IndexView.btnHD.Visible = true;
                            mainForm.sub_IndexView.btnHD.Enabled = true;
                            mainForm.sub_IndexView.cmVarAccess.Enabled = true;
                            mainForm.sub_IndexView.txtVarValue.Enabled = true;
                        }
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Data_Type"))
                    {
                        mainForm.sub_IndexView.btnHD.Visible = true;
                        mainForm.sub_IndexView.cmVarAccess.Visible = false;
                        mainForm.sub_IndexView.txtVarValue.Visible = false;
                        mainForm.sub_IndexView.cmmappingvar.Visible = false;
                        mainForm.sub_IndexView.ckIsMapping.Visible = false;
                        mainForm.sub_IndexView.label6.Visible = false;
                        mainForm.sub_IndexView.label7.Visible = false;
                        mainForm.sub_IndexView.btnHD.Visible = false;
                        // Predefined data types below 0x0040 stay locked. Fields of user types at
                        // any position after the first can be renamed and retyped.
                        if (CurrentTreeNode.var_Index < 0x0040)
                        {
                            mainForm.sub_IndexView.cmDataType.Enabled = false;
                        }
                        else if (CurrentTreeNode.Index > 0)
                        {
                            mainForm.sub_IndexView.txtVarName.ReadOnly = false;
                            mainForm.sub_IndexView.cmDataType.Enabled = true;
                        }
             
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Communication_Parameters"))
                    {
                        // Communication entries under a record or array are editable except the
                        // first child. A variable's single entry is editable.
                        if (((CanTreeNode)CurrentTreeNode.Parent).var_Type == Objdict.RECORD || ((CanTreeNode)CurrentTreeNode.Parent).var_Type == Objdict.ARRAY)
                        {
                            if (CurrentTreeNode.Index > 0)
                            {
                                mainForm.sub_IndexView.btnHD.Visible = true;
                                mainForm.sub_IndexView.btnHD.Enabled = true;
                                mainForm.sub_IndexView.txtVarValue.Enabled = true;
                            }
                        }
                        else if (((CanTreeNode)CurrentTreeNode.Parent).var_Type == Objdict.VAR)
                        {
                            mainForm.sub_IndexView.btnHD.Visible = true;
                            mainForm.sub_IndexView.btnHD.Enabled = true;
                            mainForm.sub_IndexView.txtVarValue.Enabled = true;
                        }
                       
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Device_Profile_Segment")
                        || GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("Interface_Segment"))
                    {
                        // Manufacturer, profile and interface entries: array elements after
                        // sub-index 0 get value, mapping flag and access controls, and a
                        // variable's entry gets all controls editable. The mapping box is ticked
                        // when the entry is PDO-mappable.
                        mainForm.sub_IndexView.btnHD.Visible = true;
                        if (((CanTreeNode)CurrentTreeNode.Parent).var_Type == (int)Objdict.TreeNodeType.array)
                        {
                            if (CurrentTreeNode.var_SubIndex > 0)
                            {
                                mainForm.sub_IndexView.txtVarValue.Enabled = true;
                                mainForm.sub_IndexView.ckIsMapping.Visible = true;
                                if (((CanTreeNode)CurrentTreeNode.Parent).var_Type == (int)Objdict.TreeNodeType.array)
                                {
                                    mainForm.sub_IndexView.cmVarAccess.Enabled = true;
                                }
                            }
                        }
                        else if (((CanTreeNode)CurrentTreeNode.Parent).var_Type == (int)Objdict.TreeNodeType.variable)
                        {
                            mainForm.sub_IndexView.cmDataType.Enabled = true;
                            mainForm.sub_IndexView.cmVarAccess.Enabled = true;
                            mainForm.sub_IndexView.ckIsMapping.Visible = true;
                            mainForm.sub_IndexView.txtVarValue.Enabled = true;
                            mainForm.sub_IndexView.txtVarName.ReadOnly = false;
                        }
                        if (CurrentTreeNode.var_PdoMapping == 1)
                        {
                            mainForm.sub_IndexView.ckIsMapping.Checked = true;
                        }
                    }
                    else if (GetSegMenetNode(CurrentTreeNode.var_Index) == current_CanPort.m_CanPortTreeRoot.GetChildNodeByName("SDO_Parameters"))
                    {
                        // SDO entries, and below them entries in no listed segment, get an
                        // editable value with the mapping controls hidden.
                        mainForm.sub_IndexView.cmmappingvar.Visible = false;
                        mainForm.sub_IndexView.txtVarValue.Enabled = true;
                        mainForm.sub_IndexView.ckIsMapping.Visible = false;
                        mainForm.sub_IndexView.label6.Visible = true;
                        mainForm.sub_IndexView.label7.Visible = true;
                        mainForm.sub_IndexView.btnHD.Visible = true; 
                        mainForm.sub_IndexView.btnHD.Enabled = true;
                    }
                    else
                    {
                        mainForm.sub_IndexView.cmmappingvar.Visible = false;
                        mainForm.sub_IndexView.ckIsMapping.Visible = false;
                        mainForm.sub_IndexView.label6.Visible = true;
                        mainForm.sub_IndexView.label7.Visible = true;
                        mainForm.sub_IndexView.btnHD.Visible = true;
                        mainForm.sub_IndexView.btnHD.Enabled = true;
                        
                    }
                    mainForm.sub_IndexView.BringToFront();
                    break;
                default:
                    mainForm.CANopen_pic.BringToFront();
                    break;
            }
        }

        //(CanOpen)load the mapping variables
        public void loadMappingVariable(System.Windows.Forms.ComboBox cm)
        {
            // Fills the combo with the pickable manufacturer variables as lower-case
            // "[xxxxsubyy]name". A record or array adds each entry after sub-index 0, as in
            // "[2000sub01]<name>"; a variable adds one item built from the main node's sub-index
            // and its first child's name.
            int i = 0;
            cm.Items.Clear();
            foreach (TreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("Manufacture_Segment").Nodes)
            {
                if ((node as CanTreeNode).var_Type == (int)Objdict.TreeNodeType.record || (node as CanTreeNode).var_Type == (int)Objdict.TreeNodeType.array)
                {
                    i = 1;
                    for (; i < node.Nodes.Count; i++)
                    {
                        cm.Items.Add("[" + string.Format("{0:x4}", ((CanTreeNode)node).var_Index) + "sub" + string.Format("{0:x2}", i) + "]" + ((CanTreeNode)node.Nodes[i]).var_Name);
                    }
                }
                else
                {
                    cm.Items.Add("[" + string.Format("{0:x4}", ((CanTreeNode)node).var_Index) + "sub" + string.Format("{0:x2}", ((CanTreeNode)node).var_SubIndex) + "]" + ((CanTreeNode)node.Nodes[0]).var_Name);
                }
            }
        }

		//(CanOpen)return the data type of the data array
		public int GetDataType(string dataTypeName)
        {
            // A linear search of the data type segment by var_Name; the first match wins. It
            // returns that node's index, which for the basic types equals their data type code, or
            // −1 when nothing matches.
            foreach (TreeNode node in current_CanPort.CanPortTreeRoot.GetChildNodeByName("Data_Type").Nodes)
            {
                if (((CanTreeNode)node).var_Name == dataTypeName)
                {
                    return ((CanTreeNode)node).var_Index;
                }
            }
            return -1;
        }

        //(CanOpen)return the data type of a specific mapping variable
        public int GetDataType(ushort index, byte subindex)
        {
            // Returns the data type code of an entry, or 0xFF when the entry cannot be found.
            if (GetSubIndexNode(index, subindex) != null)
            {
                return GetSubIndexNode(index, subindex).var_DataType;
            }
            else
            {
                return 0xff;
            }
        }

        //(CanOpen) get the IndexInfor of a complex data type
        public CanTreeNode GetStuctTypeRootNode(string name)
        {
            // Finds a data type node by its Name, the decimal index, such as "64" for 0x0040.
            return current_CanPort.CanPortTreeRoot.GetChildNodeByName("Data_Type").GetChildNodeByName(name);
        }

        //(CanOpen) check that the input parameter is valid or not
        public static bool CheckInputNodeValue(string nodeValue, ref bool isHex)
        {
            // With a 0x or 0X prefix, every following character must be 0–9 or a–f in either case:
            // "0x1aF" passes, "0x1G" fails, and a bare "0x" passes as hex. Without a prefix,
            // IsNumber decides and a pass sets isHex to false; on a failure isHex keeps the value
            // the caller passed in.
            if (nodeValue.StartsWith("0x") || nodeValue.StartsWith("0X"))
            {
                for (int i = 2; i < nodeValue.Length; i++)
                {
                    if ((string.Compare(nodeValue.Substring(i, 1), "a", true) < 0
                        || string.Compare(nodeValue.Substring(i, 1), "f", true) > 0)
                        && (string.Compare(nodeValue.Substring(i, 1), "0") < 0 || string.Compare(nodeValue.Substring(i, 1), "9") > 0))
                    {
                        isHex = false;
                        return false;
                    }
                }
                isHex = true;
                return true;
            }
            else
            {
                if (IsNumber(nodeValue))
                {
                    isHex = false;
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        
        //monitor the real-time data
        public void monitorMappingData()
        {
        }


        //(CanOpen) Check the default values in the EDS file to see whether the values are the same as the value defined in configuration tree. No need to do this for the data that have been changed manually.
        public void CheckEDSConfig(CanPort port)
        {
            CanTreeNode rootNode = null;
            CanTreeNode subNode = null;
            foreach (TreeNode tmpNode in port.CanPortTreeRoot.Nodes)
            {
                rootNode = (CanTreeNode)tmpNode;
                if (GetSegMenetNode(0x1000) == rootNode)
                {
                    foreach (TreeNode tmpNode1 in rootNode.Nodes)
                    {
                        subNode = (CanTreeNode)tmpNode1;
                        if (subNode.var_Index == 0x100C)
                        {
                        }
                        else if (subNode.var_Index == 0x100D)
                        {

                        }

                    }
                }
                foreach (TreeNode tmpNode1 in tmpNode.Nodes)
                {
                    subNode = (CanTreeNode)tmpNode1;
                    if (GetIndexNode(0) == subNode)
                    {
                    }
                }
            }
        }


    }
}
