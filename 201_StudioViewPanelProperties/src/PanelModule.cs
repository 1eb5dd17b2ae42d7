using System;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.View.Library.Panel;

namespace Studio.View.Panel.Properties
{
	/// <summary>
	/// Installs the properties panel; it follows the data facade's selection.
	/// </summary>
	public class PanelModule : AbstractPanelModule<PanelProperties>
	{
		private ToolStripMenuItem mShortcutTSMI;

		public PanelModule() : base(new PanelProperties())
		{
		}

		public override string Name
		{
			get { return "PropertiesPanelModule"; }
		}

		protected override void OnInitialize()
		{
			mShortcutTSMI = new ToolStripMenuItem();
			mShortcutTSMI.Name = "mPropertiesTSMI";
			mShortcutTSMI.Text = LanguageResources.GetString("Properties");
		}

		protected override void OnInstall()
		{
			ExtenstionSites.RegisterSite(KnownExtensionSites.PanelProperties, Panel);
			CommandManager.GetCommand(CommandDefinitions.PanelPropertiesShow).InvokerAdd(mShortcutTSMI);
			InstallViewShortcut(mShortcutTSMI);
			DataFacade.SelectionChanged += OnSelectionChanged;
			DataFacade.ElementNeedsRefresh += OnElementNeedsRefresh;
			TypedPanel.SelectedObject = DataFacade.SelectedElement;
		}

		protected override void OnUninstall()
		{
			DataFacade.SelectionChanged -= OnSelectionChanged;
			DataFacade.ElementNeedsRefresh -= OnElementNeedsRefresh;
			ExtenstionSites.UnregisterSite(KnownExtensionSites.PanelProperties);
			UninstallViewShortcut(mShortcutTSMI);
			CommandManager.GetCommand(CommandDefinitions.PanelPropertiesShow).InvokerRemove(mShortcutTSMI);
			TypedPanel.SelectedObject = null;
		}

		protected override void OnLoad()
		{
		}

		private void OnSelectionChanged(object sender, EventArgs<IElementProxy> e)
		{
			TypedPanel.SelectedObject = e.Content;
		}

		private void OnElementNeedsRefresh(object sender, EventArgs<IElementProxy> e)
		{
			if (e.Content != null && e.Content == TypedPanel.SelectedObject)
			{
				TypedPanel.PropertyGrid.Refresh();
			}
		}

		#region Command Handlers

		[CommandHandler(CommandDefinitions.PanelPropertiesShow)]
		public void OnPanelShow(object sender, EventArgs e)
		{
			ShowPanel(Panel);
			ActivatePanel(Panel);
		}

		[CommandHandler("ChangeLanguage")]
		public void ChangeLanguage(object sender, EventArgs args)
		{
			mShortcutTSMI.Text = LanguageResources.GetString("Properties");
			Panel.Text = LanguageResources.GetString("Properties");
		}

		#endregion
	}
}
