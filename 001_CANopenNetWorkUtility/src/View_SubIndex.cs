/*
 * Edits one sub-index of an object dictionary through text boxes, combo boxes, a checkbox and a
 * hex/decimal toggle. The typed properties convert between control text and dictionary values:
 * index and sub-index as fixed-width hex, access as the combo position, data type by name through
 * portManager, and value as text. Each change handler writes its field into current_Node and sets
 * Objdict.dirty. The handlers do nothing while current_Node is null or Objdict.nodeViewChange is
 * true. The value box is committed only on Enter or on leaving the field, through
 * DoTxtVarValueChange, which validates the text before keeping it.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Shows one sub-index of the selected port's dictionary; CanPortManger.ShowNodeView fills it
    /// and chooses which fields may be edited. Edits are written back to current_Node.
    /// </summary>
    public class View_SubIndex : System.Windows.Forms.UserControl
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
            this.txtVarIndex = new System.Windows.Forms.TextBox();
            this.txtVarSubIndex = new System.Windows.Forms.TextBox();
            this.txtVarName = new System.Windows.Forms.TextBox();
            this.cmDataType = new System.Windows.Forms.ComboBox();
            this.cmVarAccess = new System.Windows.Forms.ComboBox();
            this.txtVarValue = new System.Windows.Forms.TextBox();
            this.btnHD = new System.Windows.Forms.Button();
            this.cmmappingvar = new System.Windows.Forms.ComboBox();
            this.ckIsMapping = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // txtVarIndex
            // 
            this.txtVarIndex.Location = new System.Drawing.Point(165, 93);
            this.txtVarIndex.Name = "txtVarIndex";
            this.txtVarIndex.ReadOnly = true;
            this.txtVarIndex.Size = new System.Drawing.Size(217, 20);
            this.txtVarIndex.TabIndex = 1;
            // 
            // txtVarSubIndex
            // 
            this.txtVarSubIndex.Location = new System.Drawing.Point(165, 117);
            this.txtVarSubIndex.Name = "txtVarSubIndex";
            this.txtVarSubIndex.ReadOnly = true;
            this.txtVarSubIndex.Size = new System.Drawing.Size(217, 20);
            this.txtVarSubIndex.TabIndex = 2;
            // 
            // txtVarName
            // 
            this.txtVarName.Location = new System.Drawing.Point(165, 141);
            this.txtVarName.Name = "txtVarName";
            this.txtVarName.Size = new System.Drawing.Size(217, 20);
            this.txtVarName.TabIndex = 3;
            this.txtVarName.TextChanged += new System.EventHandler(this.txtVarName_TextChanged);
            // 
            // cmDataType
            // 
            this.cmDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmDataType.Location = new System.Drawing.Point(165, 165);
            this.cmDataType.Name = "cmDataType";
            this.cmDataType.Size = new System.Drawing.Size(217, 21);
            this.cmDataType.TabIndex = 4;
            this.cmDataType.SelectedIndexChanged += new System.EventHandler(this.cmDataType_SelectedIndexChanged);
            // 
            // cmVarAccess
            // 
            this.cmVarAccess.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmVarAccess.Items.AddRange(new object[] {
            "Constant",
            "Read Only",
            "Read Write",
            "Write Only",
            "None"});
            this.cmVarAccess.Location = new System.Drawing.Point(165, 190);
            this.cmVarAccess.Name = "cmVarAccess";
            this.cmVarAccess.Size = new System.Drawing.Size(217, 21);
            this.cmVarAccess.TabIndex = 5;
            this.cmVarAccess.SelectedIndexChanged += new System.EventHandler(this.cmVarAccess_SelectedIndexChanged);
            // 
            // txtVarValue
            // 
            this.txtVarValue.Location = new System.Drawing.Point(165, 215);
            this.txtVarValue.Name = "txtVarValue";
            this.txtVarValue.Size = new System.Drawing.Size(167, 20);
            this.txtVarValue.TabIndex = 6;
            this.txtVarValue.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtVarValue_KeyDown);
            this.txtVarValue.Leave += new System.EventHandler(this.txtVarValue_Leave);
            // 
            // btnHD
            // 
            this.btnHD.Location = new System.Drawing.Point(336, 214);
            this.btnHD.Name = "btnHD";
            this.btnHD.Size = new System.Drawing.Size(46, 22);
            this.btnHD.TabIndex = 7;
            this.btnHD.Text = "Dec";
            this.btnHD.Click += new System.EventHandler(this.btnHD_Click);
            // 
            // cmmappingvar
            // 
            this.cmmappingvar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmmappingvar.Location = new System.Drawing.Point(165, 240);
            this.cmmappingvar.Name = "cmmappingvar";
            this.cmmappingvar.Size = new System.Drawing.Size(217, 21);
            this.cmmappingvar.TabIndex = 8;
            this.cmmappingvar.SelectedIndexChanged += new System.EventHandler(this.cmmappingvar_SelectedIndexChanged);
            // 
            // ckIsMapping
            // 
            this.ckIsMapping.Location = new System.Drawing.Point(165, 265);
            this.ckIsMapping.Name = "ckIsMapping";
            this.ckIsMapping.Size = new System.Drawing.Size(217, 21);
            this.ckIsMapping.TabIndex = 9;
            this.ckIsMapping.Text = "PDO Mapping";
            this.ckIsMapping.CheckedChanged += new System.EventHandler(this.ckIsMapping_CheckedChanged);
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Arial Black", 12F, System.Drawing.FontStyle.Underline);
            this.label1.Location = new System.Drawing.Point(89, 68);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(178, 22);
            this.label1.Text = "Sub Index View";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(92, 93);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(68, 20);
            this.label2.Text = "Index";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(92, 117);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(68, 20);
            this.label3.Text = "Sub Index";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(92, 141);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(68, 20);
            this.label4.Text = "Name";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(92, 165);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(68, 21);
            this.label5.Text = "Data Type";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(92, 190);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(68, 21);
            this.label6.Text = "Access";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(92, 215);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(68, 20);
            this.label7.Text = "Value";
            this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // View_SubIndex
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.txtVarIndex);
            this.Controls.Add(this.txtVarSubIndex);
            this.Controls.Add(this.txtVarName);
            this.Controls.Add(this.cmDataType);
            this.Controls.Add(this.cmVarAccess);
            this.Controls.Add(this.txtVarValue);
            this.Controls.Add(this.btnHD);
            this.Controls.Add(this.cmmappingvar);
            this.Controls.Add(this.ckIsMapping);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label7);
            this.Name = "View_SubIndex";
            this.Size = new System.Drawing.Size(412, 319);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.TextBox txtVarIndex;
        public System.Windows.Forms.TextBox txtVarSubIndex;
        public System.Windows.Forms.TextBox txtVarName;
        public System.Windows.Forms.ComboBox cmDataType;
        public System.Windows.Forms.ComboBox cmVarAccess;
        public System.Windows.Forms.TextBox txtVarValue;
        public System.Windows.Forms.Button btnHD;
        public System.Windows.Forms.ComboBox cmmappingvar;
        public System.Windows.Forms.CheckBox ckIsMapping;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        public System.Windows.Forms.Label label6;
        public System.Windows.Forms.Label label7;
        /// <summary>
        /// The dictionary node that every handler writes to; while it is null, all edits are
        /// ignored.
        /// </summary>
        public CanTreeNode current_Node;
        /// <summary>
        /// Needed by varDataType and the mapping combo to resolve data type names and codes, and by
        /// DoTxtVarValueChange to reach the info list.
        /// </summary>
        public CanPortManger portManager;
        // true while the value is shown in hex ("0x..."); btnHD switches to decimal and back.
        private bool isHexShow = true;

        /// <summary>
        /// Reads and writes the index as hex text with four digits, e.g. 0x1800 is shown as "1800"
        /// and parsed back with base 16.
        /// </summary>
        public int varIndex
        {
            get { return Convert.ToInt32(this.txtVarIndex.Text, 16); }
            set { this.txtVarIndex.Text = string.Format("{0:X4}", value); }
        }
        /// <summary>
        /// Two hex digits, e.g. sub-index 1 is shown as "01".
        /// </summary>
        public byte varSubIndex
        {
            get { return Convert.ToByte(this.txtVarSubIndex.Text, 16); }
            set { this.txtVarSubIndex.Text = string.Format("{0:X2}", value); }
        }
        public string varName
        {
            get { return this.txtVarName.Text; }
            set { this.txtVarName.Text = value; }
        }
        /// <summary>
        /// The conversion is purely positional: the five cmVarAccess items must stay in the same
        /// order as the numeric values of Objdict.Access.
        /// </summary>
        public Objdict.Access varAccess
        {
            get { return (Objdict.Access)this.cmVarAccess.SelectedIndex; }
            set { this.cmVarAccess.SelectedIndex = (int)value; }
        }
        /// <summary>
        /// The getter maps the shown name back to a type code through portManager. The setter
        /// rebuilds the list from the children of segment 0 in their node order. Because the items
        /// follow that order, the matching node's Index is also its position in the combo. A value
        /// with no node of that name leaves nothing selected (-1).
        /// </summary>
        public int varDataType
        {
            get { return portManager.GetDataType(this.cmDataType.Text); }
            set
            {
                this.cmDataType.Items.Clear();
                foreach (CanTreeNode node in portManager.GetSegMenetNode(0).Nodes)
                {
                    this.cmDataType.Items.Add(node.var_Name);
                }
                CanTreeNode typeNode = portManager.GetSegMenetNode(0).GetChildNodeByName(value.ToString());
                // Changing the selection raises cmDataType_SelectedIndexChanged. Its SelectedIndex
                // < 0 guard covers both the cleared list and a name that isn't found.
                this.cmDataType.SelectedIndex = (typeNode == null) ? -1 : typeNode.Index;
            }
        }
        /// <summary>
        /// A number is shown in hex ("0x1A") or decimal as btnHD chooses; text is shown as it is.
        /// </summary>
        public object varValue
        {
            get { return this.txtVarValue.Text; }
            set
            {
                // Text and floating values are shown with ToString. Sending a double to the {0:X}
                // format below would throw, so they must be caught here first.
                if (value is string || value is double || value is float)
                {
                    this.txtVarValue.Text = value.ToString();
                }
                else
                {
                    // Integral values follow the toggle: 4660 is shown as "0x1234" in hex mode and
                    // as "4660" in decimal mode.
                    this.txtVarValue.Text = isHexShow ? "0x" + string.Format("{0:X}", value) : value.ToString();
                }
            }
        }

        public View_SubIndex()
        {
            InitializeComponent();
        }

        private void txtVarName_TextChanged(object sender, EventArgs e)
        {
            if (current_Node == null || Objdict.nodeViewChange)
            {
                return;
            }
            // Keeps the first four characters of the tree text and appends the new name, e.g.
            // "001-Speed1" with the name typed as "Rate" becomes "001-Rate". The stored var_Name
            // is trimmed, but the tree text is not.
            this.current_Node.Text = this.current_Node.Text.Substring(0, 4) + this.txtVarName.Text;
            this.current_Node.var_Name = this.txtVarName.Text.Trim();
            Objdict.dirty = true;
        }

        private void cmDataType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (current_Node == null || Objdict.nodeViewChange || this.cmDataType.SelectedIndex < 0)
            {
                return;
            }
            // The code is taken through varDataType, so it comes from the name shown in the combo,
            // not from the combo index.
            this.current_Node.var_DataType = this.varDataType;
            Objdict.dirty = true;
        }

        private void cmVarAccess_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (current_Node == null || Objdict.nodeViewChange)
            {
                return;
            }
            this.current_Node.var_Access = this.varAccess;
            Objdict.dirty = true;
        }

        private void ckIsMapping_CheckedChanged(object sender, EventArgs e)
        {
            if (current_Node == null || Objdict.nodeViewChange)
            {
                return;
            }
            // The node stores the flag as 1 or 0, not as a bool.
            this.current_Node.var_PdoMapping = this.ckIsMapping.Checked ? 1 : 0;
            Objdict.dirty = true;
        }

        /// <summary>
        /// An item reads "[2000sub01]Name"; the mapping entry is index(4) subindex(2) bit length(2)
        /// in hex, e.g. 0x20000108 for an UNSIGNED8.
        /// </summary>
        private void cmmappingvar_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (current_Node == null || Objdict.nodeViewChange || this.cmmappingvar.SelectedIndex < 0)
            {
                return;
            }
            string item = this.cmmappingvar.Text;
            // For "[2000sub00]Speed", characters 1–4 give the index "2000" and characters 8–9 give
            // the sub-index "00".
            ushort index = Convert.ToUInt16(item.Substring(1, 4), 16);
            byte subIndex = Convert.ToByte(item.Substring(8, 2), 16);
            // The referenced object's type code becomes its enum name, which is then used as the
            // key into DataType_Lenth_Hashtable.
            string dataType = Convert.ToString((Objdict.DataType)portManager.GetDataType(index, subIndex));
            // Concatenates index, sub-index and the length text from the table. For an UNSIGNED8
            // this is "2000"+"00"+"08", parsed from hex to 0x20000008.
            this.current_Node.var_Value = Convert.ToInt64(item.Substring(1, 4) + item.Substring(8, 2) + Objdict.DataType_Lenth_Hashtable[dataType], 16);
            // Passed as a string, so the box shows "20000008" with no "0x" prefix, whatever the
            // toggle says.
            this.varValue = string.Format("{0:X8}", this.current_Node.var_Value);
            Objdict.dirty = true;
        }

        private void btnHD_Click(object sender, EventArgs e)
        {
            isHexShow = !isHexShow;
            // The button caption names the mode that the next click switches to, not the current
            // mode.
            this.btnHD.Text = isHexShow ? "Dec" : "Hex";
            if (current_Node != null)
            {
                // Redraws the stored value in the new mode; text that was typed but not committed
                // is replaced.
                this.varValue = current_Node.var_Value;
            }
        }

        private void txtVarValue_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter)
            {
                // Enter reports an invalid value in a message box; leaving the field reports it
                // only as a line in the info list.
                DoTxtVarValueChange(true);
            }
        }

        private void txtVarValue_Leave(object sender, EventArgs e)
        {
            DoTxtVarValueChange(false);
        }

        /// <summary>
        /// Writes the typed value (decimal, or hex with "0x") back as a number when it fits the
        /// node's data type; otherwise the old value is restored and the error shown (a message
        /// box with showDialog, else a line in txtInfor).
        /// </summary>
        public void DoTxtVarValueChange(bool showDialog)
        {
            // A read-only or disabled value box means the value isn't editable here, so nothing is
            // written.
            if (current_Node == null || this.txtVarValue.ReadOnly || !this.txtVarValue.Enabled)
            {
                return;
            }
            string sValue = this.txtVarValue.Text.Trim();
            object oldValue = current_Node.var_Value;
            bool isHex = false;
            // The raw text is stored first so CheckError can validate it against the node's data
            // type; on failure the old value is put back.
            current_Node.var_Value = sValue;
            if (!CanPortManger.CheckInputNodeValue(sValue, ref isHex) || !current_Node.CheckError())
            {
                current_Node.var_Value = oldValue;
                string strError = "Error: The value " + sValue + " is invalid for " + Convert.ToString((Objdict.DataType)current_Node.var_DataType) + ", restore to the orig value";
                if (showDialog)
                {
                    MessageBox.Show(strError, "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    portManager.mainForm.txtInfor.Items.Add(strError);
                }
                // Redisplays the restored value in the current hex/decimal mode, replacing the
                // rejected text.
                this.varValue = oldValue;
                return;
            }
            if (isHex)
            {
                // CheckInputNodeValue set isHex, so the first two characters are the prefix:
                // "0x64" becomes 100.
                current_Node.var_Value = Convert.ToInt64(sValue.Substring(2), 16);
            }
            else if (sValue.Contains("."))
            {
                // Any dot means a double, e.g. "1.5" becomes 1.5.
                current_Node.var_Value = Convert.ToDouble(sValue);
            }
            else
            {
                current_Node.var_Value = Convert.ToInt64(sValue);
            }
            // Boxed Equals also compares types, so writing 10 as a long over an old int 10 still
            // counts as a change and marks the dictionary dirty.
            if (!current_Node.var_Value.Equals(oldValue))
            {
                Objdict.dirty = true;
            }
        }
    }
}
