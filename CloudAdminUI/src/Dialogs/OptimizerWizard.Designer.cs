namespace CloudAdminUI.Dialogs
{
    partial class OptimizerWizard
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OptimizerWizard));
            this.wizard1 = new DevComponents.DotNetBar.Wizard();
            this.wizardPageInfo = new DevComponents.DotNetBar.WizardPage();
            this.labelXWelcomeInfo = new DevComponents.DotNetBar.LabelX();
            this.labelXWelcomeTitle = new DevComponents.DotNetBar.LabelX();
            this.wizardPageRecursive = new DevComponents.DotNetBar.WizardPage();
            this.buttonXShowListRecursive = new DevComponents.DotNetBar.ButtonX();
            this.labelXRecursiveAnalyseFix = new DevComponents.DotNetBar.LabelX();
            this.buttonXRecursiveAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.buttonXRecursiveFix = new DevComponents.DotNetBar.ButtonX();
            this.labelXRecursiveAnaylseResult = new DevComponents.DotNetBar.LabelX();
            this.wizardPageLostItems = new DevComponents.DotNetBar.WizardPage();
            this.labelXLostItemsFixResult = new DevComponents.DotNetBar.LabelX();
            this.labelXLostItemsNoAdminInfo = new DevComponents.DotNetBar.LabelX();
            this.buttonXLostItemsFix = new DevComponents.DotNetBar.ButtonX();
            this.buttonXLostItemsAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.labelXLostItemsAnalyseResult = new DevComponents.DotNetBar.LabelX();
            this.wizardPageLostProperties = new DevComponents.DotNetBar.WizardPage();
            this.labelXLostPropertiesFixResult = new DevComponents.DotNetBar.LabelX();
            this.labelXLostPropertiesNoAdminInfo = new DevComponents.DotNetBar.LabelX();
            this.buttonXLostPropertiesFix = new DevComponents.DotNetBar.ButtonX();
            this.buttonXLostPropertiesAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.labelXLostPropertiesAnalyseResult = new DevComponents.DotNetBar.LabelX();
            this.wizardPageInvalidFavorites = new DevComponents.DotNetBar.WizardPage();
            this.labelXInvalidFavFixResult = new DevComponents.DotNetBar.LabelX();
            this.labelXInvalidFavNoAdminInfo = new DevComponents.DotNetBar.LabelX();
            this.buttonXInvalidFavFix = new DevComponents.DotNetBar.ButtonX();
            this.buttonXInvalidFavAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.labelXInvalidFavAnalyseResult = new DevComponents.DotNetBar.LabelX();
            this.wizardPageChildEqualsParent = new DevComponents.DotNetBar.WizardPage();
            this.labelXEqualParentChildFixResult = new DevComponents.DotNetBar.LabelX();
            this.labelXChildEqualParentNoAdminInfo = new DevComponents.DotNetBar.LabelX();
            this.buttonXEqualParentChildFix = new DevComponents.DotNetBar.ButtonX();
            this.buttonXEqualParentChildAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.labelXEqualParentChildAnalyseResult = new DevComponents.DotNetBar.LabelX();
            this.wizardPageMergeProperties = new DevComponents.DotNetBar.WizardPage();
            this.labelXMergePropertiesFixResult = new DevComponents.DotNetBar.LabelX();
            this.labelXMergePropertiesNoAdminInfo = new DevComponents.DotNetBar.LabelX();
            this.buttonXMergePropertiesFix = new DevComponents.DotNetBar.ButtonX();
            this.buttonXMergePropertiesAnalyse = new DevComponents.DotNetBar.ButtonX();
            this.labelXMergePropertiesAnalyseResult = new DevComponents.DotNetBar.LabelX();
            this.backgroundWorkerLostItemsAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerLostPropertiesAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerEqualParentChildAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerMergePropertiesAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerLostItemsFix = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerLostPropertiesFix = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerEqualParentChildFix = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerMergePropertiesFix = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerInvalidFavAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerInvalidFavFix = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerRecursiveAnalyse = new System.ComponentModel.BackgroundWorker();
            this.backgroundWorkerRecursiveFix = new System.ComponentModel.BackgroundWorker();
            this.buttonXShowListLostItems = new DevComponents.DotNetBar.ButtonX();
            this.wizard1.SuspendLayout();
            this.wizardPageInfo.SuspendLayout();
            this.wizardPageRecursive.SuspendLayout();
            this.wizardPageLostItems.SuspendLayout();
            this.wizardPageLostProperties.SuspendLayout();
            this.wizardPageInvalidFavorites.SuspendLayout();
            this.wizardPageChildEqualsParent.SuspendLayout();
            this.wizardPageMergeProperties.SuspendLayout();
            this.SuspendLayout();
            // 
            // wizard1
            // 
            this.wizard1.BackColor = System.Drawing.Color.FromArgb(205, 229, 253);
            this.wizard1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("wizard1.BackgroundImage")));
            this.wizard1.ButtonStyle = DevComponents.DotNetBar.eWizardStyle.Office2007;
            this.wizard1.Cursor = System.Windows.Forms.Cursors.Default;
            this.wizard1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizard1.FinishButtonTabIndex = 3;
            this.wizard1.FooterStyle.BackColor = System.Drawing.Color.Transparent;
            this.wizard1.FooterStyle.Class = "";
            this.wizard1.FooterStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizard1.ForeColor = System.Drawing.Color.FromArgb(15, 57, 129);
            this.wizard1.HeaderCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold);
            this.wizard1.HeaderDescriptionIndent = 20;
            this.wizard1.HeaderHeight = 90;
            this.wizard1.HeaderImageAlignment = DevComponents.DotNetBar.eWizardTitleImageAlignment.Left;
            this.wizard1.HeaderImageVisible = false;
            this.wizard1.HeaderStyle.BackColor = System.Drawing.Color.Transparent;
            this.wizard1.HeaderStyle.BackColorGradientAngle = 90;
            this.wizard1.HeaderStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
            this.wizard1.HeaderStyle.BorderBottomColor = System.Drawing.Color.FromArgb(121, 157, 182);
            this.wizard1.HeaderStyle.BorderBottomWidth = 1;
            this.wizard1.HeaderStyle.Class = "";
            this.wizard1.HeaderStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizard1.HeaderStyle.TextColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.wizard1.HeaderTitleIndent = 62;
            this.wizard1.HelpButtonVisible = false;
            this.wizard1.LicenseKey = "YOUR-DOTNETBAR-LICENSE-KEY";
            this.wizard1.Location = new System.Drawing.Point(0, 0);
            this.wizard1.Name = "wizard1";
            this.wizard1.Size = new System.Drawing.Size(557, 353);
            this.wizard1.TabIndex = 0;
            this.wizard1.WizardPages.AddRange(new DevComponents.DotNetBar.WizardPage[] {
            this.wizardPageInfo,
            this.wizardPageRecursive,
            this.wizardPageLostItems,
            this.wizardPageLostProperties,
            this.wizardPageInvalidFavorites,
            this.wizardPageChildEqualsParent,
            this.wizardPageMergeProperties});
            // 
            // wizardPageInfo
            // 
            this.wizardPageInfo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageInfo.AntiAlias = false;
            this.wizardPageInfo.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageInfo.Controls.Add(this.labelXWelcomeInfo);
            this.wizardPageInfo.Controls.Add(this.labelXWelcomeTitle);
            this.wizardPageInfo.InteriorPage = false;
            this.wizardPageInfo.Location = new System.Drawing.Point(0, 0);
            this.wizardPageInfo.Name = "wizardPageInfo";
            this.wizardPageInfo.Size = new System.Drawing.Size(557, 307);
            this.wizardPageInfo.Style.Class = "";
            this.wizardPageInfo.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInfo.StyleMouseDown.Class = "";
            this.wizardPageInfo.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInfo.StyleMouseOver.Class = "";
            this.wizardPageInfo.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInfo.TabIndex = 10;
            // 
            // labelXWelcomeInfo
            // 
            this.labelXWelcomeInfo.BackgroundStyle.Class = "";
            this.labelXWelcomeInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXWelcomeInfo.Location = new System.Drawing.Point(37, 94);
            this.labelXWelcomeInfo.Name = "labelXWelcomeInfo";
            this.labelXWelcomeInfo.Size = new System.Drawing.Size(490, 194);
            this.labelXWelcomeInfo.TabIndex = 1;
            this.labelXWelcomeInfo.Text = "Info";
            this.labelXWelcomeInfo.TextLineAlignment = System.Drawing.StringAlignment.Near;
            this.labelXWelcomeInfo.WordWrap = true;
            // 
            // labelXWelcomeTitle
            // 
            this.labelXWelcomeTitle.BackgroundStyle.Class = "";
            this.labelXWelcomeTitle.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXWelcomeTitle.Font = new System.Drawing.Font("Calibri", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelXWelcomeTitle.Location = new System.Drawing.Point(37, 27);
            this.labelXWelcomeTitle.Name = "labelXWelcomeTitle";
            this.labelXWelcomeTitle.Size = new System.Drawing.Size(490, 58);
            this.labelXWelcomeTitle.TabIndex = 0;
            this.labelXWelcomeTitle.Text = "Title";
            this.labelXWelcomeTitle.TextLineAlignment = System.Drawing.StringAlignment.Near;
            this.labelXWelcomeTitle.WordWrap = true;
            // 
            // wizardPageRecursive
            // 
            this.wizardPageRecursive.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageRecursive.AntiAlias = false;
            this.wizardPageRecursive.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageRecursive.Controls.Add(this.buttonXShowListRecursive);
            this.wizardPageRecursive.Controls.Add(this.labelXRecursiveAnalyseFix);
            this.wizardPageRecursive.Controls.Add(this.buttonXRecursiveFix);
            this.wizardPageRecursive.Controls.Add(this.buttonXRecursiveAnalyse);
            this.wizardPageRecursive.Controls.Add(this.labelXRecursiveAnaylseResult);
            this.wizardPageRecursive.Location = new System.Drawing.Point(7, 102);
            this.wizardPageRecursive.Name = "wizardPageRecursive";
            this.wizardPageRecursive.PageDescription = "Find recursive items";
            this.wizardPageRecursive.Size = new System.Drawing.Size(543, 193);
            this.wizardPageRecursive.Style.Class = "";
            this.wizardPageRecursive.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageRecursive.StyleMouseDown.Class = "";
            this.wizardPageRecursive.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageRecursive.StyleMouseOver.Class = "";
            this.wizardPageRecursive.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageRecursive.TabIndex = 13;
            // 
            // buttonXShowListRecursive
            // 
            this.buttonXShowListRecursive.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXShowListRecursive.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXShowListRecursive.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXShowListRecursive.Enabled = false;
            this.buttonXShowListRecursive.Location = new System.Drawing.Point(123, 86);
            this.buttonXShowListRecursive.Name = "buttonXShowListRecursive";
            this.buttonXShowListRecursive.Size = new System.Drawing.Size(100, 23);
            this.buttonXShowListRecursive.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXShowListRecursive.TabIndex = 13;
            this.buttonXShowListRecursive.Text = "Show List";
            this.buttonXShowListRecursive.Click += new System.EventHandler(this.buttonXShowListRecursive_Click);
            // 
            // labelXRecursiveAnalyseFix
            // 
            this.labelXRecursiveAnalyseFix.BackgroundStyle.Class = "";
            this.labelXRecursiveAnalyseFix.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXRecursiveAnalyseFix.Location = new System.Drawing.Point(6, 130);
            this.labelXRecursiveAnalyseFix.Name = "labelXRecursiveAnalyseFix";
            this.labelXRecursiveAnalyseFix.Size = new System.Drawing.Size(499, 23);
            this.labelXRecursiveAnalyseFix.TabIndex = 12;
            this.labelXRecursiveAnalyseFix.Text = "Analysing/fixing item ...";
            // 
            // buttonXRecursiveAnalyse
            // 
            this.buttonXRecursiveAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXRecursiveAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXRecursiveAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXRecursiveAnalyse.Location = new System.Drawing.Point(5, 7);
            this.buttonXRecursiveAnalyse.Name = "buttonXRecursiveAnalyse";
            this.buttonXRecursiveAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXRecursiveAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXRecursiveAnalyse.TabIndex = 9;
            this.buttonXRecursiveAnalyse.Text = "Analyse";
            this.buttonXRecursiveAnalyse.Click += new System.EventHandler(this.buttonXRecursiveAnalyse_Click);
            // 
            // buttonXRecursiveFix
            // 
            this.buttonXRecursiveFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXRecursiveFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXRecursiveFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXRecursiveFix.Enabled = false;
            this.buttonXRecursiveFix.Location = new System.Drawing.Point(5, 86);
            this.buttonXRecursiveFix.Name = "buttonXRecursiveFix";
            this.buttonXRecursiveFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXRecursiveFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXRecursiveFix.TabIndex = 11;
            this.buttonXRecursiveFix.Text = "Fix";
            this.buttonXRecursiveFix.Click += new System.EventHandler(this.buttonXRecursiveFix_Click);
            // 
            // labelXRecursiveAnaylseResult
            // 
            this.labelXRecursiveAnaylseResult.BackgroundStyle.Class = "";
            this.labelXRecursiveAnaylseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXRecursiveAnaylseResult.Location = new System.Drawing.Point(6, 40);
            this.labelXRecursiveAnaylseResult.Name = "labelXRecursiveAnaylseResult";
            this.labelXRecursiveAnaylseResult.Size = new System.Drawing.Size(500, 37);
            this.labelXRecursiveAnaylseResult.TabIndex = 10;
            this.labelXRecursiveAnaylseResult.Text = "Result of recursive items";
            this.labelXRecursiveAnaylseResult.WordWrap = true;
            // 
            // wizardPageLostItems
            // 
            this.wizardPageLostItems.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageLostItems.AntiAlias = false;
            this.wizardPageLostItems.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageLostItems.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.wizardPageLostItems.Controls.Add(this.buttonXShowListLostItems);
            this.wizardPageLostItems.Controls.Add(this.labelXLostItemsFixResult);
            this.wizardPageLostItems.Controls.Add(this.labelXLostItemsNoAdminInfo);
            this.wizardPageLostItems.Controls.Add(this.buttonXLostItemsFix);
            this.wizardPageLostItems.Controls.Add(this.buttonXLostItemsAnalyse);
            this.wizardPageLostItems.Controls.Add(this.labelXLostItemsAnalyseResult);
            this.wizardPageLostItems.Location = new System.Drawing.Point(7, 102);
            this.wizardPageLostItems.Name = "wizardPageLostItems";
            this.wizardPageLostItems.PageDescription = "Lost items";
            this.wizardPageLostItems.Size = new System.Drawing.Size(543, 193);
            this.wizardPageLostItems.Style.Class = "";
            this.wizardPageLostItems.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostItems.StyleMouseDown.Class = "";
            this.wizardPageLostItems.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostItems.StyleMouseOver.Class = "";
            this.wizardPageLostItems.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostItems.TabIndex = 0;
            // 
            // labelXLostItemsFixResult
            // 
            this.labelXLostItemsFixResult.BackgroundStyle.Class = "";
            this.labelXLostItemsFixResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostItemsFixResult.Location = new System.Drawing.Point(6, 130);
            this.labelXLostItemsFixResult.Name = "labelXLostItemsFixResult";
            this.labelXLostItemsFixResult.Size = new System.Drawing.Size(499, 23);
            this.labelXLostItemsFixResult.TabIndex = 4;
            this.labelXLostItemsFixResult.Text = "Analysing/fixing item ...";
            // 
            // labelXLostItemsNoAdminInfo
            // 
            this.labelXLostItemsNoAdminInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelXLostItemsNoAdminInfo.BackgroundStyle.Class = "";
            this.labelXLostItemsNoAdminInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostItemsNoAdminInfo.ForeColor = System.Drawing.Color.Red;
            this.labelXLostItemsNoAdminInfo.Location = new System.Drawing.Point(6, 157);
            this.labelXLostItemsNoAdminInfo.Name = "labelXLostItemsNoAdminInfo";
            this.labelXLostItemsNoAdminInfo.Size = new System.Drawing.Size(532, 33);
            this.labelXLostItemsNoAdminInfo.TabIndex = 3;
            this.labelXLostItemsNoAdminInfo.Text = "You can only delete personal items";
            this.labelXLostItemsNoAdminInfo.Visible = false;
            this.labelXLostItemsNoAdminInfo.WordWrap = true;
            // 
            // buttonXLostItemsFix
            // 
            this.buttonXLostItemsFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXLostItemsFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXLostItemsFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXLostItemsFix.Enabled = false;
            this.buttonXLostItemsFix.Location = new System.Drawing.Point(5, 86);
            this.buttonXLostItemsFix.Name = "buttonXLostItemsFix";
            this.buttonXLostItemsFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXLostItemsFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXLostItemsFix.TabIndex = 2;
            this.buttonXLostItemsFix.Text = "Fix";
            this.buttonXLostItemsFix.Click += new System.EventHandler(this.buttonXLostItemsFix_Click);
            // 
            // buttonXLostItemsAnalyse
            // 
            this.buttonXLostItemsAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXLostItemsAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXLostItemsAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXLostItemsAnalyse.Location = new System.Drawing.Point(5, 7);
            this.buttonXLostItemsAnalyse.Name = "buttonXLostItemsAnalyse";
            this.buttonXLostItemsAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXLostItemsAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXLostItemsAnalyse.TabIndex = 0;
            this.buttonXLostItemsAnalyse.Text = "Analyse";
            this.buttonXLostItemsAnalyse.Click += new System.EventHandler(this.buttonXLostItemsAnalyse_Click);
            // 
            // labelXLostItemsAnalyseResult
            // 
            this.labelXLostItemsAnalyseResult.BackgroundStyle.Class = "";
            this.labelXLostItemsAnalyseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostItemsAnalyseResult.Location = new System.Drawing.Point(6, 40);
            this.labelXLostItemsAnalyseResult.Name = "labelXLostItemsAnalyseResult";
            this.labelXLostItemsAnalyseResult.Size = new System.Drawing.Size(500, 37);
            this.labelXLostItemsAnalyseResult.TabIndex = 1;
            this.labelXLostItemsAnalyseResult.Text = "Result of lost items";
            this.labelXLostItemsAnalyseResult.WordWrap = true;
            // 
            // wizardPageLostProperties
            // 
            this.wizardPageLostProperties.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageLostProperties.AntiAlias = false;
            this.wizardPageLostProperties.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageLostProperties.Controls.Add(this.labelXLostPropertiesFixResult);
            this.wizardPageLostProperties.Controls.Add(this.labelXLostPropertiesNoAdminInfo);
            this.wizardPageLostProperties.Controls.Add(this.buttonXLostPropertiesFix);
            this.wizardPageLostProperties.Controls.Add(this.buttonXLostPropertiesAnalyse);
            this.wizardPageLostProperties.Controls.Add(this.labelXLostPropertiesAnalyseResult);
            this.wizardPageLostProperties.Location = new System.Drawing.Point(7, 102);
            this.wizardPageLostProperties.Name = "wizardPageLostProperties";
            this.wizardPageLostProperties.PageDescription = "Lost properties";
            this.wizardPageLostProperties.Size = new System.Drawing.Size(543, 193);
            this.wizardPageLostProperties.Style.Class = "";
            this.wizardPageLostProperties.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostProperties.StyleMouseDown.Class = "";
            this.wizardPageLostProperties.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostProperties.StyleMouseOver.Class = "";
            this.wizardPageLostProperties.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageLostProperties.TabIndex = 0;
            // 
            // labelXLostPropertiesFixResult
            // 
            this.labelXLostPropertiesFixResult.BackgroundStyle.Class = "";
            this.labelXLostPropertiesFixResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostPropertiesFixResult.Location = new System.Drawing.Point(6, 130);
            this.labelXLostPropertiesFixResult.Name = "labelXLostPropertiesFixResult";
            this.labelXLostPropertiesFixResult.Size = new System.Drawing.Size(499, 23);
            this.labelXLostPropertiesFixResult.TabIndex = 5;
            this.labelXLostPropertiesFixResult.Text = "Analysing/fixing item ...";
            // 
            // labelXLostPropertiesNoAdminInfo
            // 
            this.labelXLostPropertiesNoAdminInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelXLostPropertiesNoAdminInfo.BackgroundStyle.Class = "";
            this.labelXLostPropertiesNoAdminInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostPropertiesNoAdminInfo.ForeColor = System.Drawing.Color.Red;
            this.labelXLostPropertiesNoAdminInfo.Location = new System.Drawing.Point(6, 164);
            this.labelXLostPropertiesNoAdminInfo.Name = "labelXLostPropertiesNoAdminInfo";
            this.labelXLostPropertiesNoAdminInfo.Size = new System.Drawing.Size(532, 33);
            this.labelXLostPropertiesNoAdminInfo.TabIndex = 4;
            this.labelXLostPropertiesNoAdminInfo.Text = "You can only delete personal items";
            this.labelXLostPropertiesNoAdminInfo.Visible = false;
            this.labelXLostPropertiesNoAdminInfo.WordWrap = true;
            // 
            // buttonXLostPropertiesFix
            // 
            this.buttonXLostPropertiesFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXLostPropertiesFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXLostPropertiesFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXLostPropertiesFix.Enabled = false;
            this.buttonXLostPropertiesFix.Location = new System.Drawing.Point(5, 86);
            this.buttonXLostPropertiesFix.Name = "buttonXLostPropertiesFix";
            this.buttonXLostPropertiesFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXLostPropertiesFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXLostPropertiesFix.TabIndex = 2;
            this.buttonXLostPropertiesFix.Text = "Fix";
            this.buttonXLostPropertiesFix.Click += new System.EventHandler(this.buttonXLostPropertiesFix_Click);
            // 
            // buttonXLostPropertiesAnalyse
            // 
            this.buttonXLostPropertiesAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXLostPropertiesAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXLostPropertiesAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXLostPropertiesAnalyse.Location = new System.Drawing.Point(5, 7);
            this.buttonXLostPropertiesAnalyse.Name = "buttonXLostPropertiesAnalyse";
            this.buttonXLostPropertiesAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXLostPropertiesAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXLostPropertiesAnalyse.TabIndex = 0;
            this.buttonXLostPropertiesAnalyse.Text = "Analyse";
            this.buttonXLostPropertiesAnalyse.Click += new System.EventHandler(this.buttonXLostPropertiesAnalyse_Click);
            // 
            // labelXLostPropertiesAnalyseResult
            // 
            this.labelXLostPropertiesAnalyseResult.BackgroundStyle.Class = "";
            this.labelXLostPropertiesAnalyseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXLostPropertiesAnalyseResult.Location = new System.Drawing.Point(6, 40);
            this.labelXLostPropertiesAnalyseResult.Name = "labelXLostPropertiesAnalyseResult";
            this.labelXLostPropertiesAnalyseResult.Size = new System.Drawing.Size(500, 37);
            this.labelXLostPropertiesAnalyseResult.TabIndex = 1;
            this.labelXLostPropertiesAnalyseResult.Text = "Result of lost properties";
            this.labelXLostPropertiesAnalyseResult.WordWrap = true;
            // 
            // wizardPageInvalidFavorites
            // 
            this.wizardPageInvalidFavorites.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageInvalidFavorites.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageInvalidFavorites.Controls.Add(this.labelXInvalidFavFixResult);
            this.wizardPageInvalidFavorites.Controls.Add(this.labelXInvalidFavNoAdminInfo);
            this.wizardPageInvalidFavorites.Controls.Add(this.buttonXInvalidFavFix);
            this.wizardPageInvalidFavorites.Controls.Add(this.buttonXInvalidFavAnalyse);
            this.wizardPageInvalidFavorites.Controls.Add(this.labelXInvalidFavAnalyseResult);
            this.wizardPageInvalidFavorites.Location = new System.Drawing.Point(7, 102);
            this.wizardPageInvalidFavorites.Name = "wizardPageInvalidFavorites";
            this.wizardPageInvalidFavorites.PageDescription = "Check for invalid favorites";
            this.wizardPageInvalidFavorites.Size = new System.Drawing.Size(543, 193);
            this.wizardPageInvalidFavorites.Style.Class = "";
            this.wizardPageInvalidFavorites.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInvalidFavorites.StyleMouseDown.Class = "";
            this.wizardPageInvalidFavorites.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInvalidFavorites.StyleMouseOver.Class = "";
            this.wizardPageInvalidFavorites.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageInvalidFavorites.TabIndex = 12;
            this.wizardPageInvalidFavorites.Text = "Invalid Favorites";
            // 
            // labelXInvalidFavFixResult
            // 
            this.labelXInvalidFavFixResult.BackgroundStyle.Class = "";
            this.labelXInvalidFavFixResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXInvalidFavFixResult.Location = new System.Drawing.Point(6, 124);
            this.labelXInvalidFavFixResult.Name = "labelXInvalidFavFixResult";
            this.labelXInvalidFavFixResult.Size = new System.Drawing.Size(499, 23);
            this.labelXInvalidFavFixResult.TabIndex = 10;
            this.labelXInvalidFavFixResult.Text = "Analysing/fixing item ...";
            // 
            // labelXInvalidFavNoAdminInfo
            // 
            this.labelXInvalidFavNoAdminInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelXInvalidFavNoAdminInfo.BackgroundStyle.Class = "";
            this.labelXInvalidFavNoAdminInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXInvalidFavNoAdminInfo.ForeColor = System.Drawing.Color.Red;
            this.labelXInvalidFavNoAdminInfo.Location = new System.Drawing.Point(6, 158);
            this.labelXInvalidFavNoAdminInfo.Name = "labelXInvalidFavNoAdminInfo";
            this.labelXInvalidFavNoAdminInfo.Size = new System.Drawing.Size(532, 33);
            this.labelXInvalidFavNoAdminInfo.TabIndex = 9;
            this.labelXInvalidFavNoAdminInfo.Text = "You can only delete personal items";
            this.labelXInvalidFavNoAdminInfo.Visible = false;
            this.labelXInvalidFavNoAdminInfo.WordWrap = true;
            // 
            // buttonXInvalidFavFix
            // 
            this.buttonXInvalidFavFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXInvalidFavFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXInvalidFavFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXInvalidFavFix.Enabled = false;
            this.buttonXInvalidFavFix.Location = new System.Drawing.Point(5, 80);
            this.buttonXInvalidFavFix.Name = "buttonXInvalidFavFix";
            this.buttonXInvalidFavFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXInvalidFavFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXInvalidFavFix.TabIndex = 8;
            this.buttonXInvalidFavFix.Text = "Fix";
            this.buttonXInvalidFavFix.Click += new System.EventHandler(this.buttonXInvalidFavFix_Click);
            // 
            // buttonXInvalidFavAnalyse
            // 
            this.buttonXInvalidFavAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXInvalidFavAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXInvalidFavAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXInvalidFavAnalyse.Location = new System.Drawing.Point(5, 1);
            this.buttonXInvalidFavAnalyse.Name = "buttonXInvalidFavAnalyse";
            this.buttonXInvalidFavAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXInvalidFavAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXInvalidFavAnalyse.TabIndex = 6;
            this.buttonXInvalidFavAnalyse.Text = "Analyse";
            this.buttonXInvalidFavAnalyse.Click += new System.EventHandler(this.buttonXInvalidFavAnalyse_Click);
            // 
            // labelXInvalidFavAnalyseResult
            // 
            this.labelXInvalidFavAnalyseResult.BackgroundStyle.Class = "";
            this.labelXInvalidFavAnalyseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXInvalidFavAnalyseResult.Location = new System.Drawing.Point(6, 34);
            this.labelXInvalidFavAnalyseResult.Name = "labelXInvalidFavAnalyseResult";
            this.labelXInvalidFavAnalyseResult.Size = new System.Drawing.Size(500, 37);
            this.labelXInvalidFavAnalyseResult.TabIndex = 7;
            this.labelXInvalidFavAnalyseResult.Text = "Result of lost properties";
            this.labelXInvalidFavAnalyseResult.WordWrap = true;
            // 
            // wizardPageChildEqualsParent
            // 
            this.wizardPageChildEqualsParent.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageChildEqualsParent.AntiAlias = false;
            this.wizardPageChildEqualsParent.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageChildEqualsParent.Controls.Add(this.labelXEqualParentChildFixResult);
            this.wizardPageChildEqualsParent.Controls.Add(this.labelXChildEqualParentNoAdminInfo);
            this.wizardPageChildEqualsParent.Controls.Add(this.buttonXEqualParentChildFix);
            this.wizardPageChildEqualsParent.Controls.Add(this.buttonXEqualParentChildAnalyse);
            this.wizardPageChildEqualsParent.Controls.Add(this.labelXEqualParentChildAnalyseResult);
            this.wizardPageChildEqualsParent.Location = new System.Drawing.Point(7, 102);
            this.wizardPageChildEqualsParent.Name = "wizardPageChildEqualsParent";
            this.wizardPageChildEqualsParent.PageDescription = "Child equals parent properties";
            this.wizardPageChildEqualsParent.Size = new System.Drawing.Size(543, 193);
            this.wizardPageChildEqualsParent.Style.Class = "";
            this.wizardPageChildEqualsParent.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageChildEqualsParent.StyleMouseDown.Class = "";
            this.wizardPageChildEqualsParent.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageChildEqualsParent.StyleMouseOver.Class = "";
            this.wizardPageChildEqualsParent.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageChildEqualsParent.TabIndex = 0;
            // 
            // labelXEqualParentChildFixResult
            // 
            this.labelXEqualParentChildFixResult.BackgroundStyle.Class = "";
            this.labelXEqualParentChildFixResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXEqualParentChildFixResult.Location = new System.Drawing.Point(6, 137);
            this.labelXEqualParentChildFixResult.Name = "labelXEqualParentChildFixResult";
            this.labelXEqualParentChildFixResult.Size = new System.Drawing.Size(499, 23);
            this.labelXEqualParentChildFixResult.TabIndex = 5;
            this.labelXEqualParentChildFixResult.Text = "Analysing/fixing item ...";
            // 
            // labelXChildEqualParentNoAdminInfo
            // 
            this.labelXChildEqualParentNoAdminInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelXChildEqualParentNoAdminInfo.BackgroundStyle.Class = "";
            this.labelXChildEqualParentNoAdminInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXChildEqualParentNoAdminInfo.ForeColor = System.Drawing.Color.Red;
            this.labelXChildEqualParentNoAdminInfo.Location = new System.Drawing.Point(6, 164);
            this.labelXChildEqualParentNoAdminInfo.Name = "labelXChildEqualParentNoAdminInfo";
            this.labelXChildEqualParentNoAdminInfo.Size = new System.Drawing.Size(532, 33);
            this.labelXChildEqualParentNoAdminInfo.TabIndex = 4;
            this.labelXChildEqualParentNoAdminInfo.Text = "You can only delete personal items";
            this.labelXChildEqualParentNoAdminInfo.Visible = false;
            this.labelXChildEqualParentNoAdminInfo.WordWrap = true;
            // 
            // buttonXEqualParentChildFix
            // 
            this.buttonXEqualParentChildFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXEqualParentChildFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXEqualParentChildFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXEqualParentChildFix.Enabled = false;
            this.buttonXEqualParentChildFix.Location = new System.Drawing.Point(5, 101);
            this.buttonXEqualParentChildFix.Name = "buttonXEqualParentChildFix";
            this.buttonXEqualParentChildFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXEqualParentChildFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXEqualParentChildFix.TabIndex = 2;
            this.buttonXEqualParentChildFix.Text = "Fix";
            this.buttonXEqualParentChildFix.Click += new System.EventHandler(this.buttonXEqualParentChildFix_Click);
            // 
            // buttonXEqualParentChildAnalyse
            // 
            this.buttonXEqualParentChildAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXEqualParentChildAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXEqualParentChildAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXEqualParentChildAnalyse.Location = new System.Drawing.Point(5, 7);
            this.buttonXEqualParentChildAnalyse.Name = "buttonXEqualParentChildAnalyse";
            this.buttonXEqualParentChildAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXEqualParentChildAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXEqualParentChildAnalyse.TabIndex = 0;
            this.buttonXEqualParentChildAnalyse.Text = "Analyse";
            this.buttonXEqualParentChildAnalyse.Click += new System.EventHandler(this.buttonXEqualParentChildAnalyse_Click);
            // 
            // labelXEqualParentChildAnalyseResult
            // 
            this.labelXEqualParentChildAnalyseResult.BackgroundStyle.Class = "";
            this.labelXEqualParentChildAnalyseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXEqualParentChildAnalyseResult.Location = new System.Drawing.Point(6, 40);
            this.labelXEqualParentChildAnalyseResult.Name = "labelXEqualParentChildAnalyseResult";
            this.labelXEqualParentChildAnalyseResult.Size = new System.Drawing.Size(500, 52);
            this.labelXEqualParentChildAnalyseResult.TabIndex = 1;
            this.labelXEqualParentChildAnalyseResult.Text = "Result of equal pareant child properties";
            this.labelXEqualParentChildAnalyseResult.WordWrap = true;
            // 
            // wizardPageMergeProperties
            // 
            this.wizardPageMergeProperties.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.wizardPageMergeProperties.AntiAlias = false;
            this.wizardPageMergeProperties.BackColor = System.Drawing.Color.Transparent;
            this.wizardPageMergeProperties.Controls.Add(this.labelXMergePropertiesFixResult);
            this.wizardPageMergeProperties.Controls.Add(this.labelXMergePropertiesNoAdminInfo);
            this.wizardPageMergeProperties.Controls.Add(this.buttonXMergePropertiesFix);
            this.wizardPageMergeProperties.Controls.Add(this.buttonXMergePropertiesAnalyse);
            this.wizardPageMergeProperties.Controls.Add(this.labelXMergePropertiesAnalyseResult);
            this.wizardPageMergeProperties.Location = new System.Drawing.Point(7, 102);
            this.wizardPageMergeProperties.Name = "wizardPageMergeProperties";
            this.wizardPageMergeProperties.PageDescription = "Merge same properties to parent";
            this.wizardPageMergeProperties.Size = new System.Drawing.Size(543, 193);
            this.wizardPageMergeProperties.Style.Class = "";
            this.wizardPageMergeProperties.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageMergeProperties.StyleMouseDown.Class = "";
            this.wizardPageMergeProperties.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageMergeProperties.StyleMouseOver.Class = "";
            this.wizardPageMergeProperties.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.wizardPageMergeProperties.TabIndex = 11;
            // 
            // labelXMergePropertiesFixResult
            // 
            this.labelXMergePropertiesFixResult.BackgroundStyle.Class = "";
            this.labelXMergePropertiesFixResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXMergePropertiesFixResult.Location = new System.Drawing.Point(6, 137);
            this.labelXMergePropertiesFixResult.Name = "labelXMergePropertiesFixResult";
            this.labelXMergePropertiesFixResult.Size = new System.Drawing.Size(499, 23);
            this.labelXMergePropertiesFixResult.TabIndex = 5;
            this.labelXMergePropertiesFixResult.Text = "Analysing/fixing item ...";
            // 
            // labelXMergePropertiesNoAdminInfo
            // 
            this.labelXMergePropertiesNoAdminInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelXMergePropertiesNoAdminInfo.BackgroundStyle.Class = "";
            this.labelXMergePropertiesNoAdminInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXMergePropertiesNoAdminInfo.ForeColor = System.Drawing.Color.Red;
            this.labelXMergePropertiesNoAdminInfo.Location = new System.Drawing.Point(6, 164);
            this.labelXMergePropertiesNoAdminInfo.Name = "labelXMergePropertiesNoAdminInfo";
            this.labelXMergePropertiesNoAdminInfo.Size = new System.Drawing.Size(532, 33);
            this.labelXMergePropertiesNoAdminInfo.TabIndex = 8;
            this.labelXMergePropertiesNoAdminInfo.Text = "You can only delete personal items";
            this.labelXMergePropertiesNoAdminInfo.Visible = false;
            this.labelXMergePropertiesNoAdminInfo.WordWrap = true;
            // 
            // buttonXMergePropertiesFix
            // 
            this.buttonXMergePropertiesFix.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXMergePropertiesFix.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXMergePropertiesFix.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXMergePropertiesFix.Enabled = false;
            this.buttonXMergePropertiesFix.Location = new System.Drawing.Point(5, 101);
            this.buttonXMergePropertiesFix.Name = "buttonXMergePropertiesFix";
            this.buttonXMergePropertiesFix.Size = new System.Drawing.Size(100, 23);
            this.buttonXMergePropertiesFix.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXMergePropertiesFix.TabIndex = 7;
            this.buttonXMergePropertiesFix.Text = "Fix";
            this.buttonXMergePropertiesFix.Click += new System.EventHandler(this.buttonXMergePropertiesFix_Click);
            // 
            // buttonXMergePropertiesAnalyse
            // 
            this.buttonXMergePropertiesAnalyse.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXMergePropertiesAnalyse.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXMergePropertiesAnalyse.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXMergePropertiesAnalyse.Location = new System.Drawing.Point(5, 7);
            this.buttonXMergePropertiesAnalyse.Name = "buttonXMergePropertiesAnalyse";
            this.buttonXMergePropertiesAnalyse.Size = new System.Drawing.Size(100, 23);
            this.buttonXMergePropertiesAnalyse.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXMergePropertiesAnalyse.TabIndex = 5;
            this.buttonXMergePropertiesAnalyse.Text = "Analyse";
            this.buttonXMergePropertiesAnalyse.Click += new System.EventHandler(this.buttonXMergePropertiesAnalyse_Click);
            // 
            // labelXMergePropertiesAnalyseResult
            // 
            this.labelXMergePropertiesAnalyseResult.BackgroundStyle.Class = "";
            this.labelXMergePropertiesAnalyseResult.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelXMergePropertiesAnalyseResult.Location = new System.Drawing.Point(6, 40);
            this.labelXMergePropertiesAnalyseResult.Name = "labelXMergePropertiesAnalyseResult";
            this.labelXMergePropertiesAnalyseResult.Size = new System.Drawing.Size(500, 52);
            this.labelXMergePropertiesAnalyseResult.TabIndex = 6;
            this.labelXMergePropertiesAnalyseResult.Text = "Result of merge properties";
            this.labelXMergePropertiesAnalyseResult.WordWrap = true;
            // 
            // backgroundWorkers
            // 
            this.backgroundWorkerLostItemsAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerLostItemsAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerLostPropertiesAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerLostPropertiesAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerEqualParentChildAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerEqualParentChildAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerMergePropertiesAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerMergePropertiesAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerLostItemsFix.WorkerReportsProgress = true;
            this.backgroundWorkerLostItemsFix.WorkerSupportsCancellation = true;
            this.backgroundWorkerLostPropertiesFix.WorkerReportsProgress = true;
            this.backgroundWorkerLostPropertiesFix.WorkerSupportsCancellation = true;
            this.backgroundWorkerEqualParentChildFix.WorkerReportsProgress = true;
            this.backgroundWorkerEqualParentChildFix.WorkerSupportsCancellation = true;
            this.backgroundWorkerMergePropertiesFix.WorkerReportsProgress = true;
            this.backgroundWorkerMergePropertiesFix.WorkerSupportsCancellation = true;
            this.backgroundWorkerInvalidFavAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerInvalidFavAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerInvalidFavFix.WorkerReportsProgress = true;
            this.backgroundWorkerInvalidFavFix.WorkerSupportsCancellation = true;
            this.backgroundWorkerRecursiveAnalyse.WorkerReportsProgress = true;
            this.backgroundWorkerRecursiveAnalyse.WorkerSupportsCancellation = true;
            this.backgroundWorkerRecursiveFix.WorkerReportsProgress = true;
            this.backgroundWorkerRecursiveFix.WorkerSupportsCancellation = true;
            // 
            // buttonXShowListLostItems
            // 
            this.buttonXShowListLostItems.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.buttonXShowListLostItems.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonXShowListLostItems.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.buttonXShowListLostItems.Enabled = false;
            this.buttonXShowListLostItems.Location = new System.Drawing.Point(123, 86);
            this.buttonXShowListLostItems.Name = "buttonXShowListLostItems";
            this.buttonXShowListLostItems.Size = new System.Drawing.Size(100, 23);
            this.buttonXShowListLostItems.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.buttonXShowListLostItems.TabIndex = 14;
            this.buttonXShowListLostItems.Text = "Show List";
            this.buttonXShowListLostItems.Click += new System.EventHandler(this.buttonXShowListLostItems_Click);
            // 
            // OptimizerWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(557, 353);
            this.Controls.Add(this.wizard1);
            this.DoubleBuffered = true;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OptimizerWizard";
            this.ShowInTaskbar = false;
            this.Text = "OptimizerWizard";
            this.wizard1.ResumeLayout(false);
            this.wizardPageInfo.ResumeLayout(false);
            this.wizardPageRecursive.ResumeLayout(false);
            this.wizardPageLostItems.ResumeLayout(false);
            this.wizardPageLostProperties.ResumeLayout(false);
            this.wizardPageInvalidFavorites.ResumeLayout(false);
            this.wizardPageChildEqualsParent.ResumeLayout(false);
            this.wizardPageMergeProperties.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.Wizard wizard1;
        private DevComponents.DotNetBar.WizardPage wizardPageLostItems;
        private DevComponents.DotNetBar.WizardPage wizardPageLostProperties;
        private DevComponents.DotNetBar.WizardPage wizardPageChildEqualsParent;
        private DevComponents.DotNetBar.ButtonX buttonXLostItemsFix;
        private DevComponents.DotNetBar.ButtonX buttonXLostItemsAnalyse;
        private DevComponents.DotNetBar.LabelX labelXLostItemsAnalyseResult;
        private DevComponents.DotNetBar.ButtonX buttonXLostPropertiesFix;
        private DevComponents.DotNetBar.ButtonX buttonXLostPropertiesAnalyse;
        private DevComponents.DotNetBar.LabelX labelXLostPropertiesAnalyseResult;
        private DevComponents.DotNetBar.ButtonX buttonXEqualParentChildFix;
        private DevComponents.DotNetBar.ButtonX buttonXEqualParentChildAnalyse;
        private DevComponents.DotNetBar.LabelX labelXEqualParentChildAnalyseResult;
        private System.ComponentModel.BackgroundWorker backgroundWorkerLostItemsAnalyse;
        private System.ComponentModel.BackgroundWorker backgroundWorkerLostPropertiesAnalyse;
        private System.ComponentModel.BackgroundWorker backgroundWorkerEqualParentChildAnalyse;
        private DevComponents.DotNetBar.WizardPage wizardPageInfo;
        private DevComponents.DotNetBar.LabelX labelXWelcomeInfo;
        private DevComponents.DotNetBar.LabelX labelXWelcomeTitle;
        private DevComponents.DotNetBar.LabelX labelXLostItemsNoAdminInfo;
        private DevComponents.DotNetBar.LabelX labelXLostPropertiesNoAdminInfo;
        private DevComponents.DotNetBar.LabelX labelXChildEqualParentNoAdminInfo;
        private DevComponents.DotNetBar.WizardPage wizardPageMergeProperties;
        private DevComponents.DotNetBar.LabelX labelXMergePropertiesNoAdminInfo;
        private DevComponents.DotNetBar.ButtonX buttonXMergePropertiesFix;
        private DevComponents.DotNetBar.ButtonX buttonXMergePropertiesAnalyse;
        private DevComponents.DotNetBar.LabelX labelXMergePropertiesAnalyseResult;
        private System.ComponentModel.BackgroundWorker backgroundWorkerMergePropertiesAnalyse;
        private DevComponents.DotNetBar.LabelX labelXLostItemsFixResult;
        private DevComponents.DotNetBar.LabelX labelXLostPropertiesFixResult;
        private DevComponents.DotNetBar.LabelX labelXEqualParentChildFixResult;
        private DevComponents.DotNetBar.LabelX labelXMergePropertiesFixResult;
        private System.ComponentModel.BackgroundWorker backgroundWorkerLostItemsFix;
        private System.ComponentModel.BackgroundWorker backgroundWorkerLostPropertiesFix;
        private System.ComponentModel.BackgroundWorker backgroundWorkerEqualParentChildFix;
        private System.ComponentModel.BackgroundWorker backgroundWorkerMergePropertiesFix;
        private DevComponents.DotNetBar.WizardPage wizardPageInvalidFavorites;
        private DevComponents.DotNetBar.LabelX labelXInvalidFavFixResult;
        private DevComponents.DotNetBar.LabelX labelXInvalidFavNoAdminInfo;
        private DevComponents.DotNetBar.ButtonX buttonXInvalidFavFix;
        private DevComponents.DotNetBar.ButtonX buttonXInvalidFavAnalyse;
        private DevComponents.DotNetBar.LabelX labelXInvalidFavAnalyseResult;
        private System.ComponentModel.BackgroundWorker backgroundWorkerInvalidFavAnalyse;
        private System.ComponentModel.BackgroundWorker backgroundWorkerInvalidFavFix;
        private DevComponents.DotNetBar.WizardPage wizardPageRecursive;
        private DevComponents.DotNetBar.LabelX labelXRecursiveAnalyseFix;
        private DevComponents.DotNetBar.ButtonX buttonXRecursiveFix;
        private DevComponents.DotNetBar.ButtonX buttonXRecursiveAnalyse;
        private DevComponents.DotNetBar.LabelX labelXRecursiveAnaylseResult;
        private System.ComponentModel.BackgroundWorker backgroundWorkerRecursiveAnalyse;
        private System.ComponentModel.BackgroundWorker backgroundWorkerRecursiveFix;
        private DevComponents.DotNetBar.ButtonX buttonXShowListRecursive;
        private DevComponents.DotNetBar.ButtonX buttonXShowListLostItems;
    }
}
