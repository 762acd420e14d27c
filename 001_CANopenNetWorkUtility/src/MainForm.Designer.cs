namespace CANopenNetWork_Utility
{
    partial class MainForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            this.components = new System.ComponentModel.Container();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.menuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.menuNewNetwork = new System.Windows.Forms.ToolStripMenuItem();
            this.menuOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.menuSave = new System.Windows.Forms.ToolStripMenuItem();
            this.menuExit = new System.Windows.Forms.ToolStripMenuItem();
            this.menuProject = new System.Windows.Forms.ToolStripMenuItem();
            this.menuRun = new System.Windows.Forms.ToolStripMenuItem();
            this.menuView = new System.Windows.Forms.ToolStripMenuItem();
            this.menuShowControlView = new System.Windows.Forms.ToolStripMenuItem();
            this.menuShowNodeStateView = new System.Windows.Forms.ToolStripMenuItem();
            this.menuStop = new System.Windows.Forms.ToolStripMenuItem();
            this.timerMonitor = new System.Windows.Forms.Timer(this.components);
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripProgressBar1 = new System.Windows.Forms.ToolStripProgressBar();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.toolTabControl = new System.Windows.Forms.TabControl();
            this.pageConfig = new System.Windows.Forms.TabPage();
            this.treeViewConfiguretion = new System.Windows.Forms.TreeView();
            this.pageNetwork = new System.Windows.Forms.TabPage();
            this.treeViewNetwork = new System.Windows.Forms.TreeView();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.panelMainView = new System.Windows.Forms.Panel();
            this.CANopen_pic = new System.Windows.Forms.PictureBox();
            this.picRunMode = new System.Windows.Forms.PictureBox();
            this.port_ConfigView = new CANopenNetWork_Utility.View_PortConfig();
            this.main_IndexView = new CANopenNetWork_Utility.View_MainIndex();
            this.sub_IndexView = new CANopenNetWork_Utility.View_SubIndex();
            this.monitorView = new CANopenNetWork_Utility.View_Monitor();
            this.txtInfor = new System.Windows.Forms.ListBox();
            this.listViewNetworkState = new System.Windows.Forms.ListView();
            this.columnItem = new System.Windows.Forms.ColumnHeader();
            this.columnValue = new System.Windows.Forms.ColumnHeader();
            this.menuStrip1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.toolTabControl.SuspendLayout();
            this.pageConfig.SuspendLayout();
            this.pageNetwork.SuspendLayout();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.panelMainView.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuFile,
            this.menuProject,
            this.menuView,
            this.menuStop});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(984, 24);
            this.menuStrip1.TabIndex = 0;
            // 
            // menuFile
            // 
            this.menuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuNewNetwork,
            this.menuOpen,
            this.menuSave,
            this.menuExit});
            this.menuFile.Name = "menuFile";
            this.menuFile.Text = "&File";
            // 
            // menuNewNetwork
            // 
            this.menuNewNetwork.Name = "menuNewNetwork";
            this.menuNewNetwork.Text = "&New Network...";
            this.menuNewNetwork.Click += new System.EventHandler(this.menuNewNetwork_Click);
            // 
            // menuOpen
            // 
            this.menuOpen.Name = "menuOpen";
            this.menuOpen.Text = "&Open Project...";
            this.menuOpen.Click += new System.EventHandler(this.menuOpen_Click);
            // 
            // menuSave
            // 
            this.menuSave.Name = "menuSave";
            this.menuSave.Text = "&Save Project...";
            this.menuSave.Click += new System.EventHandler(this.menuSave_Click);
            // 
            // menuExit
            // 
            this.menuExit.Name = "menuExit";
            this.menuExit.Text = "E&xit";
            this.menuExit.Click += new System.EventHandler(this.menuExit_Click);
            // 
            // menuProject
            // 
            this.menuProject.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuRun});
            this.menuProject.Name = "menuProject";
            this.menuProject.Text = "&Project";
            // 
            // menuRun
            // 
            this.menuRun.Name = "menuRun";
            this.menuRun.Text = "&Run";
            this.menuRun.Click += new System.EventHandler(this.menuRun_Click);
            // 
            // menuView
            // 
            this.menuView.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuShowControlView,
            this.menuShowNodeStateView});
            this.menuView.Name = "menuView";
            this.menuView.Text = "&View";
            // 
            // menuShowControlView
            // 
            this.menuShowControlView.Enabled = false;
            this.menuShowControlView.Name = "menuShowControlView";
            this.menuShowControlView.Text = "&Monitor View";
            this.menuShowControlView.Click += new System.EventHandler(this.menuShowControlView_Click);
            // 
            // menuShowNodeStateView
            // 
            this.menuShowNodeStateView.Enabled = false;
            this.menuShowNodeStateView.Name = "menuShowNodeStateView";
            this.menuShowNodeStateView.Text = "Node &State View";
            this.menuShowNodeStateView.Click += new System.EventHandler(this.menuShowNodeStateView_Click);
            // 
            // menuStop
            // 
            this.menuStop.Enabled = false;
            this.menuStop.Name = "menuStop";
            this.menuStop.Text = "S&top";
            this.menuStop.Click += new System.EventHandler(this.menuStop_Click);
            // 
            // timerMonitor
            // 
            this.timerMonitor.Interval = 1000;
            this.timerMonitor.Tick += new System.EventHandler(this.timerMonitor_Tick);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 640);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(984, 22);
            this.statusStrip1.TabIndex = 2;
            // 
            // toolStripProgressBar1
            // 
            this.toolStripProgressBar1.Name = "toolStripProgressBar1";
            this.toolStripProgressBar1.Size = new System.Drawing.Size(200, 16);
            this.toolStripProgressBar1.Visible = false;
            // 
            // imageList1
            // 
            this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 24);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Panel1.Controls.Add(this.toolTabControl);
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            this.splitContainer1.Size = new System.Drawing.Size(984, 616);
            this.splitContainer1.SplitterDistance = 300;
            this.splitContainer1.TabIndex = 1;
            // 
            // toolTabControl
            // 
            this.toolTabControl.Controls.Add(this.pageConfig);
            this.toolTabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolTabControl.Name = "toolTabControl";
            this.toolTabControl.SelectedIndex = 0;
            this.toolTabControl.TabIndex = 0;
            // 
            // pageConfig
            // 
            this.pageConfig.Controls.Add(this.treeViewConfiguretion);
            this.pageConfig.Name = "pageConfig";
            this.pageConfig.Text = "Configuration";
            // 
            // treeViewConfiguretion
            // 
            this.treeViewConfiguretion.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeViewConfiguretion.HideSelection = false;
            this.treeViewConfiguretion.ImageList = this.imageList1;
            this.treeViewConfiguretion.Name = "treeViewConfiguretion";
            this.treeViewConfiguretion.TabIndex = 0;
            this.treeViewConfiguretion.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeViewConfiguretion_AfterSelect);
            this.treeViewConfiguretion.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeViewConfiguretion_MouseDown);
            this.treeViewConfiguretion.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeViewConfiguretion_BeforeExpand);
            // 
            // pageNetwork
            // 
            this.pageNetwork.Controls.Add(this.treeViewNetwork);
            this.pageNetwork.Name = "pageNetwork";
            this.pageNetwork.Text = "Network";
            // 
            // treeViewNetwork
            // 
            this.treeViewNetwork.Dock = System.Windows.Forms.DockStyle.Fill;
            this.treeViewNetwork.HideSelection = false;
            this.treeViewNetwork.ImageList = this.imageList1;
            this.treeViewNetwork.Name = "treeViewNetwork";
            this.treeViewNetwork.TabIndex = 0;
            this.treeViewNetwork.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeViewNetwork_AfterSelect);
            // 
            // splitContainer2
            // 
            this.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer2.Name = "splitContainer2";
            this.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.splitContainer2.Panel1.Controls.Add(this.panelMainView);
            this.splitContainer2.Panel2.Controls.Add(this.txtInfor);
            this.splitContainer2.Panel2.Controls.Add(this.listViewNetworkState);
            this.splitContainer2.Size = new System.Drawing.Size(680, 616);
            this.splitContainer2.SplitterDistance = 440;
            this.splitContainer2.TabIndex = 0;
            // 
            // panelMainView
            // 
            this.panelMainView.Controls.Add(this.CANopen_pic);
            this.panelMainView.Controls.Add(this.picRunMode);
            this.panelMainView.Controls.Add(this.port_ConfigView);
            this.panelMainView.Controls.Add(this.main_IndexView);
            this.panelMainView.Controls.Add(this.sub_IndexView);
            this.panelMainView.Controls.Add(this.monitorView);
            this.panelMainView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMainView.Name = "panelMainView";
            this.panelMainView.TabIndex = 0;
            // 
            // CANopen_pic
            // 
            this.CANopen_pic.BackColor = System.Drawing.Color.White;
            this.CANopen_pic.Dock = System.Windows.Forms.DockStyle.Fill;
            this.CANopen_pic.Name = "CANopen_pic";
            this.CANopen_pic.TabStop = false;
            // 
            // picRunMode
            // 
            this.picRunMode.BackColor = System.Drawing.Color.White;
            this.picRunMode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.picRunMode.Name = "picRunMode";
            this.picRunMode.TabStop = false;
            // 
            // port_ConfigView
            // 
            this.port_ConfigView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.port_ConfigView.Name = "port_ConfigView";
            // 
            // main_IndexView
            // 
            this.main_IndexView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.main_IndexView.Name = "main_IndexView";
            // 
            // sub_IndexView
            // 
            this.sub_IndexView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.sub_IndexView.Name = "sub_IndexView";
            // 
            // monitorView
            // 
            this.monitorView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.monitorView.Name = "monitorView";
            // 
            // txtInfor
            // 
            this.txtInfor.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtInfor.HorizontalScrollbar = true;
            this.txtInfor.IntegralHeight = false;
            this.txtInfor.Name = "txtInfor";
            this.txtInfor.TabIndex = 0;
            // 
            // listViewNetworkState
            // 
            this.listViewNetworkState.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnItem,
            this.columnValue});
            this.listViewNetworkState.Dock = System.Windows.Forms.DockStyle.Right;
            this.listViewNetworkState.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            new System.Windows.Forms.ListViewItem(new string[] { "Node ID", "" }),
            new System.Windows.Forms.ListViewItem(new string[] { "Node State", "" })});
            this.listViewNetworkState.Name = "listViewNetworkState";
            this.listViewNetworkState.Size = new System.Drawing.Size(220, 172);
            this.listViewNetworkState.TabIndex = 1;
            this.listViewNetworkState.View = System.Windows.Forms.View.Details;
            this.listViewNetworkState.Visible = false;
            // 
            // columnItem
            // 
            this.columnItem.Text = "Item";
            this.columnItem.Width = 80;
            // 
            // columnValue
            // 
            this.columnValue.Text = "Value";
            this.columnValue.Width = 130;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(984, 662);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.menuStrip1);
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "MainForm";
            this.Text = "CANopen NetWork Utility";
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.toolTabControl.ResumeLayout(false);
            this.pageConfig.ResumeLayout(false);
            this.pageNetwork.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.ResumeLayout(false);
            this.panelMainView.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.MenuStrip menuStrip1;
        public System.Windows.Forms.ToolStripMenuItem menuFile;
        private System.Windows.Forms.ToolStripMenuItem menuNewNetwork;
        private System.Windows.Forms.ToolStripMenuItem menuOpen;
        private System.Windows.Forms.ToolStripMenuItem menuSave;
        private System.Windows.Forms.ToolStripMenuItem menuExit;
        public System.Windows.Forms.ToolStripMenuItem menuProject;
        private System.Windows.Forms.ToolStripMenuItem menuRun;
        private System.Windows.Forms.ToolStripMenuItem menuView;
        public System.Windows.Forms.ToolStripMenuItem menuShowControlView;
        public System.Windows.Forms.ToolStripMenuItem menuShowNodeStateView;
        public System.Windows.Forms.ToolStripMenuItem menuStop;
        public System.Windows.Forms.Timer timerMonitor;
        private System.Windows.Forms.StatusStrip statusStrip1;
        public System.Windows.Forms.ToolStripProgressBar toolStripProgressBar1;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.SplitContainer splitContainer1;
        public System.Windows.Forms.TabControl toolTabControl;
        public System.Windows.Forms.TabPage pageConfig;
        public System.Windows.Forms.TreeView treeViewConfiguretion;
        public System.Windows.Forms.TabPage pageNetwork;
        public System.Windows.Forms.TreeView treeViewNetwork;
        private System.Windows.Forms.SplitContainer splitContainer2;
        public System.Windows.Forms.Panel panelMainView;
        public System.Windows.Forms.PictureBox CANopen_pic;
        public System.Windows.Forms.PictureBox picRunMode;
        public View_PortConfig port_ConfigView;
        public View_MainIndex main_IndexView;
        public View_SubIndex sub_IndexView;
        public View_Monitor monitorView;
        public System.Windows.Forms.ListBox txtInfor;
        public System.Windows.Forms.ListView listViewNetworkState;
        private System.Windows.Forms.ColumnHeader columnItem;
        private System.Windows.Forms.ColumnHeader columnValue;
    }
}
