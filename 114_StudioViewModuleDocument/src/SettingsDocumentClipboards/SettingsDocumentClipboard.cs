/*
 * Checks whether settings held in the application's internal clipboard, stored as a
 * SettingsCopyCollection, can be pasted onto a selection. It pairs clipboard elements with target
 * elements, copies single setting values, and writes selected tree nodes to the system clipboard
 * as indented text. Every public check reads the clipboard afresh through the InternalClipboard
 * property, which injects the service the first time it finds the backing field empty. The
 * CanPaste methods return a ClipboardSelectionMatchStatus, which GetPasteToolTip turns into
 * localized text. The Prepare methods fill source and target lists that pair elements by position,
 * or by column and row. CompareSetting, CompareSettingGroup and IgnoreDeviceTypeAndModel are
 * virtual, so derived classes can loosen or tighten the matching rules.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Infrastructure;
using Studio.View.Module.Document.SettingsDocumentCollections;

namespace Studio.View.Module.Document.SettingsDocumentClipboards
{
    /// <summary>
    /// Represents a class that provides a possibility to copy setting values between the list and grid views.
    /// </summary>
    public class SettingsDocumentClipboard : ISettingsCopier
    {
        /// <summary>
        /// An instance of an object that provides access to the application solution clipboard.
        /// </summary>
        private IInternalClipboard mInternalClipboard;

        /// <summary>
        /// Gets or sets the instance of a class that provides services over the internal clipboard (provided by the application context).
        /// </summary>
        /// <value>An instance of the Studio.Data.Facade.IInternalClipboard which provides access to the clipboard.</value>
        [ServiceInjection(typeof(IInternalClipboard))]
        public IInternalClipboard InternalClipboard
        {
            get
            {
                // The service is injected lazily on first read, using the type named in the
                // ServiceInjection attribute. If injection leaves the field null, every later read
                // tries again, and callers then get null.
                if (mInternalClipboard == null)
                {
                    ServicesManager.InjectService(this);
                }

                return mInternalClipboard;
            }
            set { mInternalClipboard = value; }
        }

        /// <summary>
        /// Prepares list of clipboard elements that can be pasted in selected section
        /// </summary>
        /// <param name="selection">Selected section data</param>
        /// <param name="source">List of elements to be pasted from clipboard</param>
        /// <param name="target">List of elements to paste in</param>
        public void PrepareClipboardDataToPaste(object selection, ref List<ISettingElement> source, ref List<ISettingElement> target)
        {
            // Each early return below leaves the caller's source and target lists exactly as they
            // were passed in. Callers can therefore tell that nothing is pasteable by checking
            // that the lists are unchanged.
            object clipboardData = InternalClipboard.GetData(InternalClipboardDataFormat.Settings);
            if (clipboardData == null)
            {
                return;
            }

            SettingsCopyCollection copyCollection = clipboardData as SettingsCopyCollection;
            if (copyCollection == null)
            {
                return;
            }

            SettingsCopyCollection selectionCollection = selection as SettingsCopyCollection;
            if (selectionCollection == null)
            {
                return;
            }

            // Elements are paired strictly by index, so the selection must hold exactly as many
            // items as the clipboard. For example, three copied cells cannot be prepared against
            // two selected cells.
            if (selectionCollection.Count != copyCollection.Count)
            {
                return;
            }

            for (int i = 0; i < selectionCollection.Count; i++)
            {
                // The clipboard item's kind decides which comparison runs. If the paired selection
                // item is of another kind, the "as" cast yields null and the comparison returns
                // false, so the whole preparation is abandoned.
                if (copyCollection[i].Item is ISetting && !CompareSetting(selectionCollection[i].Item as ISetting, copyCollection[i].Item as ISetting))
                {
                    return;
                }

                if (copyCollection[i].Item is ISettingsCollection && !CompareSettingGroup(selectionCollection[i].Item as ISettingsCollection, copyCollection[i].Item as ISettingsCollection))
                {
                    return;
                }
            }

            // Both lists are assigned only after every pair has passed, so source[i] is always
            // meant to be pasted into target[i].
            source = copyCollection.Select(s => s.Item).ToList();
            target = selectionCollection.Select(s => s.Item).ToList();
        }

        /// <summary>
        /// Prepares list of clipboard elements that can be pasted in selected section with the source element located by the element's addresses.
        /// </summary>
        /// <param name="targetCollection">Selected section data.</param>
        /// <param name="source">List of elements to be pasted from clipboard.</param>
        /// <param name="target">List of elements to paste in.</param>
        public void PrepareClipboardDataToPasteByAddress(List<SettingsDocumentBaseItem> targetCollection, ref List<ISettingElement> source, ref List<ISettingElement> target)
        {
            object clipboardData = InternalClipboard.GetData(InternalClipboardDataFormat.Settings);

            if (clipboardData == null)
            {
                return;
            }

            SettingsCopyCollection copyCollection = clipboardData as SettingsCopyCollection;
            if (copyCollection == null)
            {
                return;
            }

            // Keeps only the top-most copied elements: an element is dropped when any of its
            // ancestors is also in the clipboard collection. The survivors are ordered by
            // GenericId. For example, if a group G and its child setting S were both copied, only
            // G remains.
            source = copyCollection.Where(setting => !SelectionContainsAncestor(setting.Item, copyCollection)).Select(setting => setting.Item).OrderBy(o => o.GenericId).ToList();

            // Appends to the list the caller passed in. Each setting or group in source adds one
            // entry, which may be null when no counterpart is found, so target stays index-aligned
            // with source for those elements.
            foreach (var sourceElement in source)
            {
                var setting = sourceElement as ISetting;
                if (setting != null)
                {
                    // Settings are matched by their grid address (column and row) anywhere in the
                    // target tree, not by identity or id.
                    var targetSetting = FindISettingElementByAddress(setting.Column, setting.Row, targetCollection);
                    target.Add(targetSetting);
                }
                else
                {
                    var settingGroup = sourceElement as ISettingsCollection;
                    if (settingGroup != null)
                    {
                        // Groups have no address, so a target group is found by structural
                        // equality through CompareSettingGroup instead.
                        var targetSettingGroup = FindMatchingSettingsCollection(targetCollection, settingGroup);
                        if (targetSettingGroup != null)
                        {
                            target.Add(targetSettingGroup);
                        }
                        else
                        {
                            target.Add(null);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Finds a matching settings collection in the target collection.
        /// </summary>
        /// <param name="searchedCollection">The collection that is searched for the matching settings collection.</param>
        /// <param name="searchedElement">The settings collection that should be matched.</param>
        /// <returns>The matching settings collection or null if there is no suitable collection in the target collection.</returns>
        private ISettingsCollection FindMatchingSettingsCollection(List<SettingsDocumentBaseItem> searchedCollection, ISettingsCollection searchedElement)
        {
            // Searches depth-first in pre-order: an item is tested before its children, and
            // earlier siblings before later ones. The first structurally matching group wins, even
            // if several groups would match.
            foreach (var item in searchedCollection)
            {
                var setting = item.Tag as ISettingsCollection;
                if (setting != null && CompareSettingGroup(searchedElement, setting))
                {
                    return setting;
                }

                if (item.Childrens.Count > 0)
                {
                    var settingGroup = FindMatchingSettingsCollection(item.Childrens, searchedElement);
                    if (settingGroup != null)
                    {
                        return settingGroup;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Checks if the provided setting element has an ancestor also present in the selection.
        /// </summary>
        /// <param name="element">The setting element in question.</param>
        /// <param name="selection">The selection to search for ancestors.</param>
        /// <returns>True if an ancestor is present in the selection, False otherwise.</returns>
        private bool SelectionContainsAncestor(ISettingElement element, SettingsCopyCollection selection)
        {
            // Walks the Parent chain up to the root and compares each ancestor by reference with
            // the selected items. The element itself is not counted as its own ancestor.
            if (element.Parent != null)
            {
                if (selection.Any(s => s.Item == element.Parent))
                {
                    return true;
                }
                else
                {
                    return SelectionContainsAncestor(element.Parent, selection);
                }
            }

            return false;
        }
        
        /// <summary>
        /// Finds a setting element among the children of the provided setting elements.
        /// </summary>
        /// <param name="id">The id of the setting to search for.</param>
        /// <param name="collection">The collection of setting elements to search among the children.</param>
        /// <returns>The setting with the provided id, if it exists, otherwise null.</returns>
        private ISettingElement FindISettingElementById(int id, List<SettingsDocumentBaseItem> collection)
        {
            // Searches depth-first in pre-order through Childrens and returns the first element
            // whose Tag carries the requested GenericId, or null when none does.
            foreach (var item in collection)
            {
                var setting = item.Tag as ISettingElement;
                if (setting != null && setting.GenericId == id)
                {
                    return setting;
                }

                if (item.Childrens.Count > 0)
                {
                    var settingElement = FindISettingElementById(id, item.Childrens);
                    if (settingElement != null)
                    {
                        return settingElement;
                    }
                }
            }

            return null;
        }

        private ISettingElement FindISettingElementByAddress(int column, int row, List<SettingsDocumentBaseItem> collection)
        {
            foreach (var item in collection)
            {
                // Items whose Tag is not a setting, such as groups, are never returned here, but
                // their children are still searched below.
                var setting = item.Tag as ISettingElement;
                if (setting != null)
                {
                    var isetting = item.Tag as ISetting;

                    // Column and row must both match. The first hit in pre-order is returned, so
                    // duplicate addresses resolve to the earliest item in the tree.
                    if (isetting != null && isetting.Column == column && isetting.Row == row)
                    {
                        return setting;
                    }
                }

                if (item.Childrens.Count > 0)
                {
                    var settingElement = FindISettingElementByAddress(column, row, item.Childrens);
                    if (settingElement != null)
                    {
                        return settingElement;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Gets a number of items in clipboard
        /// </summary>
        /// <returns>Number of items in current</returns>
        public int GetClipboardElementsCount()
        {
            // Returns zero both when the clipboard is empty and when it holds data of another type
            // than SettingsCopyCollection.
            object clipboardData = InternalClipboard.GetData(InternalClipboardDataFormat.Settings);
            if (clipboardData == null)
            {
                return 0;
            }

            SettingsCopyCollection copyCollection = clipboardData as SettingsCopyCollection;
            if (copyCollection == null)
            {
                return 0;
            }

            return copyCollection.Count;
        }

        /// <summary>
        /// Checks if the currently selected section in the document form has the same type as the copied section
        /// </summary>
        /// <param name="selection">selected setting</param>
        /// <returns>True if selection match</returns>
        public bool AreSelectionAndClipboardTypesMatching(object selection)
        {
            SettingsCopyCollection clipboardSection = InternalClipboard.GetData(InternalClipboardDataFormat.Settings) as SettingsCopyCollection;
            if (clipboardSection == null)
            {
                return false;
            }

            SettingsCopyCollection selectionSection = selection as SettingsCopyCollection;
            if (selectionSection == null)
            {
                return false;
            }

            if (selectionSection.Count != clipboardSection.Count)
            {
                return false;
            }

            // Items are compared by index. Types are compared only when both items are settings. A
            // selected group requires a group in the clipboard at the same position, and any other
            // pairing passes.
            for (int i = 0; i < selectionSection.Count; i++)
            {
                ISetting selectionSetting = selectionSection[i].Item as ISetting;
                if (selectionSetting != null)
                {
                    ISetting clipboardSetting = clipboardSection[i].Item as ISetting;
                    if (clipboardSetting != null)
                    {
                        if (selectionSetting.Type != clipboardSetting.Type)
                        {
                            return false;
                        }
                    }
                }
                else if (selectionSection[i].Item is ISettingsCollection)
                {
                    if (!(clipboardSection[i].Item is ISettingsCollection))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Checks if the currently selected section in the document form has compatible device models as the copied section
        /// </summary>
        /// <param name="selection">selected setting</param>
        /// <returns>True if selection match</returns>
        public bool AreSelectionAndClipboardDataModelsMatching(object selection)
        {
            SettingsCopyCollection clipboardSection = InternalClipboard.GetData(InternalClipboardDataFormat.Settings) as SettingsCopyCollection;
            if (clipboardSection == null)
            {
                return false;
            }

            SettingsCopyCollection selectionSection = selection as SettingsCopyCollection;
            if (selectionSection == null)
            {
                return false;
            }

            // The origin comparison is delegated entirely to the clipboard collection, here
            // without the IgnoreDeviceTypeAndModel override that the CanPaste methods honour.
            return clipboardSection.CompareCollectionOrgin(selectionSection);
        }

        /// <summary>
        /// Checks if the currently selected section in the document form can be pasted to.
        /// </summary>
        /// <param name="selection">Selected section to paste to.</param>
        /// <returns>Result of the check</returns>
        public ClipboardSelectionMatchStatus CanPasteSingle(object selection)
        {
            // The order of checks decides which status is reported when several apply. For
            // example, two copied items with an empty selection give SourceCountExceed, because
            // the source is checked first.
            SettingsCopyCollection sourceCollection = InternalClipboard.GetData(InternalClipboardDataFormat.Settings) as SettingsCopyCollection;
            if (sourceCollection == null || sourceCollection.Count == 0)
            {
                return ClipboardSelectionMatchStatus.SourceEmpty;
            }

            if (sourceCollection.Count > 1)
            {
                return ClipboardSelectionMatchStatus.SourceCountExceed;
            }

            SettingsCopyCollection targetCollection = selection as SettingsCopyCollection;
            if (targetCollection == null)
            {
                return ClipboardSelectionMatchStatus.Other;
            }

            if (targetCollection.Count == 0)
            {
                return ClipboardSelectionMatchStatus.TargetEmpty;
            }

            if (targetCollection.Count > 1)
            {
                return ClipboardSelectionMatchStatus.TargetCountExceed;
            }

            // The origin mismatch is reported only when the overridable IgnoreDeviceTypeAndModel
            // is false. A derived class returning true skips straight to the element comparison.
            if (!sourceCollection.CompareCollectionOrgin(targetCollection) && !this.IgnoreDeviceTypeAndModel)
            {
                return ClipboardSelectionMatchStatus.ModelNumbersMismatch;
            }

            // The target item is passed first, so its Visible and Enabled flags are the ones
            // checked before the full CompareSetting.
            return this.CopySettingsElementMatching(targetCollection[0].Item, sourceCollection[0].Item);
        }

        private ClipboardSelectionMatchStatus CopySettingsElementMatching(ISettingElement el1, ISettingElement el2)
        {
            // Only plain settings can be matched. A group on either side yields Other.
            ISetting setting1 = el1 as ISetting;
            ISetting setting2 = el2 as ISetting;

            if (setting1 == null || setting2 == null)
            {
                return ClipboardSelectionMatchStatus.Other;
            }

            // A type mismatch is reported before visibility or enabled state. A hidden first
            // element then yields Other and a disabled one yields TargetDisabled. Any remaining
            // difference found by CompareSetting (enabled state, range, unit, index count) also
            // yields Other.
            if (setting1.Type != setting2.Type)
            {
                return ClipboardSelectionMatchStatus.TypesMismatch;
            }

            if (!setting1.Visible)
            {
                return ClipboardSelectionMatchStatus.Other;
            }

            if (!setting1.Enabled)
            {
                return ClipboardSelectionMatchStatus.TargetDisabled;
            }

            if (!this.CompareSetting(setting1, setting2))
            {
                return ClipboardSelectionMatchStatus.Other;
            }

            return ClipboardSelectionMatchStatus.Matching;
        }

        /// <summary>
        /// Checks if the currently selected sections in the document form can be pasted over.
        /// </summary>
        /// <param name="selection">Selected section to paste to.</param>
        /// <returns>Result of the check.</returns>
        public ClipboardSelectionMatchStatus CanPasteBlock(object selection)
        {
            SettingsCopyCollection sourceCollection = InternalClipboard.GetData(InternalClipboardDataFormat.Settings) as SettingsCopyCollection;
            if (sourceCollection == null || sourceCollection.Count < 1)
            {
                return ClipboardSelectionMatchStatus.SourceEmpty;
            }

            SettingsCopyCollection targetCollection = selection as SettingsCopyCollection;
            if (targetCollection == null || targetCollection.Count < 1)
            {
                return ClipboardSelectionMatchStatus.TargetEmpty;
            }

            // The origin is checked before the counts. A clipboard of three cells from another
            // model pasted onto two cells therefore reports ModelNumbersMismatch, not
            // CellsCountMismatch.
            if (!sourceCollection.CompareCollectionOrgin(targetCollection) && !this.IgnoreDeviceTypeAndModel)
            {
                return ClipboardSelectionMatchStatus.ModelNumbersMismatch;
            }

            if (sourceCollection.Count != targetCollection.Count)
            {
                return ClipboardSelectionMatchStatus.CellsCountMismatch;
            }

            // Pairs are checked in index order, and the first status other than Matching is
            // returned unchanged. The tooltip therefore describes the first failing cell only.
            for (int i = 0; i < sourceCollection.Count; i++)
            {
                ClipboardSelectionMatchStatus match = CopySettingsElementMatching(sourceCollection[i].Item, targetCollection[i].Item);
                if (match != ClipboardSelectionMatchStatus.Matching)
                {
                    return match;
                }
            }

            return ClipboardSelectionMatchStatus.Matching;
        }

        /// <summary>
        /// Checks if the currently selected sections in the document form can be pasted in multiple sections.
        /// </summary>
        /// <param name="selection">Selected section to paste to</param>
        /// <returns>Result of the check</returns>
        public ClipboardSelectionMatchStatus CanPasteMultiple(object selection)
        {
            SettingsCopyCollection sourceCollection = InternalClipboard.GetData(InternalClipboardDataFormat.Settings) as SettingsCopyCollection;
            if (sourceCollection == null || sourceCollection.Count < 1)
            {
                return ClipboardSelectionMatchStatus.SourceEmpty;
            }

            // Unlike the single and block checks, the target count is not checked here. An empty
            // target collection still reaches the origin test and can return Matching.
            SettingsCopyCollection targetCollection = selection as SettingsCopyCollection;
            if (targetCollection == null)
            {
                return ClipboardSelectionMatchStatus.Other;
            }

            if (!sourceCollection.CompareCollectionOrgin(targetCollection) && !this.IgnoreDeviceTypeAndModel)
            {
                return ClipboardSelectionMatchStatus.ModelNumbersMismatch;
            }

            return ClipboardSelectionMatchStatus.Matching;
        }

        /// <summary>
        /// Gets a tooltip based on the status of the copyied/selected elements.
        /// </summary>
        /// <param name="status">Status of the elements.</param>
        /// <returns>Tooltip text according to the provided status.</returns>
        public string GetPasteToolTip(ClipboardSelectionMatchStatus status)
        {
            StringBuilder tipStringBuilder = new StringBuilder();
            // A Matching status produces an empty string. Any other status starts with the general
            // "cannot paste" sentence. Statuses without a case below, such as Other, get only that
            // sentence. For example, TypesMismatch gives the general sentence followed by the
            // incompatible-cell-types sentence, each ending with a period.
            if (status != ClipboardSelectionMatchStatus.Matching)
            {
                tipStringBuilder.AppendFormat("{0}.", LanguageResources.GetString("CannotPasteClipboardContent"));

                switch (status)
                {
                    case ClipboardSelectionMatchStatus.ModelNumbersMismatch:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("ModelNumbersMismatch"));
                        break;
                    case ClipboardSelectionMatchStatus.SourceCountExceed:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("ClipboardContainsMoreThanOneElement"));
                        break;
                    case ClipboardSelectionMatchStatus.SourceEmpty:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("ClipboardIsEmpty"));
                        break;
                    case ClipboardSelectionMatchStatus.TargetCountExceed:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("ValuesCanBeCopiedToOneElementAtATime"));
                        break;
                    case ClipboardSelectionMatchStatus.TargetDisabled:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("TargetCellIsDisabled"));
                        break;
                    case ClipboardSelectionMatchStatus.TargetEmpty:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("NoTargetCellSelected"));
                        break;
                    case ClipboardSelectionMatchStatus.TypesMismatch:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("IncompatibleCellTypes"));
                        break;
                    case ClipboardSelectionMatchStatus.CellsCountMismatch:
                        tipStringBuilder.AppendFormat(" {0}.", LanguageResources.GetString("NumberOfElementsInClipboardMismatch "));
                        break;
                }
            }

            return tipStringBuilder.ToString();
        }

        /// <summary>
        /// Checks if a copy operation can be performed on the selected setting.
        /// </summary>
        /// <param name="selection">selected setting</param>
        /// <returns>Result of the check</returns>
        public bool CanPasteDataFromClipboard(object selection)
        {
            object clipboardData = InternalClipboard.GetData(InternalClipboardDataFormat.Settings);
            if (clipboardData == null)
            {
                return false;
            }

            SettingsCopyCollection copyCollection = clipboardData as SettingsCopyCollection;
            if (copyCollection == null)
            {
                return false;
            }

            SettingsCopyCollection selectionCollection = selection as SettingsCopyCollection;
            if (selectionCollection == null)
            {
                return false;
            }

            // As in the other methods, pairing is by position, so the counts must be equal before
            // any element is inspected.
            if (selectionCollection.Count != copyCollection.Count)
            {
                return false;
            }

            int disabled = 0;
            if (object.Equals(selectionCollection.FileName, copyCollection.FileName) && selectionCollection.CompareCollectionOrgin(copyCollection))
            {
                foreach (SettingsCopyValue value in selectionCollection)
                {
                    foreach (SettingsCopyValue value2 in copyCollection)
                    {
                        if (value2.Path == value.Path && !copyCollection.FileName.Equals(selectionCollection.FileName))
                        {
                            return false;
                        }
                    }
                }
            }

            for (int i = 0; i < selectionCollection.Count; i++)
            {
                SettingsCopyValue toCollectionValue = copyCollection[i];
                SettingsCopyValue formCollectionValue = selectionCollection[i];

                // The clipboard value's IsGroup flag chooses the branch. A non-group value must be
                // a setting that passes CompareSetting with the selected item at the same index.
                if (!toCollectionValue.IsGroup)
                {
                    if (!CompareSetting(formCollectionValue.Item as ISetting, toCollectionValue.Item as ISetting))
                    {
                        return false;
                    }

                    // Disabled target settings are counted rather than rejected, so a selection
                    // may still be pasted when at least one of its settings is enabled.
                    if (!(formCollectionValue.Item as ISetting).Enabled)
                    {
                        disabled++;
                    }
                }
                else if (toCollectionValue.Item is ISettingsCollection && !CompareSettingGroup(formCollectionValue.Item as ISettingsCollection, toCollectionValue.Item as ISettingsCollection))
                {
                    return false;
                }
            }

            // Rejects the paste when every selected item was a disabled setting. For example, two
            // selected settings that are both disabled give disabled = 2, equal to Count, so the
            // result is false. Groups never add to the counter.
            if (selectionCollection.Count == disabled)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Compares two instances of the setting groups.
        /// </summary>
        /// <param name="destination">Setting group which will be changed</param>
        /// <param name="source">Source setting group</param>
        /// <returns>True if instances are identical</returns>
        public virtual bool CompareSettingGroup(ISettingsCollection destination, ISettingsCollection source)
        {
            // A null on either side never matches, which also covers a source group paired with a
            // non-group target.
            if (destination == null || source == null)
            {
                return false;
            }

            if (destination.Count != source.Count)
            {
                return false;
            }

            // Children are compared by position, so two groups with the same children in a
            // different order do not match.
            for (int i = 0; i < source.Count; i++)
            {
                ISettingElement fromChildElement = source.GetChild(i);
                ISettingElement toChildElement = destination.GetChild(i);

                if (fromChildElement is ISetting)
                {
                    // Hidden children of the source group are skipped entirely, so they may differ
                    // freely from the destination's children at the same index.
                    if ((fromChildElement as ISetting).Visible && !CompareSetting(fromChildElement as ISetting, toChildElement as ISetting))
                    {
                        return false;
                    }
                }
                else if (fromChildElement is ISettingsCollection)
                {
                    // Nested groups are compared recursively with the same rules. A visible child
                    // group whose counterpart is not a group fails, because the null from the "as"
                    // cast is rejected.
                    if ((fromChildElement as ISettingsCollection).Visible && !CompareSettingGroup(fromChildElement as ISettingsCollection, toChildElement as ISettingsCollection))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Compares two instances of the setting.
        /// </summary>
        /// <param name="destination">Setting item which will be changed</param>
        /// <param name="source">Source setting to Copy value</param>
        public virtual bool CompareSetting(ISetting destination, ISetting source)
        {
            if (destination == null || source == null)
            {
                return false;
            }

            // Settings match only when type, enabled state, minimum, maximum and unit are all
            // equal, and they hold the same number of index strings.
            if (destination.Type != source.Type)
            {
                return false;
            }

            if (destination.Enabled != source.Enabled)
            {
                return false;
            }

            if (destination.MinValue != source.MinValue || destination.MaxValue != source.MaxValue)
            {
                return false;
            }

            if (destination.Unit != source.Unit)
            {
                return false;
            }

            int destinationCountInd            = 0;
            int sourceCountInd                 = 0;

            // A null IndexStrings list counts as zero entries. A null list and an empty list
            // therefore match, and only the counts are compared, never the strings themselves.
            if (destination.IndexStrings != null)
            {
                destinationCountInd = destination.IndexStrings.Count;
            }

            if (source.IndexStrings != null)
            {
                sourceCountInd = source.IndexStrings.Count; 
            }
            if (destinationCountInd != sourceCountInd)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Copies setting value.
        /// </summary>
        /// <param name="destination">Setting item which will be changed</param>
        /// <param name="source">Source setting to Copy value</param>
        public virtual bool CopySetting(ISetting destination, ISetting source)
        {
            // Refuses to copy a setting onto itself, to copy across types, or to copy when either
            // side is disabled. Returns false without touching the destination in these cases.
            if (source == destination
                || destination == null || source == null
                || destination.Type != source.Type || !destination.Enabled || !source.Enabled)
            {
                return false;
            }

            // When the destination uses index strings, its value is stored as an index. The source
            // value is looked up by trimmed text in the source's index strings. For example, with
            // index strings "Off" and "On" and a source value of " On ", the destination receives
            // "1".
            if (destination.IndexStrings != null && destination.IndexStrings.Count > 0)
            {
                string sourceValueIndex = null;
                int count               = 0;

                foreach (string s in source.IndexStrings)
                {
                    if (s.Trim() == source.Value.Trim())
                    {
                        sourceValueIndex = count.ToString();
                        break;
                    }
                    count++;
                }
                // If the source value is not among its index strings, the raw source value is
                // copied unchanged.
                if (sourceValueIndex == null)
                {
                    destination.Value = source.Value;
                }
                else
                {
                    destination.Value = sourceValueIndex;
                }
            }
            else
            {
                destination.Value = source.Value;
            }

            // The description travels with the value on every successful copy.
            destination.Description = source.Description;

            return true;
        }

        /// <summary>
        /// Copies node text to the clipboard.
        /// </summary>
        ///<param name="selectedNodes">nodes to copy</param>
        public void CopySettingsAsGlobal(ReadOnlyCollection<TreeNodeAdv> selectedNodes)
        {
            // Nodes whose ancestor is also selected are dropped, because
            // GetNodeClipboardTextRepresentation already writes all descendants of a node. Without
            // this filter, those nodes would appear twice in the copied text.
            List<TreeNodeAdv> nodesToProcess = selectedNodes.Where(setting => !CollectionContainsAncestor(setting, selectedNodes)).ToList();

            StringBuilder clipboardOutput = new StringBuilder();

            foreach (var node in nodesToProcess)
            {
                clipboardOutput.Append(GetNodeClipboardTextRepresentation(node));
            }

            // The text goes to the system clipboard as Unicode text, not to the internal settings
            // clipboard read by the paste checks above.
            Melrovex.Common.ClipboardWrapper.SetText(clipboardOutput.ToString(), TextDataFormat.UnicodeText);
        }

        private bool CollectionContainsAncestor(TreeNodeAdv child, ReadOnlyCollection<TreeNodeAdv> selectedNodes)
        {
            // Walks the Parent chain to the root and reports true as soon as any ancestor is among
            // the selected nodes.
            if (child.Parent != null)
            {
                if (selectedNodes.Contains(child.Parent))
                {
                    return true;
                }
                else
                {
                    return CollectionContainsAncestor(child.Parent, selectedNodes);
                }
            }
            
            return false;
        }

        private string GetNodeClipboardTextRepresentation(TreeNodeAdv node)
        {
            StringBuilder nodeTextRepresentation = new StringBuilder();

            SettingsDocumentBaseItem setting = node.Tag as SettingsDocumentBaseItem;

            // A node without a settings item yields empty text, and its children are skipped as
            // well, because the return comes before the recursion.
            if (setting == null)
            {
                return string.Empty;
            }

            int indent = 0;
            // Each level below the first adds four spaces of indentation, and levels 0 and 1 get
            // none. For example, a node at level 3 is indented by (3 - 1) * 4 = 8 spaces.
            if (node.Level > 0)
            {
                indent = (node.Level - 1) * 4;
            }

            // Groups contribute only their name on its own line. Other items format themselves
            // through GetClipboardValue with the computed indent.
            if (setting is SettingsDocumentGroupItem)
            {
                nodeTextRepresentation.AppendFormat("{0}{1}{2}", new string(' ', indent), setting.Name, Environment.NewLine);
            }
            else
            {
                nodeTextRepresentation.Append(setting.GetClipboardValue(indent));
            }

            // Children are appended after their parent in tree order, so the output reads as an
            // indented outline.
            foreach (var item in node.Children)
            {
                nodeTextRepresentation.Append(GetNodeClipboardTextRepresentation(item));
            }

            return nodeTextRepresentation.ToString();
        }

        /// <summary>
        /// The base class always enforces matching device origin in CanPasteSingle, CanPasteBlock
        /// and CanPasteMultiple. An override returning true disables that check in all three.
        /// </summary>
        public virtual bool IgnoreDeviceTypeAndModel
        {
            get
            {
                return false;
            }
        }
        
        /// <summary>
        /// Checks if the new setting value is compatible with the old value, changes depending on what form the setting belongs to
        /// </summary>
        public virtual bool ChceckLogicCompatibility(ISetting destination, ISetting source)
        {
            // The base implementation accepts every pair of settings. Derived classes can override
            // it to add form-specific rules.
            return true;
        }

        /// <summary>
        /// Results of the CanPaste checks. GetPasteToolTip maps each status except Matching and
        /// Other to its own localized message.
        /// </summary>
        public enum ClipboardSelectionMatchStatus
        {
            Matching,
            TargetEmpty,
            TargetDisabled,
            TargetCountExceed,
            SourceEmpty,
            SourceCountExceed,
            ModelNumbersMismatch,
            TypesMismatch,
            Other,
            CellsCountMismatch
        }
    }
}
