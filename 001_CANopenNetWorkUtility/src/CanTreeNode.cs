/*
 * Wraps a WinForms TreeNode so each node in the CANopen network tree carries a node kind, an
 * optional CAN port and a DataInfor record of object-dictionary fields. The var_ properties read
 * and write that record. Setting nodeType picks the tree icon. Setting var_Index or var_SubIndex
 * also keeps Name, Text and var_Name in step, so nodeType and Text should be set before the index.
 * canPort is inherited lazily from ancestors, and CheckError uses Objdict.formatValue to test
 * whether a subindex value fits its data type.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Tree node whose var_ properties all read and write m_DataInfor, so that record must be
    /// usable before InitNode runs in either constructor.
    /// </summary>
    public class CanTreeNode : TreeNode
    {
        /// <summary>
        /// Node kinds; the nodeType setter maps each one to a fixed image index.
        /// </summary>
        public enum treeNodeType
        {
            Network,
            portRoot,
            SlaveNodes,
            segment,
            main_index,
            subindex
        }
        private treeNodeType m_nodeType;

        public ContextMenu m_ContextMenu;

        /// <summary>
        /// Backing store for var_Type, var_Value, var_Access, var_Index, var_SubIndex, var_Name,
        /// var_DataType and var_PdoMapping.
        /// </summary>
        public DataInfor m_DataInfor;

        public UserControl m_NodeView;
        private CanPort m_canport;
        private string m_Name;
        

        public object maxValue;
        public object minValue;

        /// <summary>
        /// Copies only the port, Name and Text; children, nodeType and the data record are not
        /// copied, so the copy starts with InitNode defaults.
        /// </summary>
        public override object Clone()
        {
            CanTreeNode newNode = new CanTreeNode();
            newNode.m_canport = m_canport;
            newNode.Name = Name;
            newNode.Text = Text;
            return newNode;
        }

        /// <summary>
        /// Scans only direct children and returns the first whose Name matches, or null; a child
        /// that is not a CanTreeNode makes the foreach cast throw.
        /// </summary>
        public CanTreeNode GetChildNodeByName(string node_Name)
        {
            // Name holds the decimal index or subindex set by var_Index or var_SubIndex, e.g.
            // index 0x1000 gives "4096".
            foreach (CanTreeNode tempnode in Nodes)
            {
                if (tempnode.Name == node_Name)
                {
                    return tempnode;
                }
            }
            return null;
        }

        /// <summary>
        /// Lazily inherits the port from the parent chain and caches it in m_canport, so a later
        /// reparenting does not change an already found port.
        /// </summary>
        public CanPort canPort
        {
            get
            {
                // The search stops at a SlaveNodes parent, so a node directly under SlaveNodes
                // gets a port only if one is assigned to it.
                if ((m_canport == null) && (Parent != null) && (((CanTreeNode)Parent).nodeType != treeNodeType.SlaveNodes))
                {
                    m_canport = (Parent as CanTreeNode).canPort;
                }
                return m_canport;
            }

            set
            {
                m_canport = value;
            }

        }

        public CanTreeNode(string text)
        {
            this.Text = text;
            InitNode();
        }

        /// <summary>
        /// Defaults for a fresh node: read-write access, VAR object code and value 0.
        /// </summary>
        public void InitNode()
        {
            this.var_Access = Objdict.Access.Read_Write;
            this.var_Type = Objdict.VAR;
            this.var_Value = 0;
        }

        public int var_Type
        {
            get { return m_DataInfor.var_Type; }
            set { m_DataInfor.var_Type = value; }
        }

        public object var_Value
        {
            get { return m_DataInfor.var_Value; }
            set { m_DataInfor.var_Value = value; }
        }

        public int var_PdoMapping
        {
            get { return m_DataInfor.var_IsPDOMapping; }
            set { m_DataInfor.var_IsPDOMapping = value; }
        }

        /// <summary>
        /// Image indexes: Network 0, portRoot 1, segment 2, SlaveNodes 3, main_index 4, subindex 5;
        /// other values leave the icon unchanged.
        /// </summary>
        public CanTreeNode.treeNodeType nodeType
        {
            get { return m_nodeType; }
            set
            {
                m_nodeType = value;
                if (m_nodeType == CanTreeNode.treeNodeType.main_index)
                {
                    this.SelectedImageIndex = 4;
                    this.ImageIndex = 4;
                }
                else if (m_nodeType == CanTreeNode.treeNodeType.segment)
                {
                    this.SelectedImageIndex = 2;
                    this.ImageIndex = 2;
                }
                else if (m_nodeType == CanTreeNode.treeNodeType.portRoot)
                {
                    this.SelectedImageIndex = 1;
                    this.ImageIndex = 1;
                }
                else if (m_nodeType == CanTreeNode.treeNodeType.subindex)
                {
                    this.SelectedImageIndex = 5;
                    this.ImageIndex = 5;
                }
                else if (m_nodeType == CanTreeNode.treeNodeType.Network)
                {
                    this.SelectedImageIndex = 0;
                    this.ImageIndex = 0;
                }
                else if (m_nodeType == CanTreeNode.treeNodeType.SlaveNodes)
                {
                    this.SelectedImageIndex = 3;
                    this.ImageIndex = 3;
                }
            }
        }

        public Objdict.Access var_Access
        {
            get { return m_DataInfor.var_Access; }
            set { m_DataInfor.var_Access = value; }
        }

        public UInt16 var_Index
        {
            get { return m_DataInfor.var_Index; }
            set
            {
                m_DataInfor.var_Index = value;
                // For a main_index node, the first five characters of Text are dropped to get the
                // name, so a non-empty Text shorter than five characters makes Substring throw.
                if ((nodeType == treeNodeType.main_index) && (Text != ""))
                {
                    var_Name = Text.Substring(5);
                    this.Name = value.ToString();
                }
                else if ((this.nodeType == treeNodeType.subindex) && (Text != ""))
                {
                    // Subindex Text has a four-character prefix, three hex digits and a dash, as
                    // built in var_SubIndex.
                    this.var_Name = Text.Substring(4);
                }

            }
        }

        public byte var_SubIndex
        {
            get { return m_DataInfor.var_SunIndex; }
            set
            {
                m_DataInfor.var_SunIndex = value;
                // Name becomes the decimal subindex so GetChildNodeByName can find it.
                this.Name = value.ToString();
                if (Text == "")
                {

                    // Empty Text is built from the stored name, e.g. subindex 10 with name "Mode"
                    // gives "00A-Mode".
                    Text = string.Format("{0:X3}", value) + "-" + m_DataInfor.var_Name;

                }
                else
                {
                    // Otherwise the name is taken back out of Text after the four-character
                    // prefix.
                    m_DataInfor.var_Name = Text.Substring(4);
                }

                if (this.nodeType == treeNodeType.subindex)
                {
                    m_DataInfor.var_Type = Objdict.VAR;
                    // A data type of -1 means none has been set yet; subindex nodes then default
                    // to INTEGER16.
                    if (m_DataInfor.var_DataType == -1)
                    {
                        m_DataInfor.var_DataType = (int)(Objdict.DataType.INTEGER16);
                    }
                }
            }
        }

        public string var_Name
        {
            get { return m_DataInfor.var_Name; }
            set { m_DataInfor.var_Name = value; }
        }

        public int var_DataType
        {
            get { return m_DataInfor.var_DataType; }
            set { m_DataInfor.var_DataType = value; }
        }

        /// <summary>
        /// Returns false when a subindex value cannot be turned into bytes of its data type; other
        /// node kinds always pass.
        /// </summary>
        public Boolean CheckError()
        {
            byte len = 0;
            string datatype = "";
            if (this.nodeType == treeNodeType.subindex)
            {
                string sValue = this.var_Value.ToString().Trim();
                datatype = Convert.ToString((Objdict.DataType)this.var_DataType);
                // A hex value is first turned into decimal text, because formatValue only accepts
                // what IsNumber accepts; e.g. "0x1A" for UNSIGNED8 becomes "26". Other types keep
                // the prefixed text.
                if ((sValue.StartsWith("0x") || sValue.StartsWith("0X")))
                {
                    if (CanPortManger.Is16Jinz(sValue.Substring(2)) == false)
                    {
                        return false;
                    }
                    if (datatype.StartsWith("U"))
                    {
                        sValue = Convert.ToUInt64(sValue.TrimEnd(), 16).ToString();
                    }
                    else if ((datatype.StartsWith("I")) || (datatype.StartsWith("B")))
                    {
                        sValue = Convert.ToInt64(sValue.TrimEnd(), 16).ToString();
                    }
                }
                else if (CanPortManger.IsNumber(sValue) == false)
                {
                    return false;
                }
                // len is only filled as a side effect here; the result matters only for whether it
                // is null.
                if (Objdict.formatValue(sValue, (byte)this.var_DataType, ref len) == null)
                {
                    return false;
                }
            }
            return true;
        }

        public CanTreeNode()
        {
            this.InitNode();
        }
    }
}
