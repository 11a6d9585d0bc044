using System.Drawing;

namespace PlugInHttp.Settings
{
    partial class HttpSettingsControl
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
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.checkBoxSupressJavaScript = new System.Windows.Forms.CheckBox();
            this.labelXBrowserControl = new DevComponents.DotNetBar.LabelX();
            this.labelStandardBrowser = new System.Windows.Forms.Label();
            this.comboBoxExBrowser = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.checkBoxEnableHighDPI = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 275F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.checkBoxEnableHighDPI, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.checkBoxSupressJavaScript, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.labelXBrowserControl, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.labelStandardBrowser, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.comboBoxExBrowser, 2, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(667, 382);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // checkBoxSupressJavaScript
            // 
            this.checkBoxSupressJavaScript.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxSupressJavaScript, 2);
            this.checkBoxSupressJavaScript.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxSupressJavaScript.Location = new System.Drawing.Point(28, 65);
            this.checkBoxSupressJavaScript.Name = "checkBoxSupressJavaScript";
            this.checkBoxSupressJavaScript.Size = new System.Drawing.Size(636, 21);
            this.checkBoxSupressJavaScript.TabIndex = 21;
            this.checkBoxSupressJavaScript.Text = "Supress JavaScript (only IE)";
            this.checkBoxSupressJavaScript.UseVisualStyleBackColor = true;
            // 
            // labelXBrowserControl
            // 
            // 
            // 
            // 
            this.labelXBrowserControl.BackgroundStyle.Class = "";
            this.labelXBrowserControl.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.tableLayoutPanel1.SetColumnSpan(this.labelXBrowserControl, 3);
            this.labelXBrowserControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelXBrowserControl.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.labelXBrowserControl.Location = new System.Drawing.Point(3, 3);
            this.labelXBrowserControl.Name = "labelXBrowserControl";
            this.labelXBrowserControl.Size = new System.Drawing.Size(661, 29);
            this.labelXBrowserControl.TabIndex = 0;
            this.labelXBrowserControl.Text = "Browser-Control";
            // 
            // labelStandardBrowser
            // 
            this.labelStandardBrowser.AutoSize = true;
            this.labelStandardBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelStandardBrowser.Location = new System.Drawing.Point(28, 35);
            this.labelStandardBrowser.Name = "labelStandardBrowser";
            this.labelStandardBrowser.Size = new System.Drawing.Size(361, 27);
            this.labelStandardBrowser.TabIndex = 1;
            this.labelStandardBrowser.Text = "Standard-Browser-Control:";
            this.labelStandardBrowser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // comboBoxExBrowser
            // 
            this.comboBoxExBrowser.DisplayMember = "Value";
            this.comboBoxExBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxExBrowser.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.comboBoxExBrowser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxExBrowser.FormattingEnabled = true;
            this.comboBoxExBrowser.ItemHeight = 14;
            this.comboBoxExBrowser.Location = new System.Drawing.Point(395, 38);
            this.comboBoxExBrowser.Name = "comboBoxExBrowser";
            this.comboBoxExBrowser.Size = new System.Drawing.Size(269, 20);
            this.comboBoxExBrowser.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.comboBoxExBrowser.TabIndex = 2;
            this.comboBoxExBrowser.ValueMember = "Key";
            // 
            // checkBoxEnableHighDPI
            // 
            this.checkBoxEnableHighDPI.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.checkBoxEnableHighDPI, 2);
            this.checkBoxEnableHighDPI.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkBoxEnableHighDPI.Location = new System.Drawing.Point(28, 92);
            this.checkBoxEnableHighDPI.Name = "checkBoxEnableHighDPI";
            this.checkBoxEnableHighDPI.Size = new System.Drawing.Size(636, 21);
            this.checkBoxEnableHighDPI.TabIndex = 22;
            this.checkBoxEnableHighDPI.Text = "Enable High DPI for Chromium";
            this.checkBoxEnableHighDPI.UseVisualStyleBackColor = true;
            // 
            // HttpSettingsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "HttpSettingsControl";
            this.Size = new System.Drawing.Size(667, 382);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.LabelX labelXBrowserControl;
        private System.Windows.Forms.Label labelStandardBrowser;
        private DevComponents.DotNetBar.Controls.ComboBoxEx comboBoxExBrowser;
        private System.Windows.Forms.CheckBox checkBoxSupressJavaScript;
        private System.Windows.Forms.CheckBox checkBoxEnableHighDPI;
    }
}
