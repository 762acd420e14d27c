/*
 * A user control holding one grid that fills it, with row headers hidden and rows that can't be
 * added, deleted or edited. The grid and portManager are public so the owning code can bind and
 * refresh it. Nothing else happens beyond designer setup and disposal.
 */
using System;
using System.Windows.Forms;

namespace CANopenNetWork_Utility
{
    /// <summary>
    /// Run-time grid of the selected port's mapped objects (CanPortManger.ShowMonitorView binds
    /// it to the port's mappingTable, freshdata refreshes the values).
    /// </summary>
    public class View_Monitor : System.Windows.Forms.UserControl
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.ReadOnly = true;
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.TabIndex = 0;
            // 
            // View_Monitor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dataGridView1);
            this.Name = "View_Monitor";
            this.Size = new System.Drawing.Size(412, 319);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        public System.Windows.Forms.DataGridView dataGridView1;
        public CanPortManger portManager;

        public View_Monitor()
        {
            InitializeComponent();
        }
    }
}
