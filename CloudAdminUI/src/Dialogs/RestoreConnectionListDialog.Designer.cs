namespace CloudAdminUI.Dialogs
{
    partial class RestoreConnectionListDialog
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.checkedListBoxRestoreConnections = new System.Windows.Forms.CheckedListBox();
            this.buttonXCancel = new DevComponents.DotNetBar.ButtonX();
            this.buttonXContinue = new DevComponents.DotNetBar.ButtonX();
            this.labelInfo = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // checkedListBoxRestoreConnections
            // 
            this.checkedListBoxRestoreConnections.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.checkedListBoxRestoreConnections.FormattingEnabled = true;
            this.checkedListBoxRestoreConnections.Location = new System.Drawing.Point(12, 41);
            this.checkedListBoxRestoreConnections.Name = "checkedListBoxRestoreConnections";
            this.checkedListBoxRestoreConnections.Size = new System.Drawing.Size(472, 169);
            this.checkedListBoxRestoreConnections.TabIndex = 0;
            // 
            // buttonXCancel
            // 
            this.buttonXCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonXCancel.Location = new System.Drawing.Point(409, 225);
            this.buttonXCancel.Name = "buttonXCancel";
            this.buttonXCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonXCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXCancel.TabIndex = 4;
            this.buttonXCancel.Text = "Cancel";
            // 
            // buttonXContinue
            // 
            this.buttonXContinue.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXContinue.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXContinue.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.buttonXContinue.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonXContinue.Location = new System.Drawing.Point(328, 225);
            this.buttonXContinue.Name = "buttonXContinue";
            this.buttonXContinue.Size = new System.Drawing.Size(75, 23);
            this.buttonXContinue.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXContinue.TabIndex = 5;
            this.buttonXContinue.Text = "Continue";
            // 
            // labelInfo
            // 
            this.labelInfo.AutoSize = true;
            this.labelInfo.Location = new System.Drawing.Point(12, 15);
            this.labelInfo.Name = "labelInfo";
            this.labelInfo.Size = new System.Drawing.Size(35, 13);
            this.labelInfo.TabIndex = 6;
            this.labelInfo.Text = "label1";
            // 
            // RestoreConnectionListDialog
            // 
            this.AcceptButton = this.buttonXContinue;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonXCancel;
            this.ClientSize = new System.Drawing.Size(496, 260);
            this.Controls.Add(this.labelInfo);
            this.Controls.Add(this.buttonXContinue);
            this.Controls.Add(this.buttonXCancel);
            this.Controls.Add(this.checkedListBoxRestoreConnections);
            this.DoubleBuffered = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RestoreConnectionListDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "RestoreConnectionListDialog";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.CheckedListBox checkedListBoxRestoreConnections;
        private DevComponents.DotNetBar.ButtonX buttonXCancel;
        private DevComponents.DotNetBar.ButtonX buttonXContinue;
        private System.Windows.Forms.Label labelInfo;
    }
}
