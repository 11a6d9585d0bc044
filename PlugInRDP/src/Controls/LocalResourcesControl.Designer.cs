namespace PlugInRDP.Controls
{
    partial class LocalResourcesControl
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
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.nodeConnector1 = new DevComponents.AdvTree.NodeConnector();
            this.elementStyle1 = new DevComponents.DotNetBar.ElementStyle();
            this.tvResources = new DevComponents.AdvTree.AdvTree();
            this.SuspendLayout();
            // 
            // tvResources
            // 
            this.tvResources.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline;
            this.tvResources.AllowDrop = true;
            this.tvResources.BackColor = System.Drawing.SystemColors.Window;
            this.tvResources.BackgroundStyle.Class = "TreeBorderKey";
            this.tvResources.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tvResources.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvResources.LicenseKey = "00000000-0000-0000-0000-000000000000";
            this.tvResources.Location = new System.Drawing.Point(1, 1);
            this.tvResources.MultiSelect = true;
            this.tvResources.Name = "advTree1";
            this.tvResources.NodesConnector = this.nodeConnector1;
            this.tvResources.NodeStyle = this.elementStyle1;
            this.tvResources.PathSeparator = ";";
            this.tvResources.Size = new System.Drawing.Size(198, 443);
            this.tvResources.Styles.Add(this.elementStyle1);
            this.tvResources.TabIndex = 2;
            this.tvResources.Text = "advTree1";
            // 
            // nodeConnector1
            // 
            this.nodeConnector1.LineColor = System.Drawing.SystemColors.ControlText;
            // 
            // elementStyle1
            // 
            this.elementStyle1.Class = "";
            this.elementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.elementStyle1.Name = "elementStyle1";
            this.elementStyle1.TextColor = System.Drawing.SystemColors.ControlText;
            // 
            // LocalResourcesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tvResources);
            this.Name = "LocalResourcesControl";
            this.Size = new System.Drawing.Size(366, 208);
            this.ResumeLayout(false);
        }

        #endregion

        private DevComponents.AdvTree.AdvTree tvResources;
        private DevComponents.AdvTree.NodeConnector nodeConnector1;
        private DevComponents.DotNetBar.ElementStyle elementStyle1;
    }
}
