using System;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Library.Classes;
using Studio.View.Module.General;
using Studio.Infrastructure;
using Studio.View.Library.Panel;

namespace Studio.View.Panel.Properties
{
	/// <summary>
	/// Installs the properties panel; it follows the data facade's selection.
	/// </summary>
	public class PanelModule : AbstractPanelModule<PanelProperties>
	{
		private const string GeneralViewModuleName = "Studio.View.Module.General.ViewModule";

		private ToolStripMenuItem mShortcutTSMI;

		// the selected element as it was before the grid wrote an edit to it (Mono's
		// PropertyValueChangedEventArgs.OldValue holds the new value)
		private IElement mFormerData;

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
			TypedPanel.PropertyGrid.PropertyValueChanged += SaveAfterTheGridsEvent;
			TypedPanel.PropertyGrid.Enter += KeepFormerData;
			TypedPanel.SelectedObject = DataFacade.SelectedElement;
		}

		protected override void OnUninstall()
		{
			DataFacade.SelectionChanged -= OnSelectionChanged;
			DataFacade.ElementNeedsRefresh -= OnElementNeedsRefresh;
			TypedPanel.PropertyGrid.PropertyValueChanged -= SaveAfterTheGridsEvent;
			TypedPanel.PropertyGrid.Enter -= KeepFormerData;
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
			KeepFormerData(sender, e);
		}

		private void KeepFormerData(object sender, EventArgs e)
		{
			IElementProxy proxy = TypedPanel.SelectedObject as IElementProxy;
			mFormerData = proxy == null || proxy.Data == null ? null : (IElement)proxy.Data.Clone();
		}

		private void OnElementNeedsRefresh(object sender, EventArgs<IElementProxy> e)
		{
			if (e.Content != null && e.Content == TypedPanel.SelectedObject)
			{
				TypedPanel.PropertyGrid.Refresh();
			}
		}

		/// <summary>
		/// Saves the edit once the grid has ended its event: the save reloads the grid (the tree's update
		/// selects the element anew), and Mono's grid, reloaded inside its own PropertyValueChanged, keeps
		/// the next edit in a hidden edit box.
		/// </summary>
		private void SaveAfterTheGridsEvent(object sender, PropertyValueChangedEventArgs e)
		{
			TypedPanel.PropertyGrid.BeginInvoke(new PropertyValueChangedEventHandler(OnPropertyValueChanged), sender, e);
		}

		/// <summary>
		/// Saves an edited property: a new name or description goes through the general module's
		/// UpdateNode (its checks, the folder rename), as the explorer's in-place rename does; any
		/// other property is written to the system with the element's former state, kept when the
		/// element is selected, when the grid takes the focus and after each edit.
		/// </summary>
		private void OnPropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
		{
			IElementProxy proxy = TypedPanel.SelectedObject as IElementProxy;
			PropertyDescriptor property = e.ChangedItem.PropertyDescriptor;
			if (proxy == null || proxy.Data == null || property == null)
			{
				return;
			}
			object value = property.GetValue(proxy);
			ViewModule general = ViewModulesCollection.Instance.Contains(GeneralViewModuleName) ? ViewModulesCollection.Instance[GeneralViewModuleName] as ViewModule : null;
			if ((property.Name == "Name" || property.Name == "Description") && general != null)
			{
				proxy.Data.Name = mFormerData.Name;
				proxy.Data.Description = mFormerData.Description;
				general.UpdateNode(proxy, property.Name == "Name" ? (string)value : proxy.Data.Name,
					property.Name == "Description" ? (string)value : proxy.Data.Description);
			}
			else
			{
				DataFacade.MainContainer.Update(mFormerData, proxy.Data);
			}
			KeepFormerData(sender, e);
			TypedPanel.PropertyGrid.Refresh();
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
