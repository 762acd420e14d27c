/*
 * Shows a PDO parameter node's sub-indexes 1, 2, 3 and 5 in four text boxes when the form loads,
 * and writes edited values back on OK. The caller must set m_PDOParameterNode before showing the
 * form, because both the Load handler and the OK handler read it. OK works in two passes: it
 * checks every box first and writes only once all boxes are accepted, so a rejected value leaves
 * every node untouched.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Edits a PDO's communication parameters: COB-ID, transmission type, inhibit time and event
    /// timer, sub-indexes 1, 2, 3 and 5 of m_PDOParameterNode (a 0x14xx or 0x18xx index). Values
    /// are decimal or hex with "0x"; OK writes them back only when all fit their data types.
    /// </summary>
    public class Dlg_PDOParameter : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        public CanTreeNode m_CurrentNode;
        public CanTreeNode m_PDOParameterNode;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.txtCOBID = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtTransType = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtInhibitTime = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtEventTimer = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Size = new System.Drawing.Size(120, 20);
            this.label1.Text = "COB-ID";
            // 
            // txtCOBID
            // 
            this.txtCOBID.Location = new System.Drawing.Point(140, 12);
            this.txtCOBID.Name = "txtCOBID";
            this.txtCOBID.Size = new System.Drawing.Size(140, 20);
            this.txtCOBID.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(12, 41);
            this.label2.Size = new System.Drawing.Size(120, 20);
            this.label2.Text = "Transmission Type";
            // 
            // txtTransType
            // 
            this.txtTransType.Location = new System.Drawing.Point(140, 38);
            this.txtTransType.Name = "txtTransType";
            this.txtTransType.Size = new System.Drawing.Size(140, 20);
            this.txtTransType.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(12, 67);
            this.label3.Size = new System.Drawing.Size(120, 20);
            this.label3.Text = "Inhibit Time";
            // 
            // txtInhibitTime
            // 
            this.txtInhibitTime.Location = new System.Drawing.Point(140, 64);
            this.txtInhibitTime.Name = "txtInhibitTime";
            this.txtInhibitTime.Size = new System.Drawing.Size(140, 20);
            this.txtInhibitTime.TabIndex = 2;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(12, 93);
            this.label4.Size = new System.Drawing.Size(120, 20);
            this.label4.Text = "Event Timer";
            // 
            // txtEventTimer
            // 
            this.txtEventTimer.Location = new System.Drawing.Point(140, 90);
            this.txtEventTimer.Name = "txtEventTimer";
            this.txtEventTimer.Size = new System.Drawing.Size(140, 20);
            this.txtEventTimer.TabIndex = 3;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(124, 124);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 4;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(205, 124);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            // 
            // Dlg_PDOParameter
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(294, 159);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.label1, this.txtCOBID, this.label2, this.txtTransType, this.label3, this.txtInhibitTime,
            this.label4, this.txtEventTimer, this.btnOK, this.btnCancel});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Dlg_PDOParameter";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "PDO Parameter Configuration";
            this.Load += new System.EventHandler(this.Dlg_PDOParameter_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.TextBox txtCOBID;
        private System.Windows.Forms.Label label2;
        public System.Windows.Forms.TextBox txtTransType;
        private System.Windows.Forms.Label label3;
        public System.Windows.Forms.TextBox txtInhibitTime;
        private System.Windows.Forms.Label label4;
        public System.Windows.Forms.TextBox txtEventTimer;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;

        /// <summary>
        /// Position i here pairs with position i of ValueBoxes, so the two arrays must be changed
        /// together.
        /// </summary>
        private string[] subIndexes = { "1", "2", "3", "5" };

        public Dlg_PDOParameter()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A new array is built on each read, in the same order as subIndexes.
        /// </summary>
        private TextBox[] ValueBoxes
        {
            get { return new TextBox[] { txtCOBID, txtTransType, txtInhibitTime, txtEventTimer }; }
        }

        private void Dlg_PDOParameter_Load(object sender, EventArgs e)
        {
            for (int i = 0; i < subIndexes.Length; i++)
            {
                CanTreeNode node = m_PDOParameterNode.GetChildNodeByName(subIndexes[i]);
                ValueBoxes[i].Enabled = (node != null);
                // A missing sub-index gets a disabled, empty box; otherwise the value shows as
                // hex, e.g. 385 appears as "0x181".
                ValueBoxes[i].Text = (node == null) ? "" : "0x" + string.Format("{0:X}", node.var_Value);
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // Entries stay null for missing sub-indexes, so the second loop skips them.
            object[] values = new object[subIndexes.Length];
            for (int i = 0; i < subIndexes.Length; i++)
            {
                CanTreeNode node = m_PDOParameterNode.GetChildNodeByName(subIndexes[i]);
                if (node == null)
                {
                    continue;
                }
                string sValue = ValueBoxes[i].Text.Trim();
                bool isHex = false;
                object oldValue = node.var_Value;
                // The text is placed in var_Value only so CheckError can judge it, and the old
                // value is restored straight after, whatever the outcome.
                node.var_Value = sValue;
                bool isValid = CanPortManger.CheckInputNodeValue(sValue, ref isHex) && !sValue.Contains(".") && node.CheckError();
                node.var_Value = oldValue;
                if (!isValid)
                {
                    MessageBox.Show("The value " + sValue + " of " + node.var_Name + " is invalid!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    // Returning here keeps the dialog open with no node written, since writes
                    // happen only in the second loop.
                    return;
                }
                // When CheckInputNodeValue sets isHex, the two-character prefix is stripped first,
                // so "0x181" parses to 385.
                values[i] = isHex ? Convert.ToInt64(sValue.Substring(2), 16) : Convert.ToInt64(sValue);
            }
            for (int i = 0; i < subIndexes.Length; i++)
            {
                if (values[i] != null)
                {
                    m_PDOParameterNode.GetChildNodeByName(subIndexes[i]).var_Value = values[i];
                }
            }
            Objdict.dirty = true;
            // Setting DialogResult on a modal form closes it with OK.
            this.DialogResult = DialogResult.OK;
        }
    }
}
