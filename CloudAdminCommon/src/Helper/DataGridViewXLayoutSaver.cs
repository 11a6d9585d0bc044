using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using DevComponents.DotNetBar.Controls;

namespace CloudAdminCommon.Helper
{
    /// <summary>One column of a saved grid layout.</summary>
    public class GridColumnLayout
    {
        public string Name;
        public int DisplayIndex;
        public int Width;
        public bool Visible;
    }

    /// <summary>
    /// Keeps the user's column order, widths and visibility of a grid under a name, in the user's
    /// application data folder, so that rebinding the grid and the next start keep them.
    /// </summary>
    public class DataGridViewXLayoutSaver
    {
        private readonly string m_Name;
        private readonly DataGridViewX m_Grid;

        public DataGridViewXLayoutSaver(string name, DataGridViewX grid)
        {
            m_Name = name;
            m_Grid = grid;
        }

        public static string LayoutFolder { get; set; } = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CloudAdmin", "GridLayouts");

        private string LayoutFile
        {
            get { return Path.Combine(LayoutFolder, m_Name + ".xml"); }
        }

        /// <summary>Saves the grid's current layout; a grid without columns keeps the saved one.</summary>
        public void GetAndSaveLayout()
        {
            if (m_Grid.Columns.Count == 0)
                return;
            List<GridColumnLayout> layout = new List<GridColumnLayout>();
            foreach (DataGridViewColumn column in m_Grid.Columns)
                layout.Add(new GridColumnLayout { Name = column.Name, DisplayIndex = column.DisplayIndex, Width = column.Width, Visible = column.Visible });
            try
            {
                Directory.CreateDirectory(LayoutFolder);
                using (StreamWriter writer = new StreamWriter(LayoutFile, false))
                    new XmlSerializer(typeof(List<GridColumnLayout>)).Serialize(writer, layout);
            }
            catch (Exception)
            {
                // a layout that cannot be written is only lost
            }
        }

        /// <summary>Applies the saved layout to the columns of the same name.</summary>
        public void SetGridLayout()
        {
            if (!File.Exists(LayoutFile))
                return;
            List<GridColumnLayout> layout;
            try
            {
                using (StreamReader reader = new StreamReader(LayoutFile))
                    layout = (List<GridColumnLayout>)new XmlSerializer(typeof(List<GridColumnLayout>)).Deserialize(reader);
            }
            catch (Exception)
            {
                return;
            }
            layout.Sort((a, b) => a.DisplayIndex.CompareTo(b.DisplayIndex));
            foreach (GridColumnLayout saved in layout)
            {
                DataGridViewColumn column = m_Grid.Columns[saved.Name];
                if (column == null)
                    continue;
                if (saved.DisplayIndex < m_Grid.Columns.Count)
                    column.DisplayIndex = saved.DisplayIndex;
                if (column.AutoSizeMode != DataGridViewAutoSizeColumnMode.Fill)
                    column.Width = saved.Width;
                column.Visible = saved.Visible;
            }
        }
    }
}
