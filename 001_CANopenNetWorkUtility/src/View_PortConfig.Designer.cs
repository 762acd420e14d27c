namespace CANopenNetWork_Utility
{
    partial class View_PortConfig
    {
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.TextBox txtFileReversion;
        public System.Windows.Forms.TextBox txtFileVersion;
        public System.Windows.Forms.TextBox txtProductName;
        private System.Windows.Forms.Label label2;
        public System.Windows.Forms.TextBox txtVendorNum;
        public System.Windows.Forms.TextBox txtVendorName;
        private System.Windows.Forms.Label labDescription;
        private System.Windows.Forms.Label labFileReversion;
        private System.Windows.Forms.Label labFileVersion;
        private System.Windows.Forms.TabPage GeneralPage;
        public System.Windows.Forms.ComboBox cmbaudrate;
        public System.Windows.Forms.Label labBaudrate;
        public System.Windows.Forms.ComboBox cmportdevice;
        public System.Windows.Forms.Label label4;
        public System.Windows.Forms.ComboBox cmPortType;
        public System.Windows.Forms.TextBox txtPortID;
        public System.Windows.Forms.TextBox txtPortName;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TabPage EDSSetting;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TabControl tabControl1;

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.txtFileReversion = new System.Windows.Forms.TextBox();
            this.txtFileVersion = new System.Windows.Forms.TextBox();
            this.txtProductName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtVendorNum = new System.Windows.Forms.TextBox();
            this.txtVendorName = new System.Windows.Forms.TextBox();
            this.labDescription = new System.Windows.Forms.Label();
            this.labFileReversion = new System.Windows.Forms.Label();
            this.labFileVersion = new System.Windows.Forms.Label();
            this.GeneralPage = new System.Windows.Forms.TabPage();
            this.cmbaudrate = new System.Windows.Forms.ComboBox();
            this.labBaudrate = new System.Windows.Forms.Label();
            this.cmportdevice = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cmPortType = new System.Windows.Forms.ComboBox();
            this.txtPortID = new System.Windows.Forms.TextBox();
            this.txtPortName = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.EDSSetting = new System.Windows.Forms.TabPage();
            this.label5 = new System.Windows.Forms.Label();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.GeneralPage.SuspendLayout();
            this.EDSSetting.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new System.Drawing.Point(150, 179);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(135, 20);
            this.txtDescription.TabIndex = 15;
            this.txtDescription.Text = "Advantech CAN Device";
            this.txtDescription.TextChanged += new System.EventHandler(this.txtDescription_TextChanged);
            // 
            // txtFileReversion
            // 
            this.txtFileReversion.Location = new System.Drawing.Point(150, 154);
            this.txtFileReversion.Name = "txtFileReversion";
            this.txtFileReversion.Size = new System.Drawing.Size(135, 20);
            this.txtFileReversion.TabIndex = 14;
            this.txtFileReversion.Text = "1";
            this.txtFileReversion.TextChanged += new System.EventHandler(this.txtFileReversion_TextChanged);
            // 
            // txtFileVersion
            // 
            this.txtFileVersion.Location = new System.Drawing.Point(150, 129);
            this.txtFileVersion.Name = "txtFileVersion";
            this.txtFileVersion.Size = new System.Drawing.Size(135, 20);
            this.txtFileVersion.TabIndex = 13;
            this.txtFileVersion.Text = "1.0";
            this.txtFileVersion.TextChanged += new System.EventHandler(this.txtFileVersion_TextChanged);
            // 
            // txtProductName
            // 
            this.txtProductName.Location = new System.Drawing.Point(150, 105);
            this.txtProductName.Name = "txtProductName";
            this.txtProductName.Size = new System.Drawing.Size(135, 20);
            this.txtProductName.TabIndex = 11;
            this.txtProductName.Text = "Advantech CAN Device";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(47, 73);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(59, 20);
            this.label2.TabIndex = 20;
            this.label2.Text = "Node ID";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtVendorNum
            // 
            this.txtVendorNum.Enabled = false;
            this.txtVendorNum.Location = new System.Drawing.Point(150, 80);
            this.txtVendorNum.Name = "txtVendorNum";
            this.txtVendorNum.Size = new System.Drawing.Size(135, 20);
            this.txtVendorNum.TabIndex = 10;
            this.txtVendorNum.Text = "0x13FE";
            // 
            // txtVendorName
            // 
            this.txtVendorName.Enabled = false;
            this.txtVendorName.Location = new System.Drawing.Point(150, 56);
            this.txtVendorName.Name = "txtVendorName";
            this.txtVendorName.Size = new System.Drawing.Size(135, 20);
            this.txtVendorName.TabIndex = 9;
            this.txtVendorName.Text = "Advantech";
            // 
            // labDescription
            // 
            this.labDescription.Location = new System.Drawing.Point(57, 179);
            this.labDescription.Name = "labDescription";
            this.labDescription.Size = new System.Drawing.Size(100, 20);
            this.labDescription.TabIndex = 16;
            this.labDescription.Text = "Description";
            this.labDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labFileReversion
            // 
            this.labFileReversion.Location = new System.Drawing.Point(57, 154);
            this.labFileReversion.Name = "labFileReversion";
            this.labFileReversion.Size = new System.Drawing.Size(100, 20);
            this.labFileReversion.TabIndex = 17;
            this.labFileReversion.Text = "File Reversion";
            this.labFileReversion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labFileVersion
            // 
            this.labFileVersion.Location = new System.Drawing.Point(57, 129);
            this.labFileVersion.Name = "labFileVersion";
            this.labFileVersion.Size = new System.Drawing.Size(100, 20);
            this.labFileVersion.TabIndex = 18;
            this.labFileVersion.Text = "File Version";
            this.labFileVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // GeneralPage
            // 
            this.GeneralPage.AutoScroll = true;
            this.GeneralPage.Controls.Add(this.cmbaudrate);
            this.GeneralPage.Controls.Add(this.labBaudrate);
            this.GeneralPage.Controls.Add(this.cmportdevice);
            this.GeneralPage.Controls.Add(this.label4);
            this.GeneralPage.Controls.Add(this.cmPortType);
            this.GeneralPage.Controls.Add(this.txtPortID);
            this.GeneralPage.Controls.Add(this.txtPortName);
            this.GeneralPage.Controls.Add(this.label3);
            this.GeneralPage.Controls.Add(this.label2);
            this.GeneralPage.Controls.Add(this.label1);
            this.GeneralPage.Location = new System.Drawing.Point(4, 22);
            this.GeneralPage.Name = "GeneralPage";
            this.GeneralPage.Size = new System.Drawing.Size(324, 223);
            this.GeneralPage.TabIndex = 0;
            this.GeneralPage.Text = "General Setting";
            // 
            // cmbaudrate
            // 
            this.cmbaudrate.Items.AddRange(new object[] {
            "10k",
            "20k",
            "50k",
            "100k",
            "125k",
            "250k",
            "500k",
            "800k",
            "1000k"});
            this.cmbaudrate.Location = new System.Drawing.Point(122, 145);
            this.cmbaudrate.Name = "cmbaudrate";
            this.cmbaudrate.Size = new System.Drawing.Size(123, 21);
            this.cmbaudrate.TabIndex = 16;
            this.cmbaudrate.SelectedValueChanged += new System.EventHandler(this.cmbaudrate_SelectedValueChanged);
            // 
            // labBaudrate
            // 
            this.labBaudrate.Location = new System.Drawing.Point(47, 145);
            this.labBaudrate.Name = "labBaudrate";
            this.labBaudrate.Size = new System.Drawing.Size(59, 21);
            this.labBaudrate.TabIndex = 17;
            this.labBaudrate.Text = "Baudrate";
            this.labBaudrate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmportdevice
            // 
            this.cmportdevice.Items.AddRange(new object[] {
            "CAN1",
            "CAN2",
            "CAN3",
            "CAN4",
            "CAN5",
            "CAN6",
            "CAN7",
            "CAN8"});
            this.cmportdevice.Location = new System.Drawing.Point(122, 121);
            this.cmportdevice.Name = "cmportdevice";
            this.cmportdevice.Size = new System.Drawing.Size(123, 21);
            this.cmportdevice.TabIndex = 10;
            this.cmportdevice.SelectedIndexChanged += new System.EventHandler(this.cmportdevice_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.Location = new System.Drawing.Point(47, 121);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(87, 21);
            this.label4.TabIndex = 18;
            this.label4.Text = "Node Device";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmPortType
            // 
            this.cmPortType.Items.AddRange(new object[] {
            "Slave",
            "Master"});
            this.cmPortType.Location = new System.Drawing.Point(122, 97);
            this.cmPortType.Name = "cmPortType";
            this.cmPortType.Size = new System.Drawing.Size(123, 21);
            this.cmPortType.TabIndex = 5;
            this.cmPortType.SelectedIndexChanged += new System.EventHandler(this.cmPortType_SelectedIndexChanged);
            // 
            // txtPortID
            // 
            this.txtPortID.Location = new System.Drawing.Point(122, 73);
            this.txtPortID.Name = "txtPortID";
            this.txtPortID.Size = new System.Drawing.Size(123, 20);
            this.txtPortID.TabIndex = 4;
            this.txtPortID.TextChanged += new System.EventHandler(this.txtPortID_TextChanged);
            this.txtPortID.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtPortID_KeyDown);
            this.txtPortID.Leave += new System.EventHandler(this.txtPortID_Leave);
            // 
            // txtPortName
            // 
            this.txtPortName.Location = new System.Drawing.Point(122, 48);
            this.txtPortName.Name = "txtPortName";
            this.txtPortName.Size = new System.Drawing.Size(123, 20);
            this.txtPortName.TabIndex = 3;
            this.txtPortName.TextChanged += new System.EventHandler(this.txtPortName_TextChanged);
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(47, 97);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(69, 21);
            this.label3.TabIndex = 19;
            this.label3.Text = "Node Type";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(47, 48);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(69, 20);
            this.label1.TabIndex = 21;
            this.label1.Text = "Node Name";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label7
            // 
            this.label7.Location = new System.Drawing.Point(57, 105);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(100, 20);
            this.label7.TabIndex = 19;
            this.label7.Text = "Product Name";
            this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label6
            // 
            this.label6.Location = new System.Drawing.Point(57, 80);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(100, 20);
            this.label6.TabIndex = 20;
            this.label6.Text = "Vendor Number";
            this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // EDSSetting
            // 
            this.EDSSetting.AutoScroll = true;
            this.EDSSetting.Controls.Add(this.txtDescription);
            this.EDSSetting.Controls.Add(this.txtFileReversion);
            this.EDSSetting.Controls.Add(this.txtFileVersion);
            this.EDSSetting.Controls.Add(this.txtProductName);
            this.EDSSetting.Controls.Add(this.txtVendorNum);
            this.EDSSetting.Controls.Add(this.txtVendorName);
            this.EDSSetting.Controls.Add(this.labDescription);
            this.EDSSetting.Controls.Add(this.labFileReversion);
            this.EDSSetting.Controls.Add(this.labFileVersion);
            this.EDSSetting.Controls.Add(this.label7);
            this.EDSSetting.Controls.Add(this.label6);
            this.EDSSetting.Controls.Add(this.label5);
            this.EDSSetting.Location = new System.Drawing.Point(4, 22);
            this.EDSSetting.Name = "EDSSetting";
            this.EDSSetting.Size = new System.Drawing.Size(324, 223);
            this.EDSSetting.TabIndex = 1;
            this.EDSSetting.Text = "EDS Setting";
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(57, 56);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(100, 20);
            this.label5.TabIndex = 21;
            this.label5.Text = "Vendor Name";
            this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.GeneralPage);
            this.tabControl1.Controls.Add(this.EDSSetting);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(332, 249);
            this.tabControl1.TabIndex = 1;
            // 
            // View_PortConfig
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabControl1);
            this.Name = "View_PortConfig";
            this.Size = new System.Drawing.Size(332, 249);
            this.GeneralPage.ResumeLayout(false);
            this.GeneralPage.PerformLayout();
            this.EDSSetting.ResumeLayout(false);
            this.EDSSetting.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
