/*
 * Edits an RDPExperienceProperties object through a colour-depth combo and a column of check
 * boxes. Setting Properties stores a clone of the given object, or a new default one for anything
 * else, in m_Properties and pushes its values into the controls. Reading Properties copies the
 * controls back into that same field and returns it. This page registers no focus or change
 * handlers, so edits reach m_Properties only when the getter runs. The constructor creates the
 * controls before filling the combo, so its items exist before any value is selected.
 */
using System.Windows.Forms;
using CloudAdminAPI.Interfaces;
using CommonUIHelper.KeyValue;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using PlugInRDP.DataObjects;
using PlugInRDP.Properties;

namespace PlugInRDP.Controls
{
    /// <summary>Page of the remote session experience: colour depth, smart sizing and the display features allowed.</summary>
    public class ExperiencePropertiesControl : UserControl, IPropertiesControl
    {
        /// <summary>
        /// Null until the setter or the getter assigns it. GetProperties writes into this field,
        /// and the setter replaces it with the result of Clone.
        /// </summary>
        private RDPExperienceProperties m_Properties;
        private LabelX labelXAppearance;
        private LabelX labelXAllow;
        private Label labelColorDepth;
        private ComboBoxEx comboBoxExColorDepth;
        private CheckBox checkBoxSmartSizing;
        private CheckBox checkBoxDesktopBackground;
        private CheckBox checkBoxShowContentsDrag;
        private CheckBox checkBoxVisualStyles;
        private CheckBox checkBoxFontSmoothing;
        private CheckBox checkBoxDesktopComposition;
        private CheckBox checkBoxBitmapCaching;
        private CheckBox checkBoxDirectX;
        private CheckBox checkBoxAutoDetectNetwork;

        /// <summary>
        /// The order matters: LocalizeControls dereferences the fields that InitializeComponent
        /// assigns, so calling it first would throw a NullReferenceException.
        /// </summary>
        public ExperiencePropertiesControl()
        {
            InitializeComponent();
            LocalizeControls();
        }

        /// <summary>
        /// Rows appear in the order they are added: a caption, the colour-depth row, smart sizing,
        /// a second caption, then eight feature check boxes. Check-box rows pass null as the last
        /// argument because they have no second control.
        /// </summary>
        private void InitializeComponent()
        {
            TableLayoutPanel table = PropertyPageLayout.CreateTable(this);
            labelXAppearance = PropertyPageLayout.AddCaption(table);
            labelColorDepth = new Label();
            comboBoxExColorDepth = PropertyPageLayout.CreateCombo();
            PropertyPageLayout.AddRow(table, "RdpColorDepth", labelColorDepth, comboBoxExColorDepth);
            PropertyPageLayout.AddRow(table, "RdpSmartSizing", checkBoxSmartSizing = new CheckBox(), null);
            labelXAllow = PropertyPageLayout.AddCaption(table);
            PropertyPageLayout.AddRow(table, "RdpDesktopBackground", checkBoxDesktopBackground = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpContentsWhileDrag", checkBoxShowContentsDrag = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpVisualStyles", checkBoxVisualStyles = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpFontSmoothiing", checkBoxFontSmoothing = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpDesktopComposition", checkBoxDesktopComposition = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpBitmapCaching", checkBoxBitmapCaching = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpDirectX", checkBoxDirectX = new CheckBox(), null);
            PropertyPageLayout.AddRow(table, "RdpAutoDetectNetworkType", checkBoxAutoDetectNetwork = new CheckBox(), null);
            Name = "ExperiencePropertiesControl";
        }

        private void LocalizeControls()
        {
            labelXAppearance.Text = Resources.Properties_Experience_Appearance_Caption;
            labelXAllow.Text = Resources.Properties_Experience_Allow_Caption;
            labelColorDepth.Text = Resources.Properties_Experience_ColorDepth;
            checkBoxSmartSizing.Text = Resources.Properties_Experience_SmartSizing;
            checkBoxDesktopBackground.Text = Resources.Properties_Experience_DesktopBackground;
            checkBoxShowContentsDrag.Text = Resources.Properties_Experience_ShowContentsDrag;
            checkBoxVisualStyles.Text = Resources.Properties_Experience_VisualStyles;
            checkBoxFontSmoothing.Text = Resources.Properties_Experience_FontSmoothing;
            checkBoxDesktopComposition.Text = Resources.Properties_Experience_DesktopComposition;
            checkBoxBitmapCaching.Text = Resources.Properties_Experience_BitmapCaching;
            checkBoxDirectX.Text = Resources.Properties_Experience_DirectX;
            checkBoxAutoDetectNetwork.Text = Resources.Properties_Experience_AutoDetectNetwork;

            // Each key is the depth in bits, which is the value of the stored enum.
            comboBoxExColorDepth.Items.Clear();
            // Items are listed in the order they are added, from lowest to highest depth. Clearing
            // first keeps a repeated call from listing them twice.
            comboBoxExColorDepth.Items.Add(new KeyValueIntString((int)RDPExperienceProperties.RDPColorDepthTypes._8bit, Resources.ColorDepth_8Bit));
            comboBoxExColorDepth.Items.Add(new KeyValueIntString((int)RDPExperienceProperties.RDPColorDepthTypes._15bit, Resources.ColorDepth_15Bit));
            comboBoxExColorDepth.Items.Add(new KeyValueIntString((int)RDPExperienceProperties.RDPColorDepthTypes._16bit, Resources.ColorDepth_16Bit));
            comboBoxExColorDepth.Items.Add(new KeyValueIntString((int)RDPExperienceProperties.RDPColorDepthTypes._24bit, Resources.ColorDepth_24Bit));
            comboBoxExColorDepth.Items.Add(new KeyValueIntString((int)RDPExperienceProperties.RDPColorDepthTypes._32bit, Resources.ColorDepth_32Bit));
        }

        /// <summary>The getter re-reads the controls; the setter works on a clone, or on defaults for anything else.</summary>
        public object Properties
        {
            get
            {
                GetProperties();
                return m_Properties;
            }
            set
            {
                // The is test is false for null, so null gets defaults too, and SetProperties
                // never sees a null m_Properties.
                m_Properties = value is RDPExperienceProperties ? (RDPExperienceProperties)((RDPExperienceProperties)value).Clone() : new RDPExperienceProperties();
                SetProperties();
            }
        }

        /// <summary>
        /// Write-only, so the page cannot report its read-only state; it only applies the flag to
        /// its controls.
        /// </summary>
        public bool ReadOnly
        {
            set { PropertyPageLayout.SetReadOnly(this, value); }
        }

        private void SetProperties()
        {
            // The enum is cast to int so it matches the keys given to the combo items in
            // LocalizeControls.
            KeyValueComboHelper.SetComboIndexKeyString(comboBoxExColorDepth, (int)m_Properties.ColorDepth);
            checkBoxSmartSizing.Checked = m_Properties.SmartSizing;
            checkBoxDesktopBackground.Checked = m_Properties.DesktopBackground;
            checkBoxShowContentsDrag.Checked = m_Properties.ShowContentsWhileDraging;
            checkBoxVisualStyles.Checked = m_Properties.VisualStyles;
            checkBoxFontSmoothing.Checked = m_Properties.FontSmoothing;
            checkBoxDesktopComposition.Checked = m_Properties.DesktopComposition;
            checkBoxBitmapCaching.Checked = m_Properties.BitmapCaching;
            checkBoxDirectX.Checked = m_Properties.DirectX;
            checkBoxAutoDetectNetwork.Checked = m_Properties.DetectConnectionQuality;
        }

        /// <summary>
        /// Runs on every read of Properties. If no setter has run yet, it starts from a new default
        /// object.
        /// </summary>
        private void GetProperties()
        {
            if (m_Properties == null)
            {
                m_Properties = new RDPExperienceProperties();
            }
            // With no combo selection, ColorDepth keeps its previous value (the clone's, or the
            // default's) instead of failing on the cast, as the connection page's unconditional
            // cast would.
            if (comboBoxExColorDepth.SelectedItem != null)
            {
                m_Properties.ColorDepth = (RDPExperienceProperties.RDPColorDepthTypes)((KeyValueIntString)comboBoxExColorDepth.SelectedItem).Key;
            }
            m_Properties.SmartSizing = checkBoxSmartSizing.Checked;
            m_Properties.DesktopBackground = checkBoxDesktopBackground.Checked;
            m_Properties.ShowContentsWhileDraging = checkBoxShowContentsDrag.Checked;
            m_Properties.VisualStyles = checkBoxVisualStyles.Checked;
            m_Properties.FontSmoothing = checkBoxFontSmoothing.Checked;
            m_Properties.DesktopComposition = checkBoxDesktopComposition.Checked;
            m_Properties.BitmapCaching = checkBoxBitmapCaching.Checked;
            m_Properties.DirectX = checkBoxDirectX.Checked;
            // Check boxes are always read, so every boolean is overwritten on each call, whatever
            // it held before.
            m_Properties.DetectConnectionQuality = checkBoxAutoDetectNetwork.Checked;
        }
    }
}
