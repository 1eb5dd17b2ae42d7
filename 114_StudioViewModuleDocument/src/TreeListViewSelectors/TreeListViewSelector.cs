/*
 * Turns the tree's selected nodes, or all of its nodes, into setting-element arrays or
 * SettingsCopyCollection objects. Each node's Tag is a SettingsDocumentBaseItem whose own Tag
 * holds the underlying setting element, and items are told apart from groups by type. Copy
 * collections record the file name and, when the file's data sits in a DataFileFolder, the device
 * type and model. User notes of selected items, including items nested inside selected groups, can
 * be gathered as text alongside the elements.
 */
using System;
using System.Collections.Generic;
using System.Text;

using Studio.Data.Driver.File;
using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.View.Module.Document.SettingsDocumentCollections;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Document.TreeListViewSelectors
{
	/// <summary>
	/// This class is used for selection elements from TreeListViewAdv structure.
	/// </summary>
	public class TreeListViewSelector
	{
		#region Fields

		private TreeListView mListViewAdv;

		#endregion //Fields

		#region Constructors

		public TreeListViewSelector(TreeListView treeListViewControl)
		{
			mListViewAdv = treeListViewControl;
		}

		#endregion //Constructors

		#region Methods

		/// <summary>
		/// Returns all selected on the TreeListViewAdv elements.
		/// </summary>
		/// <returns>Returns all selected on the TreeListViewAdv elements.</returns>
		public ASettingElement[] GetSelectedElements()
		{
			List<ASettingElement> listItems = new List<ASettingElement>();
			List<ASettingElement> listGroups = new List<ASettingElement>();

			foreach (TreeNodeAdv node in mListViewAdv.SelectedNodes)
			{
				ASettingElement element = null;
				SettingsDocumentItem item = node.Tag as SettingsDocumentItem;
				if (item != null)
				{
					// A node whose item Tag is not an ASettingElement is skipped silently.
					element = item.Tag as ASettingElement;
					if (element != null) listItems.Add(element);
				}
				SettingsDocumentGroupItem group = node.Tag as SettingsDocumentGroupItem;
				if (group != null)
				{
					element = group.Tag as ASettingElement;
					if (element != null) listGroups.Add(element);
				}
			}
			// Items win over groups. For example, selecting two groups and one item returns only
			// that item's element; groups are returned only when no selected item resolves to an
			// element.
			if (listItems.Count > 0)
			{
				return listItems.ToArray();
			}
			else
			{
				return listGroups.ToArray();
			}
		}

		/// <summary>
		/// Walks a group depth-first and appends one entry for each item that has a non-empty user
		/// note. Groups contribute only through their children, and a null element adds nothing.
		/// </summary>
		public static void UserNotesToString(SettingsDocumentBaseItem element, StringBuilder builder)
		{
			if (element == null) return;
			SettingsDocumentGroupItem group = element as SettingsDocumentGroupItem;
			if (group != null)
			{
				for (int i = 0; i < group.Childrens.Count; i++)
				{
					UserNotesToString(group.Childrens[i], builder);
				}
			}
			else if (element is SettingsDocumentItem)
			{
				if (element.UserNote.Length > 0)
				{
					// Each entry is the address, IDENTIFIEREND, the note and SETTINGEND, so
					// entries are concatenated with no further separator.
					builder.Append(element.Address + ASettingsDescriptionParser.IDENTIFIEREND + element.UserNote + ASettingsDescriptionParser.SETTINGEND);
				}
			}
		}

		/// <summary>
		/// Returns all selected on the TreeListViewAdv elements.
		/// </summary>
		/// <returns>Returns all selected on the TreeListViewAdv elements.</returns>
		public (ASettingElement[], string) GetAllSelectedElements()
		{
			// Unlike GetSelectedElements, items and groups share one list in selection order. An
			// item selected both directly and through its selected group contributes its note
			// twice.
			List<ASettingElement> listItems = new List<ASettingElement>();
			StringBuilder builderUserNote = new StringBuilder();

			foreach (TreeNodeAdv node in mListViewAdv.SelectedNodes)
			{
				ASettingElement element = null;
				SettingsDocumentItem item = node.Tag as SettingsDocumentItem;
				if (item != null)
				{
					element = item.Tag as ASettingElement;
					if (element != null) { listItems.Add(element); UserNotesToString(item, builderUserNote); }
				}
				SettingsDocumentGroupItem group = node.Tag as SettingsDocumentGroupItem;
				if (group != null)
				{
					element = group.Tag as ASettingElement;
					if (element != null) { listItems.Add(element); UserNotesToString(group, builderUserNote); }
				}
			}
			return (listItems.ToArray(), builderUserNote.ToString());
		}

		/// <summary>
		/// Returns data of all selected on the TreeListViewAdv settings.
		/// </summary>
		public object GetSelectedData(IFileProxy fileProxy, bool sortByViewOrder = false)
		{
			SettingsCopyCollection list = new SettingsCopyCollection();
			list.FileName = fileProxy.Name;
			// The folder's parent is taken as a DataDevicePort, and the nearest DataDevice above
			// it supplies the type and model. Otherwise both stay unset.
			if (fileProxy.Data.Parent is DataFileFolder folder)
			{
				var device = (folder.Parent as DataDevicePort).GetFirstParentByType<DataDevice>();

				list.DeviceType = device.Type;
				list.DeviceModel = device.Model;
			}

			// By default nodes are added in selection order. With sortByViewOrder the whole tree
			// is walked in AllNodes order and a node is kept if selected, which costs one Contains
			// lookup per node.
			if (!sortByViewOrder)
			{
				foreach (TreeNodeAdv node in mListViewAdv.SelectedNodes)
				{
					AddItemToList(node, list);
				}
			}
			else
			{
				foreach (var node in mListViewAdv.AllNodes)
				{
					if(mListViewAdv.SelectedNodes.Contains(node))
					{
						AddItemToList(node, list);
					}
				}
			}
			return list;
		}

		/// <summary>
		/// Builds the node's tree path and adds a copy entry only when the item's Tag is an
		/// ISettingElement; nodes without a SettingsDocumentBaseItem tag are ignored.
		/// </summary>
		private void AddItemToList(TreeNodeAdv node, SettingsCopyCollection list)
		{
			var item = node.Tag as SettingsDocumentBaseItem;
			if (item == null) return;

			var path = mListViewAdv.GetPath(node);

			String treePath = String.Empty;
			// Prefixes every name in FullPath with a backslash after trimming it, so names "Group
			// " and "Speed" give \Group\Speed.
			foreach (SettingsDocumentBaseItem nodeInPath in path.FullPath)
			{
				treePath += "\\" + nodeInPath.Name.Trim();
			}

			if (item.Tag is Studio.Data.Driver.ISettingElement)
				list.Add(new SettingsCopyValue((Studio.Data.Driver.ISettingElement)item.Tag, treePath));
		}

		/// <summary>
		/// Returns data of all settings in data structure.
		/// </summary>
		public SettingsCopyCollection GetAllData(IFileProxy fileProxy)
		{
			// Works like GetSelectedData, but covers every node in AllNodes order and builds each
			// path inline instead of calling AddItemToList.
			SettingsCopyCollection list = new SettingsCopyCollection();
			list.FileName = fileProxy.Name;
			if (fileProxy.Data.Parent is DataFileFolder folder)
			{
				var device = (folder.Parent as DataDevicePort).GetFirstParentByType<DataDevice>();
                list.DeviceType = device.Type;
                list.DeviceModel = device.Model;
            }
			foreach (TreeNodeAdv node in mListViewAdv.AllNodes)
			{
				SettingsDocumentBaseItem item = node.Tag as SettingsDocumentBaseItem;
				if (item != null)
				{
					TreePath path = mListViewAdv.GetPath(node);

					String treePath = String.Empty;
					foreach (SettingsDocumentBaseItem nodeInPath in path.FullPath)
					{
						treePath += "\\" + nodeInPath.Name.Trim();
					}

					// Items whose Tag is not an ISettingElement still have their path built but
					// add nothing to the list.
					if (item.Tag is Studio.Data.Driver.ISettingElement)
						list.Add(new SettingsCopyValue((Studio.Data.Driver.ISettingElement)item.Tag, treePath));
				}
			}
			return list;
		}
		#endregion //Methods
	}
}
