using System;
using System.IO;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Collects a new network's name, master node ID, device and baud rate, and which of
    /// CANopenNetWorkManger.CreateNetwork's kinds makes its master: 0 default, 1 from an EDS file,
    /// 2 with the PDO / SDO counts, SYNC and node guarding given here. On OK, info and createType
    /// hold the choice.
    /// </summary>
    public class Dlg_NewNetwork : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        public NewNetWorkInfo info;
        public int createType;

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
            this.txtName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.nudNodeID = new System.Windows.Forms.NumericUpDown();
            this.label3 = new System.Windows.Forms.Label();
            this.cmDevice = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmBaudrate = new System.Windows.Forms.ComboBox();
            this.rbDefault = new System.Windows.Forms.RadioButton();
            this.rbEDS = new System.Windows.Forms.RadioButton();
            this.txtEDSFile = new System.Windows.Forms.TextBox();
            this.btnBrowse = new System.Windows.Forms.Button();
            this.rbSetting = new System.Windows.Forms.RadioButton();
            this.label5 = new System.Windows.Forms.Label();
            this.nudRPDO = new System.Windows.Forms.NumericUpDown();
            this.label6 = new System.Windows.Forms.Label();
            this.nudTPDO = new System.Windows.Forms.NumericUpDown();
            this.label7 = new System.Windows.Forms.Label();
            this.nudSDOServer = new System.Windows.Forms.NumericUpDown();
            this.label8 = new System.Windows.Forms.Label();
            this.nudSDOClient = new System.Windows.Forms.NumericUpDown();
            this.ckSYNC = new System.Windows.Forms.CheckBox();
            this.ckNodeGuard = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.nudNodeID)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudRPDO)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudTPDO)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudSDOServer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudSDOClient)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Size = new System.Drawing.Size(110, 20);
            this.label1.Text = "Network Name";
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(130, 12);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(200, 20);
            this.txtName.TabIndex = 0;
            this.txtName.Text = "CANopenNetWork";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(12, 41);
            this.label2.Size = new System.Drawing.Size(110, 20);
            this.label2.Text = "Master Node ID";
            // 
            // nudNodeID
            // 
            this.nudNodeID.Location = new System.Drawing.Point(130, 38);
            this.nudNodeID.Maximum = new decimal(new int[] { 127, 0, 0, 0 });
            this.nudNodeID.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudNodeID.Name = "nudNodeID";
            this.nudNodeID.Size = new System.Drawing.Size(200, 20);
            this.nudNodeID.TabIndex = 1;
            this.nudNodeID.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(12, 67);
            this.label3.Size = new System.Drawing.Size(110, 20);
            this.label3.Text = "Node Device";
            // 
            // cmDevice
            // 
            this.cmDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmDevice.Items.AddRange(new object[] { "CAN1", "CAN2", "CAN3", "CAN4", "CAN5", "CAN6", "CAN7", "CAN8" });
            this.cmDevice.Location = new System.Drawing.Point(130, 64);
            this.cmDevice.Name = "cmDevice";
            this.cmDevice.Size = new System.Drawing.Size(200, 21);
            this.cmDevice.TabIndex = 2;
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(12, 94);
            this.label4.Size = new System.Drawing.Size(110, 20);
            this.label4.Text = "Baudrate";
            // 
            // cmBaudrate
            // 
            this.cmBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmBaudrate.Items.AddRange(new object[] { "10k", "20k", "50k", "100k", "125k", "250k", "500k", "800k", "1000k" });
            this.cmBaudrate.Location = new System.Drawing.Point(130, 91);
            this.cmBaudrate.Name = "cmBaudrate";
            this.cmBaudrate.Size = new System.Drawing.Size(200, 21);
            this.cmBaudrate.TabIndex = 3;
            // 
            // rbDefault
            // 
            this.rbDefault.Checked = true;
            this.rbDefault.Location = new System.Drawing.Point(12, 124);
            this.rbDefault.Name = "rbDefault";
            this.rbDefault.Size = new System.Drawing.Size(318, 20);
            this.rbDefault.TabIndex = 4;
            this.rbDefault.Text = "Default master node";
            // 
            // rbEDS
            // 
            this.rbEDS.Location = new System.Drawing.Point(12, 148);
            this.rbEDS.Name = "rbEDS";
            this.rbEDS.Size = new System.Drawing.Size(318, 20);
            this.rbEDS.TabIndex = 5;
            this.rbEDS.Text = "Master node from an EDS file";
            // 
            // txtEDSFile
            // 
            this.txtEDSFile.Location = new System.Drawing.Point(30, 171);
            this.txtEDSFile.Name = "txtEDSFile";
            this.txtEDSFile.Size = new System.Drawing.Size(265, 20);
            this.txtEDSFile.TabIndex = 6;
            // 
            // btnBrowse
            // 
            this.btnBrowse.Location = new System.Drawing.Point(300, 170);
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.Size = new System.Drawing.Size(30, 22);
            this.btnBrowse.TabIndex = 7;
            this.btnBrowse.Text = "...";
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // rbSetting
            // 
            this.rbSetting.Location = new System.Drawing.Point(12, 200);
            this.rbSetting.Name = "rbSetting";
            this.rbSetting.Size = new System.Drawing.Size(318, 20);
            this.rbSetting.TabIndex = 8;
            this.rbSetting.Text = "Master node with these settings";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(30, 226);
            this.label5.Size = new System.Drawing.Size(90, 20);
            this.label5.Text = "RPDO count";
            // 
            // nudRPDO
            // 
            this.nudRPDO.Location = new System.Drawing.Point(120, 224);
            this.nudRPDO.Maximum = new decimal(new int[] { 512, 0, 0, 0 });
            this.nudRPDO.Name = "nudRPDO";
            this.nudRPDO.Size = new System.Drawing.Size(50, 20);
            this.nudRPDO.TabIndex = 9;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(185, 226);
            this.label6.Size = new System.Drawing.Size(90, 20);
            this.label6.Text = "TPDO count";
            // 
            // nudTPDO
            // 
            this.nudTPDO.Location = new System.Drawing.Point(280, 224);
            this.nudTPDO.Maximum = new decimal(new int[] { 512, 0, 0, 0 });
            this.nudTPDO.Name = "nudTPDO";
            this.nudTPDO.Size = new System.Drawing.Size(50, 20);
            this.nudTPDO.TabIndex = 10;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(30, 252);
            this.label7.Size = new System.Drawing.Size(90, 20);
            this.label7.Text = "SDO servers";
            // 
            // nudSDOServer
            // 
            this.nudSDOServer.Location = new System.Drawing.Point(120, 250);
            this.nudSDOServer.Maximum = new decimal(new int[] { 128, 0, 0, 0 });
            this.nudSDOServer.Name = "nudSDOServer";
            this.nudSDOServer.Size = new System.Drawing.Size(50, 20);
            this.nudSDOServer.TabIndex = 11;
            // 
            // label8
            // 
            this.label8.Location = new System.Drawing.Point(185, 252);
            this.label8.Size = new System.Drawing.Size(90, 20);
            this.label8.Text = "SDO clients";
            // 
            // nudSDOClient
            // 
            this.nudSDOClient.Location = new System.Drawing.Point(280, 250);
            this.nudSDOClient.Maximum = new decimal(new int[] { 128, 0, 0, 0 });
            this.nudSDOClient.Name = "nudSDOClient";
            this.nudSDOClient.Size = new System.Drawing.Size(50, 20);
            this.nudSDOClient.TabIndex = 12;
            // 
            // ckSYNC
            // 
            this.ckSYNC.Location = new System.Drawing.Point(30, 276);
            this.ckSYNC.Name = "ckSYNC";
            this.ckSYNC.Size = new System.Drawing.Size(140, 20);
            this.ckSYNC.TabIndex = 13;
            this.ckSYNC.Text = "Generate SYNC";
            // 
            // ckNodeGuard
            // 
            this.ckNodeGuard.Location = new System.Drawing.Point(185, 276);
            this.ckNodeGuard.Name = "ckNodeGuard";
            this.ckNodeGuard.Size = new System.Drawing.Size(145, 20);
            this.ckNodeGuard.TabIndex = 14;
            this.ckNodeGuard.Text = "Node guarding";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(174, 310);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 15;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(255, 310);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 16;
            this.btnCancel.Text = "Cancel";
            // 
            // Dlg_NewNetwork
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(344, 345);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.label1, this.txtName, this.label2, this.nudNodeID, this.label3, this.cmDevice, this.label4, this.cmBaudrate,
            this.rbDefault, this.rbEDS, this.txtEDSFile, this.btnBrowse, this.rbSetting, this.label5, this.nudRPDO, this.label6,
            this.nudTPDO, this.label7, this.nudSDOServer, this.label8, this.nudSDOClient, this.ckSYNC, this.ckNodeGuard,
            this.btnOK, this.btnCancel});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Dlg_NewNetwork";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "New Network";
            ((System.ComponentModel.ISupportInitialize)(this.nudNodeID)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudRPDO)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudTPDO)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudSDOServer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudSDOClient)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.NumericUpDown nudNodeID;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cmDevice;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ComboBox cmBaudrate;
        private System.Windows.Forms.RadioButton rbDefault;
        private System.Windows.Forms.RadioButton rbEDS;
        private System.Windows.Forms.TextBox txtEDSFile;
        private System.Windows.Forms.Button btnBrowse;
        private System.Windows.Forms.RadioButton rbSetting;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.NumericUpDown nudRPDO;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.NumericUpDown nudTPDO;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.NumericUpDown nudSDOServer;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.NumericUpDown nudSDOClient;
        private System.Windows.Forms.CheckBox ckSYNC;
        private System.Windows.Forms.CheckBox ckNodeGuard;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;

        public Dlg_NewNetwork()
        {
            InitializeComponent();
            this.cmDevice.SelectedIndex = 0;
            this.cmBaudrate.SelectedIndex = 4;
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = "EDS files (*.eds)|*.eds;*.EDS|All files (*.*)|*.*";
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                this.txtEDSFile.Text = dlg.FileName;
                this.rbEDS.Checked = true;
            }
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (this.txtName.Text.Trim() == "")
            {
                MessageBox.Show("Input network name is empty!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            if (this.rbEDS.Checked && !File.Exists(this.txtEDSFile.Text))
            {
                MessageBox.Show("The EDS file " + this.txtEDSFile.Text + " does not exist!", "Advantech CANopen Utility", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            createType = this.rbEDS.Checked ? 1 : (this.rbSetting.Checked ? 2 : 0);
            info = new NewNetWorkInfo();
            info.m_netWorkName = this.txtName.Text.Trim();
            info.m_masterNodeId = (byte)this.nudNodeID.Value;
            info.m_masterDevice = this.cmDevice.Text;
            // "125k" gives 125 (kbit/s).
            info.m_baudRate = Convert.ToInt32(this.cmBaudrate.Text.TrimEnd('k'));
            info.m_EDSFileName = this.txtEDSFile.Text;
            info.m_receivePDOCount = (int)this.nudRPDO.Value;
            info.m_TransPDOCount = (int)this.nudTPDO.Value;
            info.m_sdoServerCount = (int)this.nudSDOServer.Value;
            info.m_sdoClientCount = (int)this.nudSDOClient.Value;
            info.m_isGenSYNC = this.ckSYNC.Checked;
            info.m_isNodeGuard = this.ckNodeGuard.Checked;
            this.DialogResult = DialogResult.OK;
        }
    }
}
