/*
 * Edits one object-dictionary entry from the tree: its hex index, its name, and its object code
 * and data type in two combo boxes. The owner sets current_Node and portManager, then the
 * varIndex, varName and varTpye setters fill the controls. Those assignments raise the controls'
 * change events, and the handlers write straight back into current_Node and its sub-index
 * children. Changing the object code rebuilds the entry's children from a lone sub-index 0. Most
 * edits set Objdict.dirty, but the combo boxes only do so outside MainForm.ShowNode.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    public class View_MainIndex : System.Windows.Forms.UserControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmDataType = new System.Windows.Forms.ComboBox();
            this.cmTpye = new System.Windows.Forms.ComboBox();
            this.txtVarName = new System.Windows.Forms.TextBox();
            this.txtVarIndex = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // cmDataType
            // 
            this.cmDataType.Location = new System.Drawing.Point(165, 141);
            this.cmDataType.Name = "cmDataType";
            this.cmDataType.Size = new System.Drawing.Size(217, 21);
            this.cmDataType.TabIndex = 17;
            this.cmDataType.SelectedIndexChanged += new System.EventHandler(this.cmDataType_SelectedIndexChanged);
            // 
            // cmTpye
            // 
            this.cmTpye.Items.AddRange(new object[] {
            "Variable",
            "Array",
            "Record",
            "Domain"});
            this.cmTpye.Location = new System.Drawing.Point(165, 166);
            this.cmTpye.Name = "cmTpye";
            this.cmTpye.Size = new System.Drawing.Size(217, 21);
            this.cmTpye.TabIndex = 16;
            this.cmTpye.SelectedIndexChanged += new System.EventHandler(this.cmTpye_SelectedIndexChanged);
            // 
            // txtVarName
            // 
            this.txtVarName.Location = new System.Drawing.Point(165, 117);
            this.txtVarName.Name = "txtVarName";
            this.txtVarName.Size = new System.Drawing.Size(217, 20);
            this.txtVarName.TabIndex = 15;
            this.txtVarName.TextChanged += new System.EventHandler(this.txtVarName_TextChanged);
            this.txtVarName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtVarName_KeyPress);
            // 
            // txtVarIndex
            // 
            this.txtVarIndex.Location = new System.Drawing.Point(165, 93);
            this.txtVarIndex.Name = "txtVarIndex";
            this.txtVarIndex.ReadOnly = true;
            this.txtVarIndex.Size = new System.Drawing.Size(217, 20);
            this.txtVarIndex.TabIndex = 14;
            this.txtVarIndex.Leave += new System.EventHandler(this.txtVarIndex_Leave);
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(92, 141);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(82, 21);
            this.label5.TabIndex = 18;
            this.label5.Text = "Data Type";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(92, 166);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(106, 21);
            this.label4.TabIndex = 19;
            this.label4.Text = "Object Code";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(92, 117);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(73, 20);
            this.label3.TabIndex = 20;
            this.label3.Text = "Name";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(92, 93);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(68, 20);
            this.label2.TabIndex = 21;
            this.label2.Text = "Index";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Arial Black", 12F, System.Drawing.FontStyle.Underline);
            this.label1.Location = new System.Drawing.Point(89, 68);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(178, 22);
            this.label1.TabIndex = 22;
            this.label1.Text = "Main Index View";
            // 
            // View_MainIndex
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cmDataType);
            this.Controls.Add(this.cmTpye);
            this.Controls.Add(this.txtVarName);
            this.Controls.Add(this.txtVarIndex);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Name = "View_MainIndex";
            this.Size = new System.Drawing.Size(412, 319);
            this.Load += new System.EventHandler(this.View_MainIndex_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.ComboBox cmDataType;
        public System.Windows.Forms.ComboBox cmTpye;
        public System.Windows.Forms.TextBox txtVarName;
        public System.Windows.Forms.TextBox txtVarIndex;
        public System.Windows.Forms.Label label5;
        public System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        /// <summary>
        /// The entry being edited. The property setters and most handlers use it without a null
        /// check, so assign it before setting varName or varTpye.
        /// </summary>
        public CanTreeNode current_Node;
        public CanPortManger portManager;

        /// <summary>
        /// The index shown in hex: the getter parses txtVarIndex in base 16, so "1018" gives
        /// 0x1018, and the setter writes four uppercase digits, so 0x1A becomes "001A".
        /// </summary>
        public int varIndex
        {
            get { return Convert.ToInt32(this.txtVarIndex.Text,16); }
            set
            {
                // Indexes 0x0000 to 0x003F lock the name, data type and object code; this view
                // only disables them and never enables them again.
                if (value >= 0x0000 && value < 0x0040)
                {
                    this.txtVarName.ReadOnly = true;
                    this.cmDataType.Enabled = false;
                    this.cmTpye.Enabled = false;
                }
                this.txtVarIndex.Text = string.Format("{0:X4}", value);
            }
        }
        public string varName
        {
            get { return this.txtVarName.Text; }
            set
            {
                // A null name is taken from the tree text after its five-character index prefix,
                // so "1018-Identity" gives "Identity". Assigning txtVarName also runs
                // txtVarName_TextChanged, which rebuilds the node text.
                if (value == null)
                    value = current_Node.Text.Substring(5);
                this.txtVarName.Text = value;
                // Sub-index 0 of an ARRAY entry gets a read-only name; this cast needs
                // current_Node to have a parent node.
                if (((CanTreeNode)this.current_Node.Parent).var_Type == Objdict.ARRAY && this.current_Node.Name=="0")
                    this.txtVarName.ReadOnly = true;
            }
        }
        /// <summary>
        /// Combo positions 0 to 3 map to VAR, ARRAY, RECORD and DOMAIN; any other position,
        /// including -1 with nothing selected, reads as DOMAIN.
        /// </summary>
        public int varTpye
        {
            get { 
                if (this.cmTpye.SelectedIndex == 0) return Objdict.VAR;
                if (this.cmTpye.SelectedIndex == 1) return Objdict.ARRAY;
                if (this.cmTpye.SelectedIndex == 2) return Objdict.RECORD;
                return Objdict.DOMAIN;
            }
            set
            {

                // The list is cleared first so each object code refills only its own choices;
                // DOMAIN leaves it empty. Setting cmTpye.SelectedIndex raises
                // cmTpye_SelectedIndexChanged, which rebuilds nothing while the value matches
                // current_Node.var_Type.
                this.cmDataType.Items.Clear();
                if (value == Objdict.VAR)
                {
                    this.cmTpye.SelectedIndex = 0;
                    for (int i = 0; i < Objdict.baseVarDataType.Length; i++)
                    {
                        this.cmDataType.Items.Add(Objdict.baseVarDataType[i]);
                    }
                    this.cmDataType.Text = current_Node.var_Name;
                }
                if (value == Objdict.ARRAY)
                {
                    for (int i = 0; i < Objdict.baseVarDataType.Length; i++)
                    {
                        this.cmDataType.Items.Add(Objdict.baseVarDataType[i]);
                    }
                    this.cmTpye.SelectedIndex = 1;
                    // The element type is read from sub-index 1 when there is one, else from
                    // sub-index 0. Its number is then looked up by name among the children of
                    // GetSegMenetNode(0).
                    if (this.current_Node.Nodes.Count > 1)
                    {
                        this.cmDataType.Text = portManager.GetSegMenetNode(0).GetChildNodeByName(((CanTreeNode)(current_Node.Nodes[1])).var_DataType.ToString()).var_Name;
                    }
                    else
                    {
                        this.cmDataType.Text = portManager.GetSegMenetNode(0).GetChildNodeByName(((CanTreeNode)(current_Node.Nodes[0])).var_DataType.ToString()).var_Name;
                    }
                }
                if (value == Objdict.RECORD)
                {
                    this.cmTpye.SelectedIndex = 2;
                    // Indexes below 0x0FFF are looked up by their own index among
                    // GetSegMenetNode(1)'s children. Higher ones are looked up by the entry's data
                    // type number, but only when the port's current tree node is a sub-index;
                    // otherwise the data type text is not set here.
                    if (current_Node.var_Index < 0x0FFF)
                    {
                        this.cmDataType.Text = portManager.GetSegMenetNode(1).GetChildNodeByName(current_Node.var_Index.ToString()).var_Name;
                    }
                    else if (portManager.CurrentTreeNode.nodeType == CanTreeNode.treeNodeType.subindex)
                    {
                        this.cmDataType.Text = portManager.GetSegMenetNode(1).GetChildNodeByName(current_Node.var_DataType.ToString()).var_Name;

                    }

                }
                if (value == Objdict.DOMAIN)
                {
                    this.cmTpye.SelectedIndex = 3;
                }
            }
        }
        public View_MainIndex()
        {
            InitializeComponent();
        }

        private void View_MainIndex_Load(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// When the chosen object code differs from the entry's, all its sub-indexes are dropped
        /// and one UNSIGNED8 sub-index 0 with the same index is added. The data type list is then
        /// refilled for the new code.
        /// </summary>
        private void cmTpye_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (current_Node.var_Type != this.varTpye)
            {
                current_Node.Nodes.Clear();
                this.cmDataType.Items.Clear();
                current_Node.var_Type = this.varTpye;
                CanTreeNode child = new CanTreeNode("000-Number of Entries");
                child.var_Index = this.current_Node.var_Index;
                child.nodeType = CanTreeNode.treeNodeType.subindex;
                child.var_DataType = (int)Objdict.DataType.UNSIGNED8;
                child.var_SubIndex = 0;
                current_Node.Nodes.Add(child);
                if (current_Node.var_Type == Objdict.ARRAY)
                {
                    child.var_Name = "000-Number of Entries";
                    for (int i = 0; i < Objdict.baseVarDataType.Length; i++)
                    {
                        this.cmDataType.Items.Add(Objdict.baseVarDataType[i]);
                    }
                    // Selecting position 3 raises cmDataType_SelectedIndexChanged, which may apply
                    // that type.
                    this.cmDataType.SelectedIndex = 3;
                
                }
                else if (current_Node.var_Type == Objdict.VAR)
                {
                    child.var_Name = current_Node.var_Name;
                    for (int i = 0; i < Objdict.baseVarDataType.Length; i++)
                    {
                        this.cmDataType.Items.Add(Objdict.baseVarDataType[i]);
                    }
                    this.cmDataType.SelectedIndex = 3;
                }
                else if (current_Node.var_Type == Objdict.RECORD)
                {
                    // RECORD offers the record types found under the port's "Data_Type" node; the
                    // first is selected as soon as the list has an item.
                    foreach (CanTreeNode typeNode in this.portManager.getCurrentPort(current_Node).CanPortTreeRoot.GetChildNodeByName("Data_Type").Nodes)
                    {
                        if (typeNode.var_Type == Objdict.RECORD)
                            this.cmDataType.Items.Add(typeNode.var_Name);
                        if (this.cmDataType.Items.Count > 0)
                            this.cmDataType.SelectedIndex = 0;
                    }
                }
            }


            // Skipped while MainForm.ShowNode fills the view, so only a user's choice marks the
            // project changed.
            if (!Objdict.nodeViewChange)
            {
                Objdict.dirty = true;
            }
        }

        private void cmDataType_SelectedIndexChanged(object sender, EventArgs e)
        {

            // Entries in the same segment as GetSegMenetNode(0) keep their type. Otherwise the
            // number for the chosen name goes to the port's current tree node, and sub-indexes
            // from 1 up take current_Node's type, while sub-index 0 keeps its own.
            if (portManager.GetSegMenetNode(this.current_Node.var_Index) != portManager.GetSegMenetNode(0))
            {
                portManager.CurrentTreeNode.var_DataType = portManager.GetDataType(cmDataType.Text);
                for (int i = 1; i < current_Node.Nodes.Count; i++)
                {
                    ((CanTreeNode)(current_Node.Nodes[i])).var_DataType = current_Node.var_DataType;
                }
            }
            if (!Objdict.nodeViewChange)
            {
                Objdict.dirty = true;
            }
        }

        /// <summary>
        /// Enter commits the name and keeps the first five characters of the node text. Every key
        /// press, even one that changes nothing, marks the project changed.
        /// </summary>
        private void txtVarName_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r')
            {
                this.current_Node.Text = this.current_Node.Text.Substring(0, 5) + this.txtVarName.Text;
                this.current_Node.var_Name = this.txtVarName.Text;
            }
            Objdict.dirty = true;
        }

        /// <summary>
        /// Leaving the index box commits the name the same way as Enter, untrimmed; it does nothing
        /// when no entry is set.
        /// </summary>
        private void txtVarIndex_Leave(object sender, EventArgs e)
        {
            if (this.current_Node == null)
            {
                return;
            }
            this.current_Node.Text = this.current_Node.Text.Substring(0, 5) + this.txtVarName.Text;
            this.current_Node.var_Name = this.txtVarName.Text;
        }

        private void txtVarName_TextChanged(object sender, EventArgs e)
        {
            // Rebuilds the node text from the index as four hex digits: index 0x2000 with "Speed "
            // gives "2000-Speed ", while var_Name stores the trimmed "Speed".
            this.current_Node.Text = string.Format("{0:X4}-", this.current_Node.var_Index) + this.txtVarName.Text;
            this.current_Node.var_Name = this.txtVarName.Text.Trim();
        }


    }
}
