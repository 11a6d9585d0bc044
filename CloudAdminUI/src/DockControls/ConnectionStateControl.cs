/*
 * Hosts the designer-built filter toolbar and read-only grid as a dockable panel, and keeps an
 * icon that callers set for its floating window.
 */
using System.Drawing;
using System.Windows.Forms;
using CloudAdminCommon.Interfaces;

namespace CloudAdminUI.DockControls
{
	public partial class ConnectionStateControl : UserControl, IFloatExtension, IDockControlClose
	{
		public ConnectionStateControl()
		{
			InitializeComponent();
		}

		#region IFloatExtension Member

		private Icon m_Icon;

		/// <summary>
		/// Returns the icon last assigned, or null if none has been set.
		/// </summary>
		public Icon FloatWindowIcon
		{
			get { return m_Icon; }
			set	{ m_Icon = value; }
		}

		#endregion

		#region IDockControlClose Member

		public void DockControlClosing()
		{
			// Nothing to do here
		}

		#endregion

		private void LocalizeControls()
		{

		}
	}
}
