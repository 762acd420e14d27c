/*
 * A dialog for choosing which CANopen communication-profile entries (indexes 0x1000 to 0x1029)
 * exist as children of the tree node m_CommuNode. On Load it splits a fixed catalog of 19 labels
 * into Source (absent from the tree) and Destination (present), matching children by the decimal
 * form of the index. The arrow buttons move labels between the lists, keep each list in ascending
 * hex order and set the shared Objdict.dirty flag; Cancel puts that flag back. OK brings the tree
 * in line with Destination: it adds nodes built by Add_Communication with default sub-entries and
 * removes nodes whose labels stayed in Source. m_CommuNode must be set before the form loads.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
	public class Dlg_AddCommunitionService : System.Windows.Forms.Form
	{
        private System.ComponentModel.IContainer components;
        private ListBox listboxSource;
        private ListBox listboxDestination;
        private Label label3;
        private Label label2;
        private Label label1;
        private Button btnAdd;
        private Button btnRemove;
        private Button btnOK;
        private Button btnCancle;
        private Label txtSelectName;

        public CanTreeNode m_DataTypeNode;
        /// <summary>
        /// The tree node whose children are the communication indexes. Load, btnOK_Click and
        /// Add_Communication all dereference it, so the caller must assign it before showing the
        /// dialog, and Add_Communication also needs it to have at least one child.
        /// </summary>
        public CanTreeNode m_CommuNode;
        public CanTreeNode m_CurrentNode;
        public CanPortManger m_PortManger;
        // Objdict.dirty as the dialog found it, given back on Cancel.
        bool m_Dirty = Objdict.dirty;

        /// <summary>
        /// Maps each index, boxed as int, to a label of the form "XXXX-Name": four uppercase hex
        /// digits, a dash, then the name. The list handlers parse Substring(0,4) as hex, and
        /// Add_Communication takes the name from Substring(5), so every label must keep that
        /// layout.
        /// </summary>
        Hashtable serviceItems = new Hashtable();
        /// <summary>
        /// The same 19 keys as serviceItems, in ascending order. Load walks this array by position
        /// because Hashtable enumeration order is not defined, so the lists come out sorted only
        /// through this array. It must stay the same length as serviceItems, or Load will index
        /// past its end or skip keys.
        /// </summary>
        public int[]  node_index = { 0x1000, 0x1001, 0x1002, 0x1003, 0x1005, 0x1006, 0x1007, 0x1008, 0x1009, 0x100A, 0x100C, 0x100D, 0x1014, 0x1015, 0x1016, 0x1017, 0x1018, 0x1020, 0x1029};
        
        enum service
        {
            PDO=1,
            SDO=2,
            COM=3,
        }

        #region Dispose
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion
        #region Component Designer generated code
        /// <summary>
        /// Designer layout. btnOK and btnCancle carry DialogResult values, so after their Click
        /// handlers run, the form closes and ShowDialog returns OK or Cancel. Only listboxSource is
        /// wired to the selection handler that fills txtSelectName.
        /// </summary>
        private void InitializeComponent()
		{
            this.listboxSource = new System.Windows.Forms.ListBox();
            this.listboxDestination = new System.Windows.Forms.ListBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancle = new System.Windows.Forms.Button();
            this.txtSelectName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // listboxSource
            // 
            this.listboxSource.FormattingEnabled = true;
            this.listboxSource.Location = new System.Drawing.Point(12, 50);
            this.listboxSource.Name = "listboxSource";
            this.listboxSource.Size = new System.Drawing.Size(215, 108);
            this.listboxSource.TabIndex = 0;
            this.listboxSource.SelectedIndexChanged += new System.EventHandler(this.listboxSource_SelectedIndexChanged);
            // 
            // listboxDestination
            // 
            this.listboxDestination.FormattingEnabled = true;
            this.listboxDestination.Location = new System.Drawing.Point(275, 50);
            this.listboxDestination.Name = "listboxDestination";
            this.listboxDestination.Size = new System.Drawing.Size(206, 108);
            this.listboxDestination.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(272, 33);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(96, 18);
            this.label3.TabIndex = 5;
            this.label3.Text = "Destination";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(9, 33);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(84, 14);
            this.label2.TabIndex = 6;
            this.label2.Text = "Source";
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Arial Black", 11F, System.Drawing.FontStyle.Underline);
            this.label1.Location = new System.Drawing.Point(8, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(239, 22);
            this.label1.TabIndex = 7;
            this.label1.Text = "Communition Service";
            // 
            // btnAdd
            // 
            this.btnAdd.Location = new System.Drawing.Point(233, 67);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(36, 21);
            this.btnAdd.TabIndex = 8;
            this.btnAdd.Text = "-->";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Location = new System.Drawing.Point(233, 105);
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.Size = new System.Drawing.Size(36, 21);
            this.btnRemove.TabIndex = 9;
            this.btnRemove.Text = "<--";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(351, 167);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(62, 26);
            this.btnOK.TabIndex = 10;
            this.btnOK.Text = "OK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancle
            // 
            this.btnCancle.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancle.Location = new System.Drawing.Point(419, 166);
            this.btnCancle.Name = "btnCancle";
            this.btnCancle.Size = new System.Drawing.Size(62, 26);
            this.btnCancle.TabIndex = 11;
            this.btnCancle.Text = "Cancle";
            this.btnCancle.UseVisualStyleBackColor = true;
            this.btnCancle.Click += new System.EventHandler(this.btnCancle_Click);
            // 
            // txtSelectName
            // 
            this.txtSelectName.AutoSize = true;
            this.txtSelectName.Location = new System.Drawing.Point(15, 167);
            this.txtSelectName.Name = "txtSelectName";
            this.txtSelectName.Size = new System.Drawing.Size(0, 13);
            this.txtSelectName.TabIndex = 12;
            // 
            // Dlg_AddCommunitionService
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(491, 200);
            this.Controls.Add(this.listboxSource);
            this.Controls.Add(this.listboxDestination);
            this.Controls.Add(this.txtSelectName);
            this.Controls.Add(this.btnCancle);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Dlg_AddCommunitionService";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Communition Configration";
            this.Load += new System.EventHandler(this.Dlg_AddCommunitionService_Load);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

		#region Contructor
		/// <summary>
		/// Controls are created first, then the catalog is filled. The keys here must match
		/// node_index, and every label must start with its own index in four hex digits so the
		/// parsing elsewhere finds the right entry.
		/// </summary>
		public Dlg_AddCommunitionService()
		{
			InitializeComponent();
            serviceItems.Add(0x1000, "1000-Device Type");
            serviceItems.Add(0x1001, "1001-Error Register");
            serviceItems.Add(0x1002, "1002-Manufacturer Status Register");
            serviceItems.Add(0x1003, "1003-Pre-defined Error Field");
            serviceItems.Add(0x1005, "1005-SYNC COB ID");
            serviceItems.Add(0x1006, "1006-Communication / Cycle Period");
            serviceItems.Add(0x1007, "1007-Synchronous Windows Length");
            serviceItems.Add(0x1008, "1008-Manufacture Device Name");
            serviceItems.Add(0x1009, "1009-Manufacturer Hardware Version");
            serviceItems.Add(0x100A, "100A-Manufacturer Software Version");
            serviceItems.Add(0x100C, "100C-Guard Time");
            serviceItems.Add(0x100D, "100D-Life Time Factor ");
            serviceItems.Add(0x1014, "1014-COB-ID EMCY");
            serviceItems.Add(0x1015, "1015-Inhibit Time Emergency");
            serviceItems.Add(0x1016, "1016-Consumer Heartbeat Timer");
            serviceItems.Add(0x1017, "1017-Producer HeartbeatTime");
            serviceItems.Add(0x1018, "1018-Identity");
            serviceItems.Add(0x1020, "1020-Verify Configuration");
            serviceItems.Add(0x1029, "1029-Error Behavior");
            
		}
		#endregion

		#region  Event Handler
		private void Dlg_AddCommunitionService_Load(object sender, System.EventArgs e)
		{
			// Both lists are cleared so they hold only what this pass adds.
			listboxSource.Items.Clear();
			listboxDestination.Items.Clear();
			// serviceItems.Count is used as the bound for node_index, which works only while both
			// hold the same 19 entries.
			for(int i=0;i<serviceItems.Count;i++)
			{
                // Children are looked up by the decimal string of the index, which is the Name
                // that Add_Communication gives new nodes. For example, 0x1005 is looked up as
                // "4101". A label goes to Destination if that child exists and to Source
                // otherwise, so both lists stay ascending.
                if (m_CommuNode.GetChildNodeByName(node_index[i].ToString()) != null)
                {
                    listboxDestination.Items.Add(serviceItems[node_index[i]]);
                }
                else
                {
                    listboxSource.Items.Add(serviceItems[node_index[i]]);
                }
			}
		}

		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			int itemIndex=0;
			int pos=0;
			if(listboxSource.SelectedItem!=null)
			{
				// Reads the index back from the label text. "1005-SYNC COB ID" gives 0x1005, which
				// is 4101.
				int index = Convert.ToInt32(listboxSource.SelectedItem.ToString().Substring(0,4),16);
				// Stops at the first entry with a larger index. If there is none, pos ends at
				// Count and the insert appends. Example: with 1000 and 1005 in Destination, moving
				// 1003 stops at position 1 and lands between them.
				for(pos=0;pos<listboxDestination.Items.Count;pos++)
				{
					itemIndex = Convert.ToInt32(listboxDestination.Items[pos].ToString().Substring(0,4),16);
					if(itemIndex>index)
					{
						break;
					}
				}
				// The insert must come before the removal. The removal takes the item out of
				// Source, after which SelectedItem no longer refers to it.
				listboxDestination.Items.Insert(pos,listboxSource.SelectedItem);
				listboxSource.Items.Remove(listboxSource.SelectedItem);
			}
            // Set on every click, even when nothing is selected. btnCancle_Click restores the
            // value saved when the dialog was created.
            Objdict.dirty = true;
		}
		
		/// <summary>
		/// Mirror of btnAdd_Click: moves the selected Destination label back into Source, at its
		/// sorted position.
		/// </summary>
		private void btnRemove_Click(object sender, System.EventArgs e)
		{
			int itemIndex=0;
			int pos=0;
			if(listboxDestination.SelectedItem!=null)
			{
				int index = Convert.ToInt32(listboxDestination.SelectedItem.ToString().Substring(0,4),16);
				// Finds the first Source label with a larger index, or the end of the list.
				// Example: with 1000 and 1008 in Source, returning 1005 stops at pos 1 and goes
				// between them.
				for(pos=0;pos<listboxSource.Items.Count;pos++)
				{
					itemIndex = Convert.ToInt32(listboxSource.Items[pos].ToString().Substring(0,4),16);
					if(itemIndex>index)
					{
						break;
					}
				}
				// The same order as in btnAdd_Click: insert while the selection still names the
				// item, then remove it from Destination.
				listboxSource.Items.Insert(pos,listboxDestination.SelectedItem);
				listboxDestination.Items.Remove(listboxDestination.SelectedItem);
			}
            Objdict.dirty = true;
		}

		/// <summary>
		/// Applies the lists to the tree when the dialog closes with OK. First it adds missing
		/// nodes for Destination labels, then it removes nodes for Source labels. Afterwards, the
		/// children of m_CommuNode among these 19 indexes are exactly the Destination entries.
		/// Children with other indexes are not looked at.
		/// </summary>
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			ushort tempIndex;
			for(int i=0;i<listboxDestination.Items.Count;i++)
			{
				// Parsed as ushort because Add_Communication takes a ushort. The ToString that
				// follows gives the decimal child name, such as "4096" for 0x1000.
				tempIndex = Convert.ToUInt16(listboxDestination.Items[i].ToString().Substring(0,4),16);
                // Entries already in the tree are left alone, so their sub-entry values stay as
                // they are and are not rebuilt with defaults.
                if (m_CommuNode.GetChildNodeByName(tempIndex.ToString()) == null)
                {
                    Add_Communication(tempIndex);
                }
			}
			for(int i=0;i<listboxSource.Items.Count;i++)
			{
				tempIndex = Convert.ToUInt16(listboxSource.Items[i].ToString().Substring(0,4),16);
				// Labels that were in Source from the start have no child, so the lookup returns
				// null and nothing happens for them.
				if(m_CommuNode.GetChildNodeByName(tempIndex.ToString())!=null)
				{
                    // Detaching the index node also drops its sub-entry nodes and any values set
                    // on them.
                    m_CommuNode.GetChildNodeByName(tempIndex.ToString()).Remove();
				}
			}
		}

        /// <summary>
        /// Only btnOK_Click changes m_CommuNode, so leaving through Cancel needs no rollback of the
        /// tree, only of the dirty flag.
        /// </summary>
        private void btnCancle_Click(object sender, EventArgs e)
        {
            // Undoes the shared flag that Add and Remove set while the dialog was open.
            Objdict.dirty = m_Dirty;
        }
		#endregion

		#region  Self handler
		/// <summary>
		/// Builds one index node with its default sub-index children and inserts it under
		/// m_CommuNode in ascending var_Index order. nodeIndex must be a key of serviceItems; for
		/// any other value the lookup gives null and the ToString call throws. An index with no
		/// matching case below still gets inserted, with no children.
		/// </summary>
		public void Add_Communication(ushort nodeIndex)
		{
			CanTreeNode indexNode = new CanTreeNode();
			CanTreeNode sub0 , sub1, sub2, sub3, sub4;
			sub0 = sub1= sub2=sub3 = sub4 =null;
			indexNode.nodeType = CanTreeNode.treeNodeType.main_index;
            indexNode.var_Index = nodeIndex;
            // Decimal name, for example "4119" for 0x1017. This is the form that Load and
            // btnOK_Click look up.
            indexNode.Name = nodeIndex.ToString();
			// The cast to int is required. The Hashtable keys are boxed ints, and a boxed ushort
			// never equals a boxed int, so looking up the ushort directly would return null.
			// Substring(5) drops the "XXXX-" prefix.
			indexNode.var_Name = serviceItems[(int)nodeIndex].ToString().Substring(5);
			// Rebuilds the display text from the number. For 0x1017 it gives "1017-Producer
			// HeartbeatTime".
			indexNode.Text = String.Format("{0:X4}",nodeIndex)+"-"+indexNode.var_Name;

			// Each case builds the sub-index nodes for one index. For 0x1003, 0x1016, 0x1020 and
			// 0x1029, the parent is marked ARRAY with an element data type, and sub-index 0 holds
			// a value equal to the number of sub-indexes that follow it.
			switch(nodeIndex)
			{
				#region Communition Service 1000 --------------------  device type
				case 0x1000:
					sub0 = new CanTreeNode("000-Device Type");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Name = "Device Type";
					indexNode.Nodes.Add(sub0);
					break;

				#endregion  ---------------------------------------------------------------

				#region Communition Service 1001 -------------  error register

				case 0x1001:
					sub0 = new CanTreeNode("000-Error Register");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "Error Register";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
					indexNode.Nodes.Add(sub0);
					break;

				#endregion  ---------------------------------------------------------------
			
				#region Communition Service 1002 ---------------------  Manufacture status register
				case 0x1002:
					sub0 = new CanTreeNode("000-Manufauture Status Register");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "Manufauture Status Register";
                    sub0.var_Index = nodeIndex;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED32;
                    sub0.var_SubIndex = 0;
					indexNode.Nodes.Add(sub0);
					break;

				#endregion  ------------------------------------------------------------
			
				#region Communition Service 1003  --------------------- pre-defined  error field
				case 0x1003:
                    // Sub-index 0 is given the value 1 because exactly one further entry,
                    // sub-index 1, is created below.
                    indexNode.var_Type = Objdict.ARRAY;
                    indexNode.var_DataType = (int)Data_Type.UNSIGNED32;
					sub0 = new CanTreeNode("000-Number of Errors");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
					sub0.var_Name = "Number of Errors";
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Number of Errors";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
					sub0.var_Value = 1;
					sub1 = new CanTreeNode("001-Standard Error Field");
					sub1.var_Name = "Standard Error Field";
					sub1.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub1.var_Access = Objdict.Access.Read_Only;
                    sub1.var_Name = "Standard Error Field";
                    sub1.var_Index = nodeIndex;
                    sub1.var_SubIndex = 1;
                    sub1.var_Type = Objdict.VAR;
                    sub1.var_DataType = (int)Data_Type.UNSIGNED32;
					// Children are added in sub-index order, so the tree shows 000 before 001.
					indexNode.Nodes.Add(sub0);
					indexNode.Nodes.Add(sub1);

					break;
				#endregion  -------------------------------------------------------
			
				#region Communition Service 1005  ---------------------  SYNC cob id
				case 0x1005:
					sub0 = new CanTreeNode("000-SYNC Cob ID");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "SYNC Cob ID";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED32;
                    sub0.var_Value = 0x80;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion -------------------------------------------------------

				#region Communition Service 1006  ---------------------  communition period
				case 0x1006:
					sub0 = new CanTreeNode("000-Communication Cycle Period");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Communication Cycle Period";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED32;
                    sub0.var_Value = 0;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion -------------------------------------------------------

				#region Communition Service 1007  ------------------------  synchronize window length
				case 0x1007:
					sub0 = new CanTreeNode("000-Synchronous Window Length");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Synchronous Window Length";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED32;
                    sub0.var_Value = 0;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion  ------------------------------------------------------------

				#region Communition Service 1008  ------------------ manufacure device name
				case 0x1008:
					sub0 = new CanTreeNode("000-Manufacture Device Name");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Constant;
                    sub0.var_Name = "Manufacture Device Name";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.VISIBLE_STRING;
                    sub0.var_Value = 0;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion -------------------------------------------------------

				#region Communition Service  1009 --------------------  manufacture hardware version
				case 0x1009:
					sub0 = new CanTreeNode("000-Manufacture Hardware Version");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Constant;
                    sub0.var_Name = "Manufacture Hardware Version";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.VISIBLE_STRING;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion -------------------------------------------------------

				#region Communition Service 100A=----------------- manufacture software version
				case 0x100A:
					sub0 = new CanTreeNode("000-Manufacture Software Version");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Constant;
                    sub0.var_Name = "Manufacture Software Version";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.VISIBLE_STRING;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion  ------------------------------------------------------------

				#region Communition Service 100C ----------------- guard time
				case 0x100C:
					sub0 = new CanTreeNode("000-Guard Time");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Guard Time";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED16;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 100D  ---------------------  life time factor
				case 0x100D:
					sub0 = new CanTreeNode("000-Life Time Factor");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Life Time Factor";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 1014 ----------------- COB ID EMCY
				case 0x1014:
					sub0 = new CanTreeNode("000-COB-ID EMCY");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "COB-ID EMCY";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED32;
                    sub0.var_Value = 0x80;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 1015 ----------------- Inhibit Time Emergency
				case 0x1015:
					sub0 = new CanTreeNode("000-Inhibit Time Emergency");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Inhibit Time Emergency";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED16;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 1016 ----------------- Heartbeat time
				case 0x1016:
                    // Same pattern as 0x1003. Sub-index 0 has the value 1 to match the single
                    // consumer entry at sub-index 1.
                    indexNode.var_Type = Objdict.ARRAY;
                    indexNode.var_DataType = (int)Data_Type.UNSIGNED32;
					sub0 = new CanTreeNode("000-Number of Errors");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "Number of Errors";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
                    sub0.var_Value = 1;
					sub1 = new CanTreeNode("001-Consumer Heartbeat Time");
					sub1.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub1.var_Access = Objdict.Access.Read_Write;
                    sub1.var_Name = "Consumer Heartbeat Time";
                    sub1.var_Index = nodeIndex;
                    sub1.var_SubIndex = 1;
                    sub1.var_Type = Objdict.VAR;
                    sub1.var_DataType = (int)Data_Type.UNSIGNED32;
					indexNode.Nodes.Add(sub0);
					indexNode.Nodes.Add(sub1);				
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 1017 ----------------- Producer heartbeat time
				case 0x1017:
					sub0 = new CanTreeNode("000-Producer Heartbeat Time");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Producer Heartbeat Time";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED16;
                    sub0.var_Value = 0;
					indexNode.Nodes.Add(sub0);
					break;
				#endregion ------------------------------------------------------------

				#region Communition Service 1018  ---------------------- identity
				case 0x1018:
					sub0 = new CanTreeNode("000-Number of Entries");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Write;
                    sub0.var_Name = "Number of Entries";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
                    // The value 4 matches the four entries created below at sub-indexes 1 to 4.
                    // Unlike the array cases, this parent keeps whatever var_Type and var_DataType
                    // it had from construction.
                    sub0.var_Value = 4;

					sub1 = new CanTreeNode("001-Vendor ID");
					sub1.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub1.var_Access = Objdict.Access.Read_Write;
                    sub1.var_Name = "Vendor ID";
                    sub1.var_Index = nodeIndex;
                    sub1.var_SubIndex = 1;
					sub1.var_Type = Objdict.VAR;
					sub1.var_DataType = (int)Data_Type.UNSIGNED32;


					sub2 = new CanTreeNode("002-Product Code");
					sub2.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub2.var_Access = Objdict.Access.Read_Write;
                    sub2.var_Name = "Product Code";
                    sub2.var_Index = nodeIndex;
                    sub2.var_SubIndex = 2;
                    sub2.var_Type = Objdict.VAR;
                    sub2.var_DataType = (int)Data_Type.UNSIGNED32;


					sub3 = new CanTreeNode("003-Revision Number");
					sub3.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub3.var_Access = Objdict.Access.Read_Write;
                    sub3.var_Name = "Revision Number";
                    sub3.var_Index = nodeIndex;
                    sub3.var_SubIndex = 3;
                    sub3.var_Type = Objdict.VAR;
                    sub3.var_DataType = (int)Data_Type.UNSIGNED32;

					sub4 = new CanTreeNode("004-Serial Number");
					sub4.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub4.var_Access = Objdict.Access.Read_Write;
                    sub4.var_Name = "Serial Number";
                    sub4.var_Index = nodeIndex;
                    sub4.var_SubIndex = 4;
                    sub4.var_Type = Objdict.VAR;
                    sub4.var_DataType = (int)Data_Type.UNSIGNED32;

					// Added in sub-index order, 000 to 004, which is also the order they appear in
					// the tree.
					indexNode.Nodes.Add(sub0);
					indexNode.Nodes.Add(sub1);
					indexNode.Nodes.Add(sub2);
					indexNode.Nodes.Add(sub3);
					indexNode.Nodes.Add(sub4);
					break;

				#endregion	-------------------------------------------------------

				#region Communition Service 1020  ---------------------- verify configuration
				case 0x1020:
                    // Array of UNSIGNED32. Sub-index 0 is set to 2 to count the date and time
                    // entries at sub-indexes 1 and 2.
                    indexNode.var_Type = Objdict.ARRAY;
                    indexNode.var_DataType = (int)Data_Type.UNSIGNED32;

					sub0 = new CanTreeNode("000-Number of Entries");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "Number of Entries";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
                    sub0.var_Value = 2;
					sub1 = new CanTreeNode("001-Configuration Date");
					sub1.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub1.var_Access = Objdict.Access.Read_Write;
                    sub1.var_Name = "Configuration Date";
                    sub1.var_Index = nodeIndex;
                    sub1.var_SubIndex = 1;
                    sub1.var_Type = Objdict.VAR;
                    sub1.var_DataType = (int)Data_Type.UNSIGNED32;
					sub2 = new CanTreeNode("002-Configuration Time");
					sub2.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub2.var_Access = Objdict.Access.Read_Write;
                    sub2.var_Name = "Configuration Time";
                    sub2.var_Index = nodeIndex;
                    sub2.var_SubIndex = 2;
                    sub2.var_Type = Objdict.VAR;
                    sub2.var_DataType = (int)Data_Type.UNSIGNED32;
					indexNode.Nodes.Add(sub0);
					indexNode.Nodes.Add(sub1);
					indexNode.Nodes.Add(sub2);
					break;
				#endregion ----------------------------------------------------

				#region Communition Service 1029  ------------------------  error behavior
				case 0x1029:
                    // Array of UNSIGNED8. Sub-index 0 is set to 2 to count the two error-class
                    // entries that follow.
                    indexNode.var_Type = Objdict.ARRAY;
                    indexNode.var_DataType = (int)Data_Type.UNSIGNED8;
					sub0 = new CanTreeNode("000-Number of Error Classes");
					sub0.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub0.var_Access = Objdict.Access.Read_Only;
                    sub0.var_Name = "Number of Error Classes";
                    sub0.var_Index = nodeIndex;
                    sub0.var_SubIndex = 0;
                    sub0.var_Type = Objdict.VAR;
                    sub0.var_DataType = (int)Data_Type.UNSIGNED8;
                    sub0.var_Value = 2;
					sub1 = new CanTreeNode("001-Communication Error");
					sub1.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub1.var_Access = Objdict.Access.Read_Write;
                    sub1.var_Name = "Communication Error";
                    sub1.var_Index = nodeIndex;
                    sub1.var_SubIndex = 1;
                    sub1.var_Type = Objdict.VAR;
                    sub1.var_DataType = (int)Data_Type.UNSIGNED8;
					sub2 = new CanTreeNode("002-Device Profile");
					sub2.nodeType = CanTreeNode.treeNodeType.subindex;
                    sub2.var_Access = Objdict.Access.Read_Write;
                    sub2.var_Name = "Device Profile";
                    sub2.var_Index = nodeIndex;
                    sub2.var_SubIndex = 2;
                    sub2.var_Type = Objdict.VAR;
                    sub2.var_DataType = (int)Data_Type.UNSIGNED8;
					indexNode.Nodes.Add(sub0);
					indexNode.Nodes.Add(sub1);
					indexNode.Nodes.Add(sub2);
					break;
				#endregion   -----------------------------------------------------

			}

			// The children must already be sorted by var_Index. If the new index is larger than
			// the last child's, the node is appended. The Nodes[Count-1] read needs at least one
			// existing child.
			if(nodeIndex>(m_CommuNode.Nodes[m_CommuNode.Nodes.Count-1] as CanTreeNode).var_Index)
			{
				m_CommuNode.Nodes.Add(indexNode);
			}
			else
			{
				// Otherwise the node goes before the first child with a larger index. Example:
				// with children 1000, 1005 and 1018, adding 1003 fails the append test, passes
				// over p=0 (1000) and is inserted at p=1, ahead of 1005.
				for(int p=0;p<m_CommuNode.Nodes.Count;p++)
				{
					if(nodeIndex<(m_CommuNode.Nodes[p] as CanTreeNode).var_Index)
					{
						m_CommuNode.Nodes.Insert(p,indexNode);
						break;
					}
				}
			}

		}

        /// <summary>
        /// Shows the full label of the selected Source entry under the lists.
        /// </summary>
        private void listboxSource_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedItem becomes null when the selection is cleared, for example after
            // btnAdd_Click removes the item. The label then keeps its previous text.
            if (((ListBox)sender).SelectedItem != null)
            {
                txtSelectName.Text = ((ListBox)sender).SelectedItem.ToString();
            }
        }
		#endregion
	}
}
