// Stand-in for DevComponents DotNetBar: Wizard and WizardPage, stepping through pages with Back/Next/Finish/Cancel.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public enum eWizardStyle { Office2007 }
    public enum eWizardTitleImageAlignment { Left }
    public enum eWizardButtonState { True, False }

    public class WizardPage : Panel
    {
        eWizardButtonState m_Back, m_Next, m_Finish, m_Cancel;
        string m_Description;

        public string PageDescription { get => m_Description; set { m_Description = value; Changed(); } }
        public eWizardButtonState BackButtonEnabled { get => m_Back; set { m_Back = value; Changed(); } }
        public eWizardButtonState NextButtonEnabled { get => m_Next; set { m_Next = value; Changed(); } }
        public eWizardButtonState FinishButtonEnabled { get => m_Finish; set { m_Finish = value; Changed(); } }
        public eWizardButtonState CancelButtonEnabled { get => m_Cancel; set { m_Cancel = value; Changed(); } }
        /// <summary>False for a welcome or last page, which shows without the header.</summary>
        public bool InteriorPage { get; set; } = true;
        /// <summary>
        /// AntiAlias, ColorSchemeStyle and the three element styles are only stored and never drawn
        /// in this stub, unlike DotNetBar, which paints the page with them.
        /// </summary>
        public bool AntiAlias { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();

        void Changed() => (Parent as Wizard)?.UpdateButtons();
    }

    public class WizardPageCollection
    {
        readonly List<WizardPage> m_List = new List<WizardPage>();
        readonly Wizard m_Wizard;
        internal WizardPageCollection(Wizard wizard) { m_Wizard = wizard; }

        internal int Count => m_List.Count;
        internal WizardPage this[int index] => m_List[index];
        internal int IndexOf(WizardPage page) => m_List.IndexOf(page);
        public void AddRange(WizardPage[] pages) { foreach (WizardPage p in pages) { m_List.Add(p); m_Wizard.PageAdded(p); } }
    }

    /// <summary>Shows one page at a time with a header (page text and description) and Back/Next/Finish/Cancel buttons.</summary>
    public class Wizard : UserControl
    {
        readonly Panel m_Header = new Panel { Dock = DockStyle.Top, Height = 60 };
        readonly Label m_Title = new Label { AutoSize = false, Location = new Point(12, 8), Height = 22, Font = new Font(SystemFonts.DefaultFont, FontStyle.Bold) };
        readonly Label m_Description = new Label { AutoSize = false, Location = new Point(20, 32), Height = 26 };
        readonly Panel m_Footer = new Panel { Dock = DockStyle.Bottom, Height = 46 };
        readonly Button m_Back = new Button(), m_Next = new Button(), m_Finish = new Button(), m_Cancel = new Button();
        int m_SelectedIndex = -1;

        public Wizard()
        {
            WizardPages = new WizardPageCollection(this);
            m_Header.Controls.Add(m_Title);
            m_Header.Controls.Add(m_Description);
            m_Header.Resize += (s, e) => { m_Title.Width = m_Description.Width = Math.Max(m_Header.Width - 30, 10); };
            Button[] buttons = { m_Back, m_Next, m_Finish, m_Cancel };
            foreach (Button b in buttons) { b.Size = new Size(75, 23); m_Footer.Controls.Add(b); }
            m_Footer.Resize += (s, e) => PlaceButtons();
            BackButtonText = "< Back"; NextButtonText = "Next >"; FinishButtonText = "Finish"; CancelButtonText = "Cancel";
            m_Back.Click += (s, e) => NavigateBack();
            m_Next.Click += (s, e) => NavigateNext();
            m_Finish.Click += (s, e) => { CancelEventArgs args = new CancelEventArgs(); FinishButtonClick?.Invoke(this, args); };
            m_Cancel.Click += (s, e) => FindForm()?.Close();
            Controls.Add(m_Footer);
            Controls.Add(m_Header);
        }

        public WizardPageCollection WizardPages { get; }
        public string BackButtonText { get => m_Back.Text; set => m_Back.Text = value; }
        public string NextButtonText { get => m_Next.Text; set => m_Next.Text = value; }
        public string FinishButtonText { get => m_Finish.Text; set => m_Finish.Text = value; }
        public string CancelButtonText { get => m_Cancel.Text; set => m_Cancel.Text = value; }
        public int FinishButtonTabIndex { get => m_Finish.TabIndex; set => m_Finish.TabIndex = value; }
        /// <summary>
        /// Only stored: this stub has no Help button at all, unlike DotNetBar, whose wizard shows
        /// one when this is true.
        /// </summary>
        public bool HelpButtonVisible { get; set; }
        public int HeaderHeight { get => m_Header.Height; set { m_Header.Height = value; PlacePages(); } }
        public Font HeaderCaptionFont { get => m_Title.Font; set => m_Title.Font = value; }
        public int HeaderTitleIndent { get => m_Title.Left; set => m_Title.Left = value; }
        public int HeaderDescriptionIndent { get => m_Description.Left; set => m_Description.Left = value; }
        /// <summary>
        /// HeaderImageAlignment, HeaderImageVisible, ButtonStyle, HeaderStyle and FooterStyle are
        /// only stored here and change nothing on screen, unlike DotNetBar, which lays out and
        /// paints the header and buttons by them; the header here shows no image.
        /// </summary>
        public eWizardTitleImageAlignment HeaderImageAlignment { get; set; }
        public bool HeaderImageVisible { get; set; }
        public eWizardStyle ButtonStyle { get; set; }
        public ElementStyle HeaderStyle { get; } = new ElementStyle();
        public ElementStyle FooterStyle { get; } = new ElementStyle();
        public string LicenseKey { get; set; }

        public event CancelEventHandler FinishButtonClick;

        WizardPage SelectedPage => m_SelectedIndex >= 0 ? WizardPages[m_SelectedIndex] : null;

        int SelectedPageIndex
        {
            get => m_SelectedIndex;
            set
            {
                if (value < 0 || value >= WizardPages.Count || value == m_SelectedIndex) return;
                m_SelectedIndex = value;
                for (int i = 0; i < WizardPages.Count; i++) WizardPages[i].Visible = i == value;
                PlacePages();
                UpdateButtons();
            }
        }

        void NavigateNext() => SelectedPageIndex = m_SelectedIndex + 1;
        void NavigateBack() => SelectedPageIndex = m_SelectedIndex - 1;

        internal void PageAdded(WizardPage page)
        {
            page.Visible = false;
            Controls.Add(page);
            page.BringToFront();
            if (m_SelectedIndex < 0) SelectedPageIndex = 0;
            else UpdateButtons();
        }

        /// <summary>Enables the buttons for the page shown: Back unless first, Next unless last, Finish on the last, each unless the page turns it off.</summary>
        internal void UpdateButtons()
        {
            WizardPage page = SelectedPage;
            if (page == null) return;
            bool last = m_SelectedIndex == WizardPages.Count - 1;
            m_Back.Enabled = m_SelectedIndex > 0 && page.BackButtonEnabled != eWizardButtonState.False;
            m_Next.Enabled = !last && page.NextButtonEnabled != eWizardButtonState.False;
            m_Finish.Enabled = last && page.FinishButtonEnabled != eWizardButtonState.False;
            m_Cancel.Enabled = page.CancelButtonEnabled != eWizardButtonState.False;
            m_Title.Text = page.Text;
            m_Description.Text = page.PageDescription;
        }

        void PlacePages()
        {
            WizardPage page = SelectedPage;
            if (page == null) return;
            m_Header.Visible = page.InteriorPage;
            int top = page.InteriorPage ? m_Header.Height : 0;
            page.Bounds = new Rectangle(0, top, ClientSize.Width, Math.Max(ClientSize.Height - top - m_Footer.Height, 0));
        }

        void PlaceButtons()
        {
            int x = m_Footer.Width - 10;
            foreach (Button b in new[] { m_Cancel, m_Finish, m_Next, m_Back })
            {
                x -= b.Width + 6;
                b.Location = new Point(x, (m_Footer.Height - b.Height) / 2);
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            PlacePages();
        }
    }
}
