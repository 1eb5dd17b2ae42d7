/*
 * Copies and converts parameter values between two parameter databases, and reads summary
 * information from a configuration file. The copy paths collect items with GetItemsToCopy and pass
 * them to Copy. CopyToAnotherView copies one view and its linked views, and CopyAllToAnotherView
 * copies every visible menu. Copy checks each source/destination pair with GetCopyItemStatus and
 * writes user or device values depending on the CopyOperationType. Matrix views can be limited to
 * the bit positions gathered by GetMatrixIndices. ConvertAllToAnotherConfig collects items the
 * same way and runs ConvertParameters, then adjusts OMC bits, mimic items, metadata items and the
 * advanced logic file; each path first applies dependency rules to the destination.
 */
using Autofac;
using DataModel;
using DataModel.G5;
using DataModel.G5.Matrix;
using DataModel.Matrix;
using static DataModel.Message;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Extensions;
using VelraBex.Common.Extensions;
using VelraBex.Common.VF2File;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Domain.Device;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using VelraBex.Services.Domain;
using VelraBex.Services.Interfaces;
using VelraBex.Services.Properties;
using RelayCom;
using RelayCom.FileDevice;
using RelayCom.Lego;
using RelayCom.Utils;
using RelayCom.VepsetStack;
using RelayCom.VS4Codecs;
using static RelayCom.VS4Codecs.LowMatrixCodec;
using static RelayCom.VS4Codecs.MatrixCodec;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace VelraBex.Services
{
    public partial class DeviceService : IDeviceService
    {
        /// <summary>
        /// Receives the error, warning and debug entries of every copy and convert path; the
        /// IMessageLogger passed to each call is separate and carries the messages shown to the
        /// user.
        /// </summary>
        private ILogger logger;
        /// <summary>
        /// Used only when both databases have a VS_AdvancedLogic menu, to copy the advanced logic
        /// file alongside the parameter values.
        /// </summary>
        private readonly IIsagrafCopyService copyService;
        /// <summary>
        /// Item names that Copy and ConvertParameters skip for every operation type.
        /// </summary>
        private static readonly string[] CopyExcludeItems = { "LCDButtons" };
        /// <summary>
        /// Added to the skip list only for Device, DeviceLogicConvert, Analysis and Defineval
        /// operations, so items named Time and Date are still copied for Export, Import and
        /// Convert.
        /// </summary>
        private static readonly string[] CopyExcludeItemsToDevice = { "Time", "Date" };
        /// <summary>
        /// Name prefix that selects the source items RecalculateOmcParameters reprocesses after a
        /// conversion.
        /// </summary>
        private const string OmcPrefix = "OMC_";

        public DeviceService(ILogger logger, IIsagrafCopyService copyService)
        {
            this.logger = logger;
            this.copyService = copyService;
        }

        /// <summary>
        /// Opens an enumerator over the file through FileDeviceHelper, with a VF2ErrorLogger bound
        /// to the same file name, and builds the file info from it; both objects are disposed by
        /// the using blocks even when GetFileInfo throws.
        /// </summary>
        public IFileDeviceInfo GetFileDeviceInfo(ConfigurationStructure structure, string filename)
        {
            try
            {
                using (var errorLogger = new VF2ErrorLogger(filename))
                {
                    using (var enumerator = FileDeviceHelper.GetEnumerator(structure, filename, errorLogger, false))
                    {
                        // A null enumerator gives the same null result as a caught exception, so a
                        // caller cannot tell the two cases apart from the return value.
                        if (enumerator == null)
                            return null;
                        return FileDeviceHelper.GetFileInfo(enumerator, errorLogger);
                    }
                }
            }
            catch (Exception e)
            {
                this.logger.Error(LogPrefix.DeviceService, "Get file device info issues.", e);
                return null;
            }
        }

        /// <summary>
        /// Copies one view from source to destination. It returns Error when the destination group
        /// is missing, hidden or read-only, or when anything throws. Otherwise it returns Ok, with
        /// WithIsaFile added when the advanced logic file was also copied.
        /// </summary>
        public CopyTaskStatus CopyToAnotherView(ParameterDB source, ParameterDB destination, PGroup sourceGroup,
            ISingleTaskHandler taskHandler, IMessageLogger messageLogger, CopyOperationType copyOperationType)
        {
            try
            {
                // Linked views are copied before this view is checked, so they are written even
                // when this view then returns Error.
                CopyLinkedViews(source, destination, sourceGroup, taskHandler, messageLogger, copyOperationType);

                DBMenuItem sourceMenuViewByName = source.FindMenu(sourceGroup.VS_Parameter.ItemName);
                PGroup destinationVepsetGroup = destination.FindPGroup(sourceGroup.VS_Parameter.ItemName);
                if (destinationVepsetGroup == null || destinationVepsetGroup.IsHidden)
                {
                    // The missing-view message names the device only for DeviceLogicConvert; all
                    // other operation types get the file wording.
                    messageLogger.AddLogMessage(copyOperationType == CopyOperationType.DeviceLogicConvert
                        ? Resources.message_CopyTargetedViewNotExistsWithinDevice
                        : Resources.message_CopyTargetedViewNotExistsWithinFile, TaskTreeItemType.Error);
                    return CopyTaskStatus.Error;
                }

                if (destinationVepsetGroup.IsReadOnly())
                {
                    // The read-only message goes to the task handler, not to the message logger
                    // used by the other failures.
                    taskHandler.AddMessage(string.Format(Resources.message_CannotCopyReadOnlyView,
                        destinationVepsetGroup.VS_Parameter.TranslatedDescription), Priority.Error);
                    return CopyTaskStatus.Error;
                }

                // Stays null for non-matrix views, which makes Copy write whole value arrays
                // instead of selected bits.
                Dictionary<int, HashSet<int>> matrixIndices = null;
                if (IsMatrix(sourceMenuViewByName))
                    matrixIndices = GetMatrixIndices(sourceMenuViewByName);

                // Dependency rules are parsed on the destination group before its items are
                // gathered, so the item list below reflects the rules' current state.
                PrepareDestinationViewToCopy(destinationVepsetGroup);
                var sourceItemsToCopy = GetItemsToCopy(source, sourceGroup, sourceMenuViewByName);
                // The destination items are gathered only so that ClearConnectionsOnLogicOmcItems
                // can find matrix items the destination has and the source view lacks.
                var destinationItemsToCopy = GetItemsToCopy(destination, destinationVepsetGroup, destination.FindMenu(sourceGroup.VS_Parameter.ItemName));
                CopyTaskStatus resultStatus = CopyTaskStatus.Ok;
                // result counts the items actually written and is the number shown in the success
                // message.
                var result = Copy(destination, taskHandler, messageLogger, copyOperationType, sourceItemsToCopy.ToArray(),
                    matrixIndices);
                // Runs after Copy, so connections are cleared on the destination's extra matrix
                // items after the source values are in place.
                ClearConnectionsOnLogicOmcItems(sourceItemsToCopy, destinationItemsToCopy, sourceMenuViewByName.ViewType,
                    copyOperationType);

                // The advanced logic file is copied only when the view itself is VS_AdvancedLogic
                // and the destination has that menu. A successful copy adds WithIsaFile and counts
                // as one more copied item.
                if (sourceGroup.VS_Parameter.ItemName == "VS_AdvancedLogic" && destination.FindMenu("VS_AdvancedLogic") != null
                    && copyService.Copy(source, destination, messageLogger))
                {
                    resultStatus |= CopyTaskStatus.WithIsaFile;
                    ++result;
                }

                // Passes the source group so the pairing file transfer is tied to this view; the
                // info message with the file name p5.json appears only when the transfer returns
                // true.
                if (LegoFileTransfer.Copy(source.Device, destination.Device, sourceGroup))
                    messageLogger.AddLogMessage(string.Format(Resources.taskTitleCopyPairingFile, "p5.json"), TaskTreeItemType.Info);

                // Only the Device operation uses the device wording here, unlike the missing-view
                // message above, which uses it for DeviceLogicConvert.
                var messageToDisplay = copyOperationType == CopyOperationType.Device
                    ? Resources.message_CopyItemsToDeviceSucceed
                    : Resources.message_CopyItemsToFileSucceed;
                messageLogger.AddLogMessage(string.Format(messageToDisplay, result), TaskTreeItemType.Info);
                return resultStatus;
            }
            catch (Exception ex)
            {
                // Any exception in this view's steps is logged, then reported to the user as a
                // failed copy. Linked views catch their own exceptions in their own calls.
                logger.Error(LogPrefix.Service, "DeviceService.CopyToAnotherView failed.", ex);
                var messageToDisplay = copyOperationType == CopyOperationType.Device
                    ? Resources.message_CopyItemsToDeviceFailed
                    : Resources.message_CopyItemsToFileFailed;
                messageLogger.AddLogMessage(messageToDisplay, TaskTreeItemType.Error);
                return CopyTaskStatus.Error;
            }
        }

        /// <summary>
        /// Acts only for logic views and for operation types whose enum value is not above
        /// Defineval. It takes the names of the target's matrix items that are missing from the
        /// source list. For each such name, it silently sets the first target item's
        /// CONNECTION_INDEX user value to "0". Example: target has matrix items OMC_A and OMC_B and
        /// source has only OMC_A, so only OMC_B's connection is reset.
        /// </summary>
        private void ClearConnectionsOnLogicOmcItems(List<DBItem> sourceItems, List<DBItem> targetItems, ParameterFlag viewType, CopyOperationType copyOperationType)
        {
            if (copyOperationType <= CopyOperationType.Defineval && viewType == ParameterFlag.LogmatElement)
                foreach (var itemName in targetItems
                                          .Where(t => t.Type == DBItem.ItemType.matrix)
                                          .Select(t => t.ItemName)
                                          .Except(sourceItems
                                                  .Select(s => s.ItemName))
                                          .ToList())
                    targetItems.First(i => i.ItemName == itemName)?.Parameter.SilentSetUserValue((int) FixedOMCIndex.CONNECTION_INDEX, "0");
        }

        /// <summary>
        /// Whole-database variant: compares the items of the VS_Logic menus of both databases, and
        /// does nothing if either database lacks that menu.
        /// </summary>
        private void ClearConnectionsOnLogicOmcItems(ParameterDB source, ParameterDB destination, CopyOperationType copyOperationType)
        {
            var sourceLogicMenu = source.FindMenu("VS_Logic");
            var targetLogicMenu = destination.FindMenu("VS_Logic");
            if (sourceLogicMenu != null && targetLogicMenu != null)
            {
                var sourceItems = GetItemsToCopy(source, sourceLogicMenu.PGroup, sourceLogicMenu);
                var targetItems = GetItemsToCopy(destination, targetLogicMenu.PGroup, targetLogicMenu);
                ClearConnectionsOnLogicOmcItems(sourceItems, targetItems, ParameterFlag.LogmatElement, copyOperationType);
            }
        }

        private void CopyLinkedViews(ParameterDB source, ParameterDB destination, PGroup sourceGroup, ISingleTaskHandler taskHandler, IMessageLogger messageLogger, CopyOperationType copyOperationType)
        {
            // Each linked view goes back through CopyToAnotherView, so its own linked views are
            // copied too. Its returned status is discarded, so this view's result reflects only
            // this view.
            var linkedViews = source.GetLinkedDataItems(sourceGroup.VS_Parameter.ItemName);
            foreach (var linkedView in linkedViews)
                CopyToAnotherView(source, destination, linkedView as PGroup, taskHandler, messageLogger, copyOperationType);
        }

        /// <summary>
        /// A view counts as a matrix if its view type is one of the three matrix element flags, or
        /// if its item name is listed in ComparisonHelper.matrixGroupNames.
        /// </summary>
        private bool IsMatrix(DBMenuItem menu)
        {
            return menu.ViewType == ParameterFlag.MatrixElement ||
                menu.ViewType == ParameterFlag.BlockMatrixElement ||
                menu.ViewType == ParameterFlag.LowMatrixElement ||
                ComparisonHelper.matrixGroupNames.Contains(menu.VS_DBItem.ItemName);
        }

        /// <summary>
        /// Builds a map from value index to the set of bit indices the matrix uses. The menu codec
        /// is cast to LowMatrixMenuCodec; a codec of any other type makes the cast throw, and
        /// CopyToAnotherView then returns Error.
        /// </summary>
        private Dictionary<int, HashSet<int>> GetMatrixIndices(DBMenuItem currentMenuItem)
        {
            var indices = new Dictionary<int, HashSet<int>>();
            var rows = ((LowMatrixMenuCodec)currentMenuItem.MenuCodec).Matrix.Rows;
            // When the codec holds no rows, the matrix is parsed from the database starting at
            // index 0; the out index is not used.
            if (rows == null)
            {
                var matrix = LowMatrixCodec.ParseMatrix(currentMenuItem.ParameterDB, currentMenuItem.VS_DBItem, 0, out int index, false);
                rows = matrix?.Rows;
            }

            // A block matrix gets full bit ranges on its two fixed value indices, while other
            // matrices record only the bits their cells bind.
            if (currentMenuItem.ViewType == ParameterFlag.BlockMatrixElement)
                AddBlockMatrixIndices(rows, indices);
            else
                AddIndices(rows, indices);

            return indices;
        }

        /// <summary>
        /// Walks every cell of every row and skips null cells. Both the unlatched and the latched
        /// binder of a cell contribute their bit under their own value index. Example: binders
        /// (value 3, bit 5) and (value 3, bit 7) give {3: {5, 7}}.
        /// </summary>
        private void AddIndices(List<List<ValueBinder>> rows, Dictionary<int, HashSet<int>> indices)
        {
            foreach (var each in rows)
                foreach (ValueBinder item in each)
                    if (item != null)
                    {
                        if (item.UnlatchedBinder != null)
                        {
                            BitValueBinder unlatchedBinder = item.UnlatchedBinder;
                            addIndex(unlatchedBinder.ValueIndex, unlatchedBinder.BitIndex, indices);
                        }

                        if (item.LatchedBinder != null)
                        {
                            BitValueBinder latchedBinder = item.LatchedBinder;
                            addIndex(latchedBinder.ValueIndex, latchedBinder.BitIndex, indices);
                        }
                    }
        }

        /// <summary>
        /// Gives both the source and the target value index every bit from 0 up to the length of
        /// the longest row minus one. Example: rows of lengths 4 and 6 give {0..5} for both. An
        /// empty row list makes Max throw.
        /// </summary>
        private void AddBlockMatrixIndices(List<List<ValueBinder>> rows, Dictionary<int, HashSet<int>> indices)
        {
            AddIfNotPresent((int)BlockMatrixIndex.SOURCE_VALUE_INDEX, indices);
            AddIfNotPresent((int)BlockMatrixIndex.TARGET_VALUE_INDEX, indices);
            var maxBitIndex = rows.Max(row => row.Count);
            var range = Enumerable.Range(0, maxBitIndex);
            // Each key gets its own HashSet filled from the range, so the two sets never share an
            // instance.
            indices[(int)BlockMatrixIndex.SOURCE_VALUE_INDEX] = new HashSet<int>(range);
            indices[(int)BlockMatrixIndex.TARGET_VALUE_INDEX] = new HashSet<int>(range);
        }

        /// <summary>
        /// Creates the set for valueIndex on first use, then adds the bit; a repeated bit is
        /// absorbed by the HashSet.
        /// </summary>
        private void addIndex(int valueIndex, int bitIndex, Dictionary<int, HashSet<int>> indices)
        {
            AddIfNotPresent(valueIndex, indices);
            indices[valueIndex].Add(bitIndex);
        }

        private void AddIfNotPresent(int valueIndex, Dictionary<int, HashSet<int>> indices)
        {
            if (!indices.ContainsKey(valueIndex))
                indices.Add(valueIndex, new HashSet<int>());
        }

        /// <summary>
        /// Collects the items one view copies. It takes the menu item's direct children, jumping
        /// over dependency-ruled ranges, and then adds all descendants of any subgroups. It also
        /// adds the items referenced by literals with LiteralValue 9, and view-specific command
        /// items for logic views, matrix groups and the recorder. Additions after the first step go
        /// through AddUnique.
        /// </summary>
        private List<DBItem> GetItemsToCopy(ParameterDB source, PGroup sourceGroup, DBMenuItem menu)
        {
            var items = new List<DBItem>();
            var itemsCount = menu.VS_DBItem.GetChildCount();
            for (var i = 0; i < itemsCount; i++)
            {
                DBItem currentItem = menu.VS_DBItem.GetChild(i);
                if (ParameterFlag.Independent == currentItem.Parameter.VepsetFlag)
                {
                    // AvoidDependencyRule returns the index of the child to use instead. If that
                    // index is past the end, collection stops. Otherwise i is set to it, so the
                    // loop's i++ resumes after it. Example: an Independent child at i = 2 with
                    // shifted index 4 adds child 4, skips child 3, and continues at 5.
                    var shiftedIndex = DependencyRuleHelper.AvoidDependencyRule(menu.VS_DBItem.Parameter.ChildItems, i, ParameterFlag.Independent);
                    if (shiftedIndex >= itemsCount)
                        break;
                    currentItem = menu.VS_DBItem.GetChild(shiftedIndex);
                    i = shiftedIndex;
                }

                items.Add(currentItem);
            }

            var allChildren = new List<DBItem>(items);
            // The subgroups are snapshotted with ToArray, so adding their descendants to
            // allChildren does not change the sequence being looped over.
            var children = allChildren.Where(p => p.IsSubGroup).ToArray();
            if (children.Length > 0)
            {
                foreach (DBItem child in children)
                    allChildren.AddUnique(child.GetAllChildren());
            }
            // Literal items whose LiteralValue is 9 bring in the item they point to through
            // VepsetFlagRef.
            var customDefinedValuesItems = allChildren.Where(p => p.IsLiteral && p.LiteralValue == 9).ToArray();
            if (customDefinedValuesItems != null)
            {
                foreach (var each in customDefinedValuesItems)
                    allChildren.AddUnique(new DBItem[] { each.VepsetFlagRef });
            }

            var commandEnumeration = new List<DBItem>();
            if (menu.ViewType == ParameterFlag.LogmatElement)
            {
                // For logic views, the command items are the DBItems behind the device output
                // matrix's input signals; signals that carry no DBItem are skipped.
                if (source.Device.MatrixCodec != null)
                {
                    foreach (var signal in source.Device.MatrixCodec.GetOutputMatrix().InputSignals)
                    {
                        if (signal.LowerLayerData is DBItem item)
                            commandEnumeration.Add(item);
                    }
                }
            }
            else if (ComparisonHelper.IsMatrixGroup(menu.ViewType, menu.VS_DBItem.ItemName))
            {
                // The matrix is parsed from the group's CommObject. It starts at index 0 unless
                // the name is in matrixGroupNames, in which case ComparisonHelper supplies the
                // start index.
                var matrixItem = sourceGroup.VS_Parameter.CommObject as DBItem;
                var matrixStartIndex = 0;
                if (ComparisonHelper.matrixGroupNames.Contains(menu.VS_DBItem.ItemName))
                    matrixStartIndex = ComparisonHelper.GetMatrixStartIndex(matrixItem);
                var matrix = LowMatrixCodec.ParseMatrix(source, matrixItem, matrixStartIndex, out int index, false);
                if (matrix != null)
                {
                    // A block matrix contributes its block stages item and each non-null OMC item;
                    // any other matrix type contributes its non-null row items. Only entries whose
                    // CommObject is a DBItem are added.
                    if (matrix.Type == MatrixType.Block)
                    {
                        if (matrix is BlockMatrix blockMatrix)
                        {
                            if (blockMatrix.BlockStages.CommObject is DBItem blockItem)
                                commandEnumeration.Add(blockItem);
                            foreach (var item in blockMatrix.OmcItems)
                            {
                                if (item != null)
                                {
                                    if (item.CommObject is DBItem omcItem)
                                        commandEnumeration.Add(omcItem);
                                }
                            }
                        }
                    }
                    else
                    {
                        foreach (var item in matrix.RowItems)
                        {
                            if (item != null)
                            {
                                if (item.CommObject is DBItem rowItem)
                                    commandEnumeration.Add(rowItem);
                            }
                        }
                    }
                    // The matrix is parsed only to find these items, and its event handlers are
                    // removed once they are collected.
                    matrix.RemoveEventHandlers();
                }
            }
            else if (menu.VS_DBItem.ItemName == "VS_Recorder")
            {
                // RecLinkAdd is looked up across the whole database, not only under the recorder
                // menu.
                var _recLinkAdd = source.FindDBItem("RecLinkAdd");
                if (_recLinkAdd != null)
                    commandEnumeration.Add(_recLinkAdd);
            }

            // Command items come last, so Copy visits them after the view's own items.
            if (commandEnumeration.Count > 0)
                allChildren.AddUnique(commandEnumeration);
            return allChildren;
        }

        /// <summary>
        /// Copies every visible menu that also exists in the destination, optionally leaving out
        /// logic views. It collects all items first and then makes one Copy call, so progress
        /// covers the whole set. Because no matrix indices are passed, matrix items are copied as
        /// whole arrays.
        /// </summary>
        public CopyTaskStatus CopyAllToAnotherView(ParameterDB source, ParameterDB destination, ISingleTaskHandler taskHandler, IMessageLogger messageLogger, CopyOperationType copyOperationType, bool shouldCopyLogic = true)
        {
            try
            {
                // Applies the dependency rules to every destination group before any item is
                // collected or written.
                PrepareDestinationToCopy(destination);

                var itemsToCopy = new List<DBItem>();
                var sourceMenuItems = source.GetAllMenus();
                var resultStatus = CopyTaskStatus.Ok;

                foreach (var menuItem in sourceMenuItems)
                {
                    PGroup destinationGroup = destination.FindPGroup(menuItem.PGroup.VS_Parameter.ItemName);
                    // Menus are skipped when hidden in the source, absent from the destination, or
                    // when they are logic views and shouldCopyLogic is false.
                    if (menuItem.PGroup.IsHidden || destinationGroup == null || (menuItem.ViewType == ParameterFlag.LogmatElement && !shouldCopyLogic))
                        continue;

                    List<DBItem> sourceItems = GetItemsToCopy(source, menuItem.PGroup, menuItem);
                    itemsToCopy.AddUnique(sourceItems);
                }

                // copyLogic makes Copy skip logic elements and logic OMC values when
                // shouldCopyLogic is false.
                int copyResult = Copy(destination, taskHandler, messageLogger, copyOperationType, itemsToCopy.ToArray(), copyLogic: shouldCopyLogic);
                // Connections are reset only when logic was copied; otherwise the destination's
                // logic items are left as they were.
                if (shouldCopyLogic)
                    ClearConnectionsOnLogicOmcItems(source, destination, copyOperationType);

                var sourceAdvancedLogicMenu = source.FindMenu("VS_AdvancedLogic");
                var destinationAdvancedLogicMenu = destination.FindMenu("VS_AdvancedLogic");
                // Unlike the single-view path, the advanced logic file is copied whenever both
                // databases have the menu; success adds WithIsaFile and one to the count.
                if (sourceAdvancedLogicMenu != null && destinationAdvancedLogicMenu != null && copyService.Copy(source, destination, messageLogger))
                {
                    resultStatus |= CopyTaskStatus.WithIsaFile;
                    ++copyResult;
                }

                // Called without a group, so the pairing file transfer covers the whole device.
                if (LegoFileTransfer.Copy(source.Device, destination.Device))
                    messageLogger.AddLogMessage(string.Format(Resources.taskTitleCopyPairingFile, "p5.json"), TaskTreeItemType.Info);

                var messageToDisplay = copyOperationType == CopyOperationType.Device
                    ? Resources.message_CopyItemsToDeviceSucceed
                    : Resources.message_CopyItemsToFileSucceed;
                messageLogger.AddLogMessage(string.Format(messageToDisplay, copyResult), TaskTreeItemType.Info);
                return resultStatus;
            }
            catch (Exception ex)
            {
                logger.Error(LogPrefix.Service, "DeviceService.CopyAllToAnotherView failed.", ex);
                var messageToDisplay = copyOperationType == CopyOperationType.Device
                    ? Resources.message_CopyItemsToDeviceFailed
                    : Resources.message_CopyItemsToFileFailed;
                messageLogger.AddLogMessage(messageToDisplay, TaskTreeItemType.Error);
                return CopyTaskStatus.Error;
            }
        }

        /// <summary>
        /// Writes source values into the destination and returns the number of items written.
        /// Literal and excluded items are skipped, except for the ProfibusText pairing. Items are
        /// matched by name. Each pair's status decides whether it is copied, left unchanged or only
        /// reported. Matrix items with indices are merged bit by bit; other items go through the
        /// parameter conversion methods. Device values follow for operations other than Analysis
        /// and Defineval.
        /// </summary>
        private int Copy(ParameterDB destination, ISingleTaskHandler taskHandler, IMessageLogger messageLogger, CopyOperationType copyOperationType, DBItem[] sourceItems, Dictionary<int, HashSet<int>> indices = null, bool copyLogic = true)
        {
            int result = 0;
            // Progress goes to the task handler only when IncreaseStep reports a step worth
            // publishing.
            var progress = new ProgressCalculator(sourceItems.Length, 1, 99);
            var excludeItems = GetExcludeItems(copyOperationType);
            for (var i = 0; i < sourceItems.Length; i++)
            {
                var sourceItem = sourceItems[i];
                // Literal source items are never copied here; a literal flagged ProfibusText is
                // handled by the branch below instead.
                if (!sourceItem.IsLiteral && !excludeItems.Contains(sourceItem.ItemName))
                {
                    var destinationItem = destination.FindDBItem(sourceItem.ItemName);
                    // A destination item that is literal is treated like a missing one and not
                    // written.
                    if (destinationItem != null && !destinationItem.Parameter.IsLiteral)
                    {
                        var copyStatus = GetCopyItemStatus(sourceItem, destinationItem);
                        // Items with no changes still pass this check, so they reach the device
                        // value step and LogResult without being counted as copied.
                        if (copyStatus.CanCopyOrNoChanges())
                        {
                            if (copyStatus.CanCopy())
                            {
                                if (indices != null && sourceItem.Type == DBItem.ItemType.matrix)
                                {
                                    // For any status other than Empty, CanCopyIndices gives the
                                    // value indices allowed to change, and only map keys found in
                                    // it are processed. A null list, as for Empty, processes every
                                    // key in the map.
                                    var skipIndices = copyStatus != ParameterCopyStatus.Empty ? copyStatus.CanCopyIndices() : null;
                                    var items = indices.Where(x => skipIndices == null || skipIndices.Contains(x.Key));
                                    foreach (var item in items)
                                    {
                                        var sourceUserValueString = sourceItem.Parameter.GetUserValue(item.Key);
                                        var deviceValueString = sourceItem.Parameter.GetDeviceValue(item.Key);
                                        var destinationUserValueString = destinationItem.Parameter.GetUserValue(item.Key);
                                        int sourceUserValue;
                                        int destinationUserValue;
                                        // When both user values parse, only the bits in the mask
                                        // come from the source. Example: bits {1,3} give mask 10.
                                        // Source 15 and destination 5 give 5 | 10 = 15 for the
                                        // destination user value. With source device value "4",
                                        // the device string becomes 10 | (4 & 5) = 14. If either
                                        // value does not parse, both strings stay as read.
                                        if (int.TryParse(sourceUserValueString, out sourceUserValue) && int.TryParse(destinationUserValueString, out destinationUserValue))
                                        {
                                            var indicesBitmask = CalculateBitmask(item.Value);
                                            destinationUserValue &= ~indicesBitmask;
                                            sourceUserValue &= indicesBitmask;
                                            deviceValueString = (sourceUserValue | (Convert.ToInt32(deviceValueString) & destinationUserValue)).ToString();
                                            destinationUserValueString = (sourceUserValue | destinationUserValue).ToString();
                                        }

                                        // Analysis and Defineval write only the destination user
                                        // value. Device types also write the source item's device
                                        // value. Export and Import write the merged value as the
                                        // destination device value. Any other type writes nothing
                                        // here but is still counted.
                                        switch (copyOperationType)
                                        {
                                            case CopyOperationType.Analysis:
                                            case CopyOperationType.Defineval:
                                                destinationItem.Parameter.SetUserValue(item.Key, TruncateValue(destinationUserValueString, destinationItem.Parameter));
                                                break;
                                            case CopyOperationType.Device:
                                            case CopyOperationType.DeviceLogicConvert:
                                                destinationItem.Parameter.SetUserValue(item.Key, TruncateValue(destinationUserValueString, destinationItem.Parameter));
                                                // For device operations the device value is stored
                                                // on the source item, the same object the
                                                // whole-array path below converts for those types.
                                                sourceItem.Parameter.SetDeviceValue(item.Key, deviceValueString, false);
                                                break;
                                            case CopyOperationType.Export:
                                            case CopyOperationType.Import:
                                                destinationItem.Parameter.SetDeviceValue(item.Key, TruncateValue(destinationUserValueString, destinationItem.Parameter), false);
                                                break;
                                        }
                                    }
                                }
                                else
                                {
                                    // Without logic, CopyAllUserValuesExceptLogic leaves items
                                    // whose names carry a logic element prefix untouched.
                                    if (copyLogic)
                                        destinationItem.Parameter.ConvertUserValueArray(sourceItem.Parameter, copyStatus);
                                    else
                                        CopyAllUserValuesExceptLogic(sourceItem, destinationItem, copyStatus);
                                }

                                logger.Debug(LogPrefix.Service, "DeviceService.Copy() - copy: " + sourceItem.ItemName);
                                ++result;
                            }

                            // Matrix items merged by indices already had their device values
                            // handled above, so only the other items reach this step; Analysis and
                            // Defineval never touch device values.
                            if (indices == null || sourceItem.Type != DBItem.ItemType.matrix)
                            {
                                if (copyOperationType != CopyOperationType.Analysis && copyOperationType != CopyOperationType.Defineval)
                                {
                                    // For Device and DeviceLogicConvert the device array converted
                                    // is the source item's own; for Export, Import and other types
                                    // it is the destination's.
                                    if (copyLogic)
                                        (copyOperationType == CopyOperationType.Device || copyOperationType == CopyOperationType.DeviceLogicConvert
                                            ? sourceItem.Parameter
                                            : destinationItem.Parameter).ConvertDeviceValueArray(sourceItem.Parameter, copyStatus);
                                    else
                                        CopyAllDeviceValuesExceptLogic(sourceItem, destinationItem, copyStatus);
                                }
                            }

                            // Reports per-index warnings for copied and unchanged items alike;
                            // LogResult writes nothing unless the status allows logging.
                            LogResult(copyStatus, destinationItem, messageLogger);
                        }
                        else
                        {
                            if (copyStatus.CanLog())
                            {
                                // The reason text is looked up by appending the general status to
                                // "message_CopyItemsWarning_"; a null formatted message is
                                // replaced by an empty string.
                                var message = string.Format(Resources.message_CopyItems, destinationItem.Parameter.ItemName,
                                    Resources.ResourceManager.GetString("message_CopyItemsWarning_" + copyStatus.GeneralItemStatus));
                                messageLogger.AddLogMessage(message ?? "", TaskTreeItemType.Warning);
                                logger.Warn(LogPrefix.DeviceService,
                                    "NOT COPY: " + destinationItem.Parameter.ItemName + ", status: " +
                                    copyStatus.GeneralItemStatus);
                            }
                        }
                    }
                    else if (destinationItem == null && sourceItem.Type == DBItem.ItemType.matrix)
                    {
                        // log if there is no equivalent matrix in the destination tree.
                        if ((sourceItem.GetUserValueArray()).Any(v => v != "0"))
                            LogResultNoDestination(sourceItem, messageLogger);
                    }
                }
                else if (sourceItem.Parameter.VepsetFlag == ParameterFlag.ProfibusText)
                {
                    ++i;
                    sourceItem = sourceItems[i];
                    var destinationItemtemp = destination.FindDBItem(sourceItem.ItemName);
                    string[] sourceItemUserValueArray = sourceItem.GetUserValueArray();
                    string[] destinationItemUserValueTmp = destinationItemtemp.GetUserValueArray();
                    var canCopyProfibus = CanCopyProfibus(sourceItemUserValueArray, destinationItemUserValueTmp);
                    // The per-index comparison from CanCopyProfibus becomes a status whose CanCopy
                    // decides whether the whole array is written.
                    var copyStatusProfibus = new ParameterCopyStatus(canCopyProfibus);

                    if (copyStatusProfibus.CanCopy())
                    {
                        // The whole user value array is copied in one call; device values are
                        // copied too, but only for Export and Import.
                        destinationItemtemp.Parameter.CopyUserValueArray(sourceItem.Parameter.GetUserValueArray());
                        if (copyOperationType == CopyOperationType.Export || copyOperationType == CopyOperationType.Import)
                            destinationItemtemp.Parameter.CopyDeviceValueArray(sourceItem.GetDeviceValueArray());
                        ++result;
                    }

                    LogResult(copyStatusProfibus, destinationItemtemp, messageLogger);
                }

                // The progress step advances once per loop pass, so a ProfibusText pair counts as
                // a single step.
                if (progress.IncreaseStep())
                {
                    taskHandler.UpdateMajorPercentage(progress.CurrentPercent);
                    taskHandler.UpdatedState();
                }
            }

            return result;
        }

        /// <summary>
        /// Shortens only TEXT parameters, keeping at most ItemLength - 1 characters. Example:
        /// ItemLength 9 turns "ABCDEFGHIJ" into "ABCDEFGH". Other ranges and short enough strings
        /// are returned unchanged. A text parameter with ItemLength 0 makes Substring throw.
        /// </summary>
        public string TruncateValue(string value, Parameter parameter)
        {
            if (parameter.Range != RangeType.TEXT || value.Length <= parameter.ItemLength - 1)
                return value;

            return value.Substring(0, parameter.ItemLength - 1);
        }

        /// <summary>
        /// Writes one user warning and one log warning for each reason, listing its indices after
        /// the item name, such as Name[1,3]. The reason text is looked up by appending the reason
        /// to "message_CopyItemsWarning_".
        /// </summary>
        private void LogResult(ParameterCopyStatus copyStatus, DBItem destDataItem, IMessageLogger messageLogger)
        {
            if (copyStatus.CanLog())
            {
                foreach (var indicesForReason in copyStatus.WarningIndicesReason())
                {
                    var indicesString = string.Join(",", indicesForReason.Value);
                    var message = string.Format(Resources.message_CopyItems, destDataItem?.Parameter.ItemName + "[" + indicesString + "]",
                        Resources.ResourceManager.GetString("message_CopyItemsWarning_" + indicesForReason.Key));
                    messageLogger.AddLogMessage(message, TaskTreeItemType.Warning);
                    logger.Warn(LogPrefix.DeviceService, "NOT COPY: " + destDataItem?.Parameter.ItemName + ", status: " + indicesForReason.Key);
                }
            }
        }

        /// <summary>
        /// Reports a source matrix with no destination counterpart using the NoTargetItem status,
        /// so it uses the same message resource pattern as the other copy warnings.
        /// </summary>
        private void LogResultNoDestination(DBItem sourceDataItem, IMessageLogger messageLogger)
        {
            var copyStatus = new ParameterCopyStatus(CopyItemStatus.NoTargetItem);
            var message = string.Format(Resources.message_CopyItems, sourceDataItem.Parameter.ItemName, Resources.ResourceManager.GetString("message_CopyItemsWarning_" + copyStatus.GeneralItemStatus));
            messageLogger.AddLogMessage(message, TaskTreeItemType.Warning);
            logger.Warn(LogPrefix.DeviceService, "NOT COPY: " + sourceDataItem.Parameter.ItemName + ", status: " + copyStatus.GeneralItemStatus);
        }

        /// <summary>
        /// Uses element 0 of each array as that array's separator. At each index up to the shorter
        /// length, equal strings give NoChanges. Different strings give ALLOW when both split into
        /// the same number of parts, and DifferentValueLength otherwise. Example: separator "|"
        /// with "a|b|c" against "c|d" gives DifferentValueLength. A differing element 0 always
        /// gives ALLOW, since each splits on itself into two parts. An empty array throws.
        /// </summary>
        private CopyItemStatus[] CanCopyProfibus(string[] sourceArray, string[] targetArray)
        {
            var pos = 0;
            var stringSeparator0 = sourceArray[pos];
            var stringSeparator1 = targetArray[pos];
            var canCopyIndices = new List<CopyItemStatus>();
            for (int index = 0; index < sourceArray.Length && index < targetArray.Length; ++index)
            {
                if (sourceArray[index] != targetArray[index])
                {
                    if (targetArray[index].Split(new[] { stringSeparator1 }, StringSplitOptions.None).Length !=
                        sourceArray[index].Split(new[] { stringSeparator0 }, StringSplitOptions.None).Length)
                        canCopyIndices.Add(CopyItemStatus.DifferentValueLength);
                    else
                        canCopyIndices.Add(CopyItemStatus.ALLOW);
                }
                else
                    canCopyIndices.Add(CopyItemStatus.NoChanges);
            }

            return canCopyIndices.ToArray();
        }

        /// <summary>
        /// Skips items whose names start with a logic prefix. For other items, it calls
        /// ConvertDeviceValueArray once for each non-logic OMCIndex value; each call receives the
        /// whole source parameter and no index.
        /// </summary>
        private void CopyAllDeviceValuesExceptLogic(DBItem source, DBItem dest, ParameterCopyStatus paramCopyStatus)
        {
            if (!IsLogicElement(source.ItemName))
            {
                foreach (OMCIndex value in Enum.GetValues(typeof(OMCIndex)))
                {
                    if (!IsLogicEnum(value))
                        dest.Parameter.ConvertDeviceValueArray(source.Parameter, paramCopyStatus);
                }
            }
        }

        /// <summary>
        /// Returns true as soon as any prefix from LogicCodec.LogicElementsPrefixes starts the
        /// name; the comparison is case-sensitive.
        /// </summary>
        public bool IsLogicElement(string itemName)
        {
            foreach (var prefix in LogicCodec.LogicElementsPrefixes)
            {
                if (itemName.StartsWith(prefix))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// A value index counts as logic if it is in LogicConnectionExtendIndices or is
        /// FUNCTION_INDEX; both copy and convert paths use this test.
        /// </summary>
        public bool IsLogicEnum(OMCIndex index)
        {
            return LogicConnectionExtendIndices.Contains(index)
                || index == OMCIndex.FUNCTION_INDEX;
        }

        /// <summary>
        /// Mirrors the device-value variant for user values: logic-prefixed items are skipped, and
        /// each non-logic OMCIndex value triggers one whole-array ConvertUserValueArray call.
        /// </summary>
        private void CopyAllUserValuesExceptLogic(DBItem source, DBItem dest, ParameterCopyStatus paramCopyStatus)
        {
            if (!IsLogicElement(source.ItemName))
            {
                foreach (OMCIndex value in Enum.GetValues(typeof(OMCIndex)))
                {
                    if (!IsLogicEnum(value))
                        dest.Parameter.ConvertUserValueArray(source.Parameter, paramCopyStatus);
                }
            }
        }

        /// <summary>
        /// ORs one bit per index into an int. Example: {0,2,4} gives 1 + 4 + 16 = 21. An empty set
        /// gives 0. C# masks the shift count to five bits, so index 32 sets bit 0 again.
        /// </summary>
        private int CalculateBitmask(HashSet<int> bitIndices)
        {
            int result = 0;
            foreach (var index in bitIndices)
            {
                result |= 1 << index;
            }

            return result;
        }

        /// <summary>
        /// Runs the dependency rule parsing on every group of the destination database.
        /// </summary>
        private void PrepareDestinationToCopy(ParameterDB destination)
        {
            var pgroups = destination.GetGroupList();
            foreach (var pgroup in pgroups)
            {
                PrepareDestinationViewToCopy(pgroup);
            }
        }

        private void PrepareDestinationViewToCopy(PGroup pgroup)
        {
            // The child count is read once before the loop; i is passed by ref, so
            // ParseDependencyRules can move the loop past the children it has handled.
            var count = pgroup.VS_Parameter.ChildItems.Count;
            for (var i = 0; i < count; i++)
            {
                DependencyRuleHelper.ParseDependencyRules(ref i, pgroup);
            }
        }

        private List<string> GetExcludeItems(CopyOperationType copyOperationType)
        {
            // A new list is built on each call, so adding the device-only names never changes the
            // shared static array.
            var excludeItems = new List<string>(CopyExcludeItems);
            if (copyOperationType == CopyOperationType.Device ||
                copyOperationType == CopyOperationType.DeviceLogicConvert ||
                copyOperationType == CopyOperationType.Analysis ||
                copyOperationType == CopyOperationType.Defineval)
            {
                excludeItems.AddRange(CopyExcludeItemsToDevice);
            }

            return excludeItems;
        }

        /// <summary>
        /// Delegates to the overload with the source's range options, range, user values, type and
        /// item length, compared against the destination item.
        /// </summary>
        public ParameterCopyStatus GetCopyItemStatus(DBItem sourceItem, DBItem destinationItem)
        {
            return GetCopyItemStatus(
                sourceItem.RangeOptions,
                sourceItem.Range,
                sourceItem.GetUserValueArray(),
                sourceItem.Type,
                destinationItem,
                sourceItem.Parameter.ItemLength);
        }

        /// <summary>
        /// Converts every visible menu that exists in the destination into the destination
        /// configuration. It skips the VSTitle group and a fixed set of hardware and protocol
        /// items. It then fixes mimic items, copies metadata items and copies the advanced logic
        /// file. The result comes only from ConvertParameters. Exceptions raised after it are not
        /// caught here.
        /// </summary>
        public TaskTreeItemType ConvertAllToAnotherConfig(ParameterDB source, ParameterDB destination, IEnumerable<string> protocolNames, ISingleTaskHandler taskHandler, IMessageLogger messageLogger)
        {
            PrepareDestinationToCopy(destination);

            var itemsToCopy = new List<DBItem>();
            var sourceMenuItems = source.GetAllMenus();

            foreach (var menuItem in sourceMenuItems)
            {
                var destinationGroup = destination.FindPGroup(menuItem.PGroup.VS_Parameter.ItemName);
                if (menuItem.PGroup.IsHidden || destinationGroup == null)
                    continue;
                if (menuItem.PGroup.VS_Parameter.ItemName == "VSTitle")
                    continue;
                var sourceItems = GetItemsToCopy(source, menuItem.PGroup, menuItem);
                // Items named VoltageMeasMode, METInstall, ApplOption or VTType, and any item
                // named in protocolNames, are removed from each group's list.
                var excludeParametersFound = sourceItems.Where((x) => x.ItemName == "VoltageMeasMode"
                || x.ItemName == "METInstall" || x.ItemName == "ApplOption" || x.ItemName == "VTType" || protocolNames.Contains(x.ItemName)).ToArray();
                if (excludeParametersFound.Length > 0)
                {
                    sourceItems.RemoveAll((x) => excludeParametersFound.Contains(x));
                }
                itemsToCopy.AddUnique(sourceItems);
            }

            // Parameters are converted first; the mimic, metadata and advanced logic steps run on
            // the destination afterwards, whatever the conversion result was.
            var typeResult = ConvertParameters(source, destination, taskHandler, messageLogger, CopyOperationType.Convert, itemsToCopy.ToArray());
            FinalizeMimicConversion(source, destination);
            ConvertMetaInfo(source, sourceMenuItems, destination);
            IsagrafCopy(source, destination, messageLogger);

            return typeResult;
        }

        /// <summary>
        /// Acts only when the source has no VS_Mimic_group and the destination has one. Mimic view
        /// 1 gets device value "1", and views 2 to 5 get "-". If the source has SubLocation, its
        /// user value becomes the device value of mimic name 1.
        /// </summary>
        private static void FinalizeMimicConversion(ParameterDB source, ParameterDB destination)
        {
            if (source.FindDBItem("VS_Mimic_group") == null && destination.FindDBItem("VS_Mimic_group") != null)
            {
                for (int i = 1; i <= 5; i++)
                    destination.FindDBItem(DBNames.MimicView(i))?.SetDeviceValue(i == 1 ? "1" : "-", false);
                var subLocation = source.FindDBItem("SubLocation");
                if (subLocation != null)
                    destination.FindDBItem(DBNames.MimicName(1))?.SetDeviceValue(subLocation.GetUserValue(), false);
            }
        }

        /// <summary>
        /// Copies the advanced logic file when both databases have the VS_AdvancedLogic menu; the
        /// copy result is not reported to the caller.
        /// </summary>
        private void IsagrafCopy(ParameterDB source, ParameterDB destination, IMessageLogger messageLogger)
        {
            var sourceAdvancedLogicMenu = source.FindMenu("VS_AdvancedLogic");
            var destinationAdvancedLogicMenu = destination.FindMenu("VS_AdvancedLogic");
            if (sourceAdvancedLogicMenu != null && destinationAdvancedLogicMenu != null)
                copyService.Copy(source, destination, messageLogger);
        }

        /// <summary>
        /// Copies metadata items into the destination. Keys mapping to the same metadata value form
        /// a group, and the first key found in list order is used. The first pass looks among each
        /// visible menu's direct children, creates or updates the destination item and inserts it
        /// under the matching group at the same child position. The second pass looks across the
        /// whole source database and only updates properties. The destination metadata is then
        /// refreshed from the database.
        /// </summary>
        private static void ConvertMetaInfo(ParameterDB source, List<DBMenuItem> menuItems, ParameterDB destination)
        {
            var metainfoList = MetadataInfo.MetainfoKeys
                .Where(k => (k.Value == MetadataItems.PROJECT_FILE_VERSION.GetAttributeOfType<DescriptionAttribute>().Description ||
                             k.Value == MetadataItems.DEVICE_SYSTEM.GetAttributeOfType<DescriptionAttribute>().Description ||
                             k.Value == MetadataItems.DEVICE_MAIN.GetAttributeOfType<DescriptionAttribute>().Description ||
                             k.Value == MetadataItems.DEVICE_CUBICLE_BUS.GetAttributeOfType<DescriptionAttribute>().Description))
                .ToList();

            // Gets or creates the destination item with the source item's name. It relinks the
            // parent to the destination item of the same name when one exists, and copies access
            // rights, range, length and description. The source user value at index 0 becomes the
            // new device value.
            DBItem ObtainAndCopyProperties(KeyValuePair<string, Tuple<DBItem, int>> metainfoEntry)
            {
                var sourceDBItem = destination.ObtainDBItem(metainfoEntry.Value.Item1.ItemName);
                if (metainfoEntry.Value.Item1.Parent != null)
                {
                    var metainfoParent = destination.FindDBItem(metainfoEntry.Value.Item1.Parent.ItemName);
                    if (metainfoParent != null)
                        sourceDBItem.Parameter.Parent = metainfoParent.Parameter;
                }
                sourceDBItem.ReadAccess = metainfoEntry.Value.Item1.ReadAccess;
                sourceDBItem.WriteAccess = metainfoEntry.Value.Item1.WriteAccess;
                sourceDBItem.ClearAccess = metainfoEntry.Value.Item1.ClearAccess;
                sourceDBItem.RangeOptions = metainfoEntry.Value.Item1.RangeOptions;
                sourceDBItem.Range = metainfoEntry.Value.Item1.Range;
                sourceDBItem.Length = metainfoEntry.Value.Item1.Length;
                sourceDBItem.Description = metainfoEntry.Value.Item1.Description;
                sourceDBItem.SetDeviceValue(0, metainfoEntry.Value.Item1.GetUserValue(0), false);
                return sourceDBItem;
            }

            // These names are added after the filter with themselves as values, so each forms its
            // own group.
            metainfoList.Add(new KeyValuePair<string, string>("P5_Lorvenia_Flag", "P5_Lorvenia_Flag"));
            metainfoList.Add(new KeyValuePair<string, string>("DeviceID", "DeviceID"));
            metainfoList.Add(new KeyValuePair<string, string>("SerNo", "SerNo"));

            foreach (var menuItem in menuItems)
            {
                var destinationGroup = destination.FindPGroup(menuItem.PGroup.VS_Parameter.ItemName);
                if (menuItem.PGroup.IsHidden || destinationGroup == null)
                    continue;
                var metainfoForOperationDictionary = new Dictionary<string, Tuple<DBItem, int>>();

                // For each metadata value, the first key in list order that is a direct child of
                // the menu item wins, and its child index is kept for insertion.
                foreach (var metainfoGroupKey in metainfoList.GroupBy((x) => x.Value))
                {
                    if (!metainfoForOperationDictionary.ContainsKey(metainfoGroupKey.Key))
                    {
                        foreach (var metainfoName in metainfoGroupKey)
                        {
                            var itemToCopy = menuItem.VS_DBItem.GetChild(metainfoName.Key);
                            if (itemToCopy != null)
                            {
                                metainfoForOperationDictionary.Add(metainfoGroupKey.Key, new Tuple<DBItem, int>(itemToCopy, menuItem.VS_DBItem.GetChildIndex(itemToCopy)));
                                break;
                            }
                        }
                    }
                }

                foreach (var metainfoEntry in metainfoForOperationDictionary)
                {
                    var destinationDBItem = ObtainAndCopyProperties(metainfoEntry);
                    var destinationCommObject = destinationGroup.VS_Parameter.CommObject as DBItem;
                    // The item is inserted only when the destination group's CommObject lacks a
                    // child of that name; a null CommObject inserts nothing. SubLocation is never
                    // inserted under mimic 1.
                    if (destinationCommObject?.GetChild(destinationDBItem.ItemName) == null)
                    {
                        if (!(destinationCommObject?.ItemName == VSNames.VSMimic(1) && destinationDBItem.ItemName == "SubLocation"))
                        {
                            destinationCommObject?.InsertChild(metainfoEntry.Value.Item2, destinationDBItem);
                        }
                    }
                }
            }
            // The second pass searches the whole source database; the index 0 stored here is never
            // read, because ObtainAndCopyProperties uses only the item.
            var metainfoForOperationDictionary1 = new Dictionary<string, Tuple<DBItem, int>>();

            foreach (var metainfoGroupKey in metainfoList.GroupBy((x) => x.Value))
            {
                if (!metainfoForOperationDictionary1.ContainsKey(metainfoGroupKey.Key))
                {
                    foreach (var metainfoName in metainfoGroupKey)
                    {
                        var itemToCopy = source.FindDBItem(metainfoName.Key);
                        if (itemToCopy != null)
                        {
                            metainfoForOperationDictionary1.Add(metainfoGroupKey.Key, new Tuple<DBItem, int>(itemToCopy, 0));
                            break;
                        }
                    }
                }
            }

            foreach (var metainfoEntry in metainfoForOperationDictionary1)
            {
                ObtainAndCopyProperties(metainfoEntry);
            }

            // Runs last, after all metadata items have been created or updated.
            destination.UpdateMetainfoFromDB();
        }

        /// <summary>
        /// Converts each source item into its same-named destination item. It returns Error on any
        /// exception, Warning when any item converted with a warning or was counted as a warning,
        /// and Success otherwise. copyResult counts converted items for the success message, and
        /// result counts warnings.
        /// </summary>
        private TaskTreeItemType ConvertParameters(ParameterDB source, ParameterDB destination, ISingleTaskHandler taskHandler, IMessageLogger messageLogger, CopyOperationType copyOperationType, DBItem[] sourceItems)
        {
            int result = 0;
            int copyResult = 0;
            try
            {
                // Reports each reason with its indices. The index list is left out when the only
                // index is 0, so [0] shows just the name and [1,3] shows Name[1,3].
                // ConvertedWithWarning uses the warning text and logs as CONVERT; any other reason
                // logs as NOT CONVERT. Without per-index reasons, the general status is reported
                // if it has a value.
                void LogMessage(ParameterCopyStatus copyStatus, DBItem destDataItem)
                {
                    if (copyStatus.CanLog())
                    {
                        var indicesForReasons = copyStatus.WarningIndicesReason();
                        if (indicesForReasons.Any())
                        {
                            foreach (var indicesForReason in indicesForReasons)
                            {
                                var indicesString = string.Join(",", indicesForReason.Value);
                                var isWarning = indicesForReason.Key == CopyItemStatus.ConvertedWithWarning;
                                messageLogger.AddLogMessage(string.Format(isWarning ? Resources.message_ConvertItemsWarning : Resources.message_ConvertItems, indicesForReason.Value.Length == 1 && indicesForReason.Value[0] == 0 ? destDataItem.Parameter.ItemName : destDataItem.Parameter.ItemName + "[" + indicesString + "]",
                                    Resources.ResourceManager.GetString("message_CopyItemsWarning_" + indicesForReason.Key)), TaskTreeItemType.Warning);
                                logger.Warn(LogPrefix.DeviceService, (isWarning ? "" : "NOT") + " CONVERT: " + destDataItem.Parameter.ItemName + "[" + indicesString + "], status: " + indicesForReason.Key);
                            }
                        }
                        else
                        {
                            if (copyStatus.GeneralItemStatus.HasValue)
                            {
                                bool isWarning = copyStatus.GeneralItemStatus == CopyItemStatus.ConvertedWithWarning;
                                messageLogger.AddLogMessage(string.Format(isWarning ? Resources.message_ConvertItemsWarning : Resources.message_ConvertItems,
                                    destDataItem.Parameter.ItemName, Resources.ResourceManager.GetString("message_CopyItemsWarning_" + copyStatus.GeneralItemStatus)), TaskTreeItemType.Warning);
                                logger.Warn(LogPrefix.DeviceService, (isWarning ? "" : "NOT") + " CONVERT: " + destDataItem.Parameter.ItemName + ", status: " + copyStatus.GeneralItemStatus);
                            }
                        }
                    }
                }

                // Compatibility is checked between the destination and the database of the first
                // source item. An empty item array makes First throw, which ends in Error. The two
                // out flags limit which OMC value indices are converted below.
                var sourceIsLogicCompatible = LogicCodec.IsLogicCompatible(destination, sourceItems.First()?.ParameterDB, out var isLogicOMCsCompatible, out var isPowerLogicCompatible);
                var progress = new ProgressCalculator(sourceItems.Length, 1, 99);
                var excludeItems = this.GetExcludeItems(copyOperationType);

                foreach (var sourceItem in sourceItems)
                {
                    if (!sourceItem.IsLiteral && !excludeItems.Contains(sourceItem.ItemName))
                    {
                        var destinationItem = destination.FindDBItem(sourceItem.ItemName);
                        if (destinationItem != null && !destinationItem.Parameter.IsLiteral)
                        {
                            var copyStatus = GetConvertItemStatus(sourceItem, destinationItem);
                            if (copyStatus.CanCopyOrNoChanges())
                            {
                                if (copyStatus.CanCopy())
                                {
                                    // Logic elements are converted only when the databases are
                                    // logic compatible; other items are always converted.
                                    if (sourceIsLogicCompatible || !IsLogicElement(sourceItem.ItemName))
                                    {
                                        bool? result2 = null;
                                        // Matrix items are converted one OMC value index at a
                                        // time. Logic indices are skipped without logic
                                        // compatibility. Indices 16 and above are skipped without
                                        // OMC compatibility, and 19 and above without power logic
                                        // compatibility. result2 keeps only the last converted
                                        // index's return.
                                        if (destinationItem.Type == DBItem.ItemType.matrix)
                                        {
                                            foreach (OMCIndex value in Enum.GetValues(typeof(OMCIndex)))
                                            {
                                                if (!sourceIsLogicCompatible && IsLogicEnum(value))
                                                    continue;
                                                int index = (int)value;
                                                if (!isLogicOMCsCompatible && index >= 16)
                                                    continue;
                                                if (!isPowerLogicCompatible && index >= 19)
                                                    continue;
                                                result2 = destinationItem.Parameter.ConvertUserValue(sourceItem.Parameter, index);
                                            }
                                        }
                                        else
                                            result2 = destinationItem.Parameter.ConvertUserValueArray(sourceItem.Parameter, copyStatus);
                                        // A true return from the conversion is treated as
                                        // converted with a warning and counted in result.
                                        if (result2.GetValueOrDefault())
                                        {
                                            LogMessage(new ParameterCopyStatus(CopyItemStatus.ConvertedWithWarning), destinationItem);
                                            ++result;
                                        }

                                        logger.Debug(LogPrefix.Service, "DeviceService.ConvertParameters() - convert: " + sourceItem.ItemName);
                                        ++copyResult;
                                    }
                                }

                                // Device values are converted for every item that passed the
                                // status check, including unchanged items and logic items skipped
                                // above.
                                if (destinationItem.Parameter.ConvertDeviceValueArray(copyStatus) == true)
                                {
                                    LogMessage(new ParameterCopyStatus(CopyItemStatus.ConvertedWithWarning), destinationItem);
                                    ++result;
                                }

                                // After the conversion warnings, the item's own status warnings
                                // are reported too.
                                LogMessage(copyStatus, destinationItem);
                            }
                            else
                            {
                                LogMessage(copyStatus, destinationItem);
                                // A blocked item raises the result to Warning only when its status
                                // counts as a conversion warning.
                                if (copyStatus.ConvertWarningStatus())
                                    ++result;
                            }
                        }
                    }

                    // Progress advances once per source item, including skipped ones.
                    if (progress.IncreaseStep())
                    {
                        taskHandler.UpdateMajorPercentage(progress.CurrentPercent);
                        taskHandler.UpdatedState();
                    }
                }

                // Runs after all items are converted and inside the try, so a failure here also
                // returns Error.
                this.RecalculateOmcParameters(source, destination, sourceItems);
                var messageToDisplay = Resources.message_ConvertItemsToFileSucceed;
                messageLogger.AddLogMessage(string.Format(messageToDisplay, copyResult), TaskTreeItemType.Info);
            }
            catch (Exception ex)
            {
                this.logger.Error(LogPrefix.DeviceService, "DeviceService.ConvertParameters() failed.", ex);
                var messageToDisplay = Resources.message_ConvertItemsFailed;
                messageLogger.AddLogMessage(messageToDisplay, TaskTreeItemType.Error);
                return TaskTreeItemType.Error;
            }
            return result > 0 ? TaskTreeItemType.Warning : TaskTreeItemType.Success;
        }

        /// <summary>
        /// Reprocesses only source items whose names start with OMC_. The definition differences
        /// are computed once and applied to each such item that exists in the destination.
        /// </summary>
        private void RecalculateOmcParameters(ParameterDB source, ParameterDB destination, DBItem[] sourceItems)
        {
            var omcSourceItems = sourceItems.Where(x => x.ItemName != null && x.ItemName.StartsWith(OmcPrefix)).ToArray();
            if (omcSourceItems.Any())
            {
                var differences = this.PrepareOmcDefinitionDifferences(source, destination);
                if (differences.Count > 0)
                {
                    foreach (var item in omcSourceItems)
                    {
                        var destinationItem = destination.FindDBItem(item.ItemName);
                        if (destinationItem != null)
                            this.RecalculateOmcParameter(item, destinationItem, differences);
                    }
                }
            }
        }

        /// <summary>
        /// Each difference pairs a source and a destination definition, each giving an element
        /// index and a bit index. If the source bit is set, it is cleared in the destination user
        /// value at the source element index. The destination bit then follows the source bit at
        /// the destination element index, in both user and device values. Example: definitions
        /// (2,3) and (4,0) with source value 9 at index 2 give "1" at index 2, and 6 at index 4
        /// becomes 7.
        /// </summary>
        private void RecalculateOmcParameter(DBItem sourceItem, DBItem destinationItem, List<Tuple<Parameter, Parameter>> omcDefinitionDifferences)
        {
            foreach (var difference in omcDefinitionDifferences)
            {
                int sourceElementIdx;
                int sourceBitIdx;
                int destinationElementIdx;
                int destinationBitIdx;
                // The single & runs both GetIndexes calls, so both definitions are parsed and
                // warned about even when the first fails.
                if (this.GetIndexes(difference.Item1, out sourceElementIdx, out sourceBitIdx) & this.GetIndexes(difference.Item2, out destinationElementIdx, out destinationBitIdx))
                {
                    string sourceElementValue = null;
                    int sourceElementValueValue;
                    // A value that does not parse stays 0, so the bit is treated as clear and
                    // nothing is written at the source element index.
                    int.TryParse(sourceItem.GetUserValue(sourceElementIdx), out sourceElementValueValue);
                    var bitmask = 1 << sourceBitIdx;
                    var bitValue = sourceElementValueValue & bitmask;
                    if (bitValue > 0)
                    {
                        sourceElementValue = (sourceElementValueValue & (~bitmask)).ToString();
                        destinationItem.SetUserValue(sourceElementIdx, sourceElementValue);
                    }

                    int destinationElementValue;
                    // When both definitions share an element index, this read sees the value just
                    // written above, so the bit is set again in the same value.
                    int.TryParse(destinationItem.GetUserValue(destinationElementIdx), out destinationElementValue);
                    var destinationBitmask = 1 << destinationBitIdx;
                    var destinationElementValueString = (bitValue > 0 ? destinationElementValue | destinationBitmask : destinationElementValue & (~destinationBitmask)).ToString();
                    destinationItem.SetUserValue(destinationElementIdx, destinationElementValueString);
                    destinationItem.SetDeviceValue(destinationElementIdx, destinationElementValueString, false);
                    // The cleared value is also written as a device value at the source element
                    // index, but only when that index differs from the destination index.
                    if (bitValue > 0 && sourceElementIdx != destinationElementIdx)
                        destinationItem.SetDeviceValue(sourceElementIdx, sourceElementValue, false);
                }
            }
        }

        /// <summary>
        /// Reads the element index from user value 1 and the bit index from user value 2. The
        /// single &amp; makes both parses run, so both out values are always assigned. A warning is
        /// logged if either is not numeric.
        /// </summary>
        private bool GetIndexes(Parameter parameter, out int elementIdx, out int bitIdx)
        {
            var result = int.TryParse(parameter.GetUserValue(1), out elementIdx) & int.TryParse(parameter.GetUserValue(2), out bitIdx);
            if (!result)
                this.logger.Warn(LogPrefix.DeviceService, "DeviceService.GetIndexes  Non-numeric index, parameter: " + parameter.ItemName);
            return result;
        }

        /// <summary>
        /// For each source menu, scans all descendants in order. Items after a MatrixDefElement and
        /// flagged VS_NOT_EXIST become candidates, and the scan of that menu stops at the first
        /// ActiveUserLogicElement. A candidate is paired with its same-named destination item when
        /// that item exists and HasChanges against the source user values.
        /// </summary>
        private List<Tuple<Parameter, Parameter>> PrepareOmcDefinitionDifferences(ParameterDB source, ParameterDB destination)
        {
            var differences = new List<Tuple<Parameter, Parameter>>();
            var sourceMenuItems = source.GetAllMenus();
            foreach (var menuItem in sourceMenuItems)
            {
                // Reset for each menu, so a definition element in one menu does not mark items in
                // the next.
                bool omcElement = false;
                var items = menuItem.VS_DBItem.GetAllChildren();
                for (var index = 0; index < items.Count; index++)
                {
                    var item = items[index];
                    if (item.VepsetFlag == ParameterFlag.MatrixDefElement)
                        omcElement = true;
                    else if (item.VepsetFlag == ParameterFlag.ActiveUserLogicElement)
                        break;
                    else if (omcElement && item.VepsetFlag == ParameterFlag.VS_NOT_EXIST)
                    {
                        var destinationItem = destination.FindDBItem(item.ItemName);
                        if (destinationItem != null && destinationItem.Parameter.HasChanges(item.GetUserValueArray()))
                            differences.Add(new Tuple<Parameter, Parameter>(item.Parameter, destinationItem.Parameter));
                    }
                }
            }

            return differences;
        }
    }
}
