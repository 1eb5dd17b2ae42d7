using System.Windows.Forms;
using Melrovex.Globalization;
using WinFormsUI.Docking;

namespace Studio.View.Panel.Properties
{
	/// <summary>
	/// The properties panel: a PropertyGrid showing the selected element's proxy.
	/// </summary>
	public class PanelProperties : DockContent
	{
		private PropertyGrid mPropertyGrid;

		public PanelProperties()
		{
			mPropertyGrid = new PropertyGrid();
			mPropertyGrid.Dock = DockStyle.Fill;
			mPropertyGrid.Name = "mPropertyGrid";
			mPropertyGrid.ToolbarVisible = false;
			Controls.Add(mPropertyGrid);
			Name = "PanelProperties";
			Text = LanguageResources.GetString("Properties");
		}

		public PropertyGrid PropertyGrid
		{
			get { return mPropertyGrid; }
		}

		public object SelectedObject
		{
			get { return mPropertyGrid.SelectedObject; }
			set { mPropertyGrid.SelectedObject = value; }
		}
	}
}
