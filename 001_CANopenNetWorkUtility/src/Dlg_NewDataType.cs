using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Asks for a new record data type's name and index (hex, 0x0040-0x0FFE, not yet in the
    /// port's Data Type segment). The index offered is the one the caller computed. On OK, name
    /// and index hold the input.
    /// </summary>
    public class Dlg_NewDataType : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        public string name;
        public ushort index;
        private CanPortManger m_PortManger;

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
            this.txtIndex = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Size = new System.Drawing.Size(80, 20);
            this.label1.Text = "Index (hex)";
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(100, 12);
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.Size = new System.Drawing.Size(180, 20);
            this.txtIndex.TabIndex = 0;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(12, 41);
            this.label2.Size = new System.Drawing.Size(80, 20);
            this.label2.Text = "Name";
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(100, 38);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(180, 20);
            this.txtName.TabIndex = 1;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(124, 72);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(205, 72);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            // 
            // Dlg_NewDataType
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(294, 107);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.label1, this.txtIndex, this.label2, this.txtName, this.btnOK, this.btnCancel});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Dlg_NewDataType";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Create New Data Type";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.TextBox txtIndex;
        private System.Windows.Forms.Label label2;
        public System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;

        public Dlg_NewDataType(ushort index, CanPortManger portManger)
        {
            InitializeComponent();
            this.index = index;
            m_PortManger = portManger;
            this.txtIndex.Text = string.Format("{0:X4}", index);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            string error = null;
            ushort newIndex = 0;
            if (!CanPortManger.Is16Jinz(this.txtIndex.Text) || this.txtIndex.Text.Trim().Length > 4)
            {
                error = "Input index is invalid!";
            }
            else
            {
                newIndex = Convert.ToUInt16(this.txtIndex.Text.Trim(), 16);
                if (newIndex < 0x0040 || newIndex >= 0x0FFF)
                {
                    error = "Input index is invalid!";
                }
                else if (m_PortManger.GetSegMenetNode(0).GetChildNodeByName(newIndex.ToString()) != null)
                {
                    error = "Input index is used!";
                }
                else if (this.txtName.Text.Trim() == "")
                {
                    error = "Input name is empty!";
                }
            }
            if (error != null)
            {
                MessageBox.Show(error, "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            this.index = newIndex;
            this.name = this.txtName.Text.Trim();
            this.DialogResult = DialogResult.OK;
        }
    }
}
