namespace CloudAdminUI.DockControls
{
  partial class NavigationControl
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
      this.panelSearch = new System.Windows.Forms.Panel();
      this.textBoxXSearch = new DevComponents.DotNetBar.Controls.TextBoxX();
      this.panel3 = new System.Windows.Forms.Panel();
      this.buttonXRemoveSearch = new DevComponents.DotNetBar.ButtonX();
      this.panel1 = new System.Windows.Forms.Panel();
      this.buttonXCollapse = new DevComponents.DotNetBar.ButtonX();
      this.panel2 = new System.Windows.Forms.Panel();
      this.buttonXExpand = new DevComponents.DotNetBar.ButtonX();
      this.panelTree = new System.Windows.Forms.Panel();
      this.panelView = new System.Windows.Forms.Panel();
      this.textBoxXViewName = new DevComponents.DotNetBar.Controls.TextBoxX();
      this.pictureBoxView = new System.Windows.Forms.PictureBox();
      this.buttonRemoveView = new System.Windows.Forms.Button();
      this.panelWorkingProfile = new System.Windows.Forms.Panel();
      this.labelActiveWorkingProfile = new System.Windows.Forms.Label();
      this.panelSearch.SuspendLayout();
      this.panel3.SuspendLayout();
      this.panel1.SuspendLayout();
      this.panel2.SuspendLayout();
      this.panelView.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.pictureBoxView)).BeginInit();
      this.panelWorkingProfile.SuspendLayout();
      this.SuspendLayout();
      // 
      // panelSearch
      // 
      this.panelSearch.Controls.Add(this.textBoxXSearch);
      this.panelSearch.Controls.Add(this.panel3);
      this.panelSearch.Controls.Add(this.panel1);
      this.panelSearch.Controls.Add(this.panel2);
      this.panelSearch.Dock = System.Windows.Forms.DockStyle.Top;
      this.panelSearch.Location = new System.Drawing.Point(0, 0);
      this.panelSearch.Name = "panelSearch";
      this.panelSearch.Size = new System.Drawing.Size(307, 20);
      this.panelSearch.TabIndex = 1;
      // 
      // textBoxXSearch
      // 
      this.textBoxXSearch.Border.Class = "TextBoxBorder";
      this.textBoxXSearch.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.textBoxXSearch.Dock = System.Windows.Forms.DockStyle.Fill;
      this.textBoxXSearch.Location = new System.Drawing.Point(0, 0);
      this.textBoxXSearch.Name = "textBoxXSearch";
      this.textBoxXSearch.Size = new System.Drawing.Size(232, 20);
      this.textBoxXSearch.TabIndex = 0;
      this.textBoxXSearch.WatermarkText = "Type search criteria";
      this.textBoxXSearch.TextChanged += new System.EventHandler(this.textBoxXSearch_TextChanged);
      // 
      // panel3
      // 
      this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.panel3.Controls.Add(this.buttonXRemoveSearch);
      this.panel3.Dock = System.Windows.Forms.DockStyle.Right;
      this.panel3.Location = new System.Drawing.Point(232, 0);
      this.panel3.Name = "panel3";
      this.panel3.Size = new System.Drawing.Size(25, 20);
      this.panel3.TabIndex = 5;
      // 
      // buttonXRemoveSearch
      // 
      this.buttonXRemoveSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
      this.buttonXRemoveSearch.BackColor = System.Drawing.SystemColors.Window;
      this.buttonXRemoveSearch.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
      this.buttonXRemoveSearch.Dock = System.Windows.Forms.DockStyle.Fill;
      this.buttonXRemoveSearch.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.buttonXRemoveSearch.Location = new System.Drawing.Point(0, 0);
      this.buttonXRemoveSearch.Name = "buttonXRemoveSearch";
      this.buttonXRemoveSearch.Shape = new DevComponents.DotNetBar.RoundRectangleShapeDescriptor(2);
      this.buttonXRemoveSearch.Size = new System.Drawing.Size(23, 18);
      this.buttonXRemoveSearch.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.buttonXRemoveSearch.TabIndex = 4;
      this.buttonXRemoveSearch.Text = "X";
      this.buttonXRemoveSearch.Click += new System.EventHandler(this.buttonXRemoveSearch_Click);
      // 
      // panel1
      // 
      this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.panel1.Controls.Add(this.buttonXCollapse);
      this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
      this.panel1.Location = new System.Drawing.Point(257, 0);
      this.panel1.Name = "panel1";
      this.panel1.Size = new System.Drawing.Size(25, 20);
      this.panel1.TabIndex = 5;
      // 
      // buttonXCollapse
      // 
      this.buttonXCollapse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
      this.buttonXCollapse.BackColor = System.Drawing.SystemColors.Window;
      this.buttonXCollapse.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
      this.buttonXCollapse.Dock = System.Windows.Forms.DockStyle.Fill;
      this.buttonXCollapse.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.buttonXCollapse.Location = new System.Drawing.Point(0, 0);
      this.buttonXCollapse.Name = "buttonXCollapse";
      this.buttonXCollapse.Shape = new DevComponents.DotNetBar.RoundRectangleShapeDescriptor(2);
      this.buttonXCollapse.Size = new System.Drawing.Size(23, 18);
      this.buttonXCollapse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.buttonXCollapse.TabIndex = 5;
      this.buttonXCollapse.Text = "<<";
      this.buttonXCollapse.Click += new System.EventHandler(this.buttonXCollapse_Click);
      // 
      // panel2
      // 
      this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
      this.panel2.Controls.Add(this.buttonXExpand);
      this.panel2.Dock = System.Windows.Forms.DockStyle.Right;
      this.panel2.Location = new System.Drawing.Point(282, 0);
      this.panel2.Name = "panel2";
      this.panel2.Size = new System.Drawing.Size(25, 20);
      this.panel2.TabIndex = 6;
      // 
      // buttonXExpand
      // 
      this.buttonXExpand.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
      this.buttonXExpand.BackColor = System.Drawing.SystemColors.Window;
      this.buttonXExpand.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
      this.buttonXExpand.Dock = System.Windows.Forms.DockStyle.Fill;
      this.buttonXExpand.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.buttonXExpand.Location = new System.Drawing.Point(0, 0);
      this.buttonXExpand.Name = "buttonXExpand";
      this.buttonXExpand.Shape = new DevComponents.DotNetBar.RoundRectangleShapeDescriptor(2);
      this.buttonXExpand.Size = new System.Drawing.Size(23, 18);
      this.buttonXExpand.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.buttonXExpand.TabIndex = 4;
      this.buttonXExpand.Text = ">>";
      this.buttonXExpand.Click += new System.EventHandler(this.buttonXExpand_Click);
      // 
      // panelTree
      // 
      this.panelTree.Dock = System.Windows.Forms.DockStyle.Fill;
      this.panelTree.Location = new System.Drawing.Point(0, 40);
      this.panelTree.Name = "panelTree";
      this.panelTree.Size = new System.Drawing.Size(307, 206);
      this.panelTree.TabIndex = 2;
      // 
      // panelView
      // 
      this.panelView.Controls.Add(this.textBoxXViewName);
      this.panelView.Controls.Add(this.pictureBoxView);
      this.panelView.Controls.Add(this.buttonRemoveView);
      this.panelView.Dock = System.Windows.Forms.DockStyle.Top;
      this.panelView.Location = new System.Drawing.Point(0, 20);
      this.panelView.Name = "panelView";
      this.panelView.Size = new System.Drawing.Size(307, 20);
      this.panelView.TabIndex = 3;
      this.panelView.Visible = false;
      // 
      // textBoxXViewName
      // 
      this.textBoxXViewName.Border.Class = "TextBoxBorder";
      this.textBoxXViewName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.textBoxXViewName.Dock = System.Windows.Forms.DockStyle.Fill;
      this.textBoxXViewName.Enabled = false;
      this.textBoxXViewName.Location = new System.Drawing.Point(20, 0);
      this.textBoxXViewName.Name = "textBoxXViewName";
      this.textBoxXViewName.ReadOnly = true;
      this.textBoxXViewName.Size = new System.Drawing.Size(262, 20);
      this.textBoxXViewName.TabIndex = 1;
      // 
      // pictureBoxView
      // 
      this.pictureBoxView.Dock = System.Windows.Forms.DockStyle.Left;
      this.pictureBoxView.Location = new System.Drawing.Point(0, 0);
      this.pictureBoxView.Name = "pictureBoxView";
      this.pictureBoxView.Size = new System.Drawing.Size(20, 20);
      this.pictureBoxView.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
      this.pictureBoxView.TabIndex = 2;
      this.pictureBoxView.TabStop = false;
      // 
      // buttonRemoveView
      // 
      this.buttonRemoveView.Dock = System.Windows.Forms.DockStyle.Right;
      this.buttonRemoveView.Location = new System.Drawing.Point(282, 0);
      this.buttonRemoveView.Name = "buttonRemoveView";
      this.buttonRemoveView.Size = new System.Drawing.Size(25, 20);
      this.buttonRemoveView.TabIndex = 0;
      this.buttonRemoveView.Text = "X";
      this.buttonRemoveView.UseVisualStyleBackColor = true;
      this.buttonRemoveView.Click += new System.EventHandler(this.buttonRemoveView_Click);
      // 
      // panelWorkingProfile
      // 
      this.panelWorkingProfile.AutoSize = true;
      this.panelWorkingProfile.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.panelWorkingProfile.BackColor = System.Drawing.SystemColors.Info;
      this.panelWorkingProfile.Controls.Add(this.labelActiveWorkingProfile);
      this.panelWorkingProfile.Dock = System.Windows.Forms.DockStyle.Bottom;
      this.panelWorkingProfile.Location = new System.Drawing.Point(0, 246);
      this.panelWorkingProfile.Name = "panelWorkingProfile";
      this.panelWorkingProfile.Padding = new System.Windows.Forms.Padding(4);
      this.panelWorkingProfile.Size = new System.Drawing.Size(307, 21);
      this.panelWorkingProfile.TabIndex = 0;
      // 
      // labelActiveWorkingProfile
      // 
      this.labelActiveWorkingProfile.AutoSize = true;
      this.labelActiveWorkingProfile.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelActiveWorkingProfile.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.labelActiveWorkingProfile.Location = new System.Drawing.Point(4, 4);
      this.labelActiveWorkingProfile.Name = "labelActiveWorkingProfile";
      this.labelActiveWorkingProfile.Size = new System.Drawing.Size(132, 13);
      this.labelActiveWorkingProfile.TabIndex = 0;
      this.labelActiveWorkingProfile.Text = "Working Profile: None";
      // 
      // NavigationControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.panelTree);
      this.Controls.Add(this.panelView);
      this.Controls.Add(this.panelSearch);
      this.Controls.Add(this.panelWorkingProfile);
      this.Name = "NavigationControl";
      this.Size = new System.Drawing.Size(307, 267);
      this.panelSearch.ResumeLayout(false);
      this.panel3.ResumeLayout(false);
      this.panel1.ResumeLayout(false);
      this.panel2.ResumeLayout(false);
      this.panelView.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.pictureBoxView)).EndInit();
      this.panelWorkingProfile.ResumeLayout(false);
      this.panelWorkingProfile.PerformLayout();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    #endregion

    private System.Windows.Forms.Panel panelSearch;
    private System.Windows.Forms.Panel panelView;
    private System.Windows.Forms.Panel panelTree;
    private DevComponents.DotNetBar.Controls.TextBoxX textBoxXSearch;
    private System.Windows.Forms.Panel panel2;
    private DevComponents.DotNetBar.ButtonX buttonXExpand;
    private DevComponents.DotNetBar.ButtonX buttonXRemoveSearch;
    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Panel panel3;
    private DevComponents.DotNetBar.ButtonX buttonXCollapse;
    private DevComponents.DotNetBar.Controls.TextBoxX textBoxXViewName;
    private System.Windows.Forms.Button buttonRemoveView;
    private System.Windows.Forms.PictureBox pictureBoxView;
    private System.Windows.Forms.Panel panelWorkingProfile;
    private System.Windows.Forms.Label labelActiveWorkingProfile;
  }
}
