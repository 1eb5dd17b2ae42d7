/*
 * Applies a prepared list of parameter differences, carried by SynchronizationMetadata, to a
 * destination configuration database. User values are written into the destination, and unless the
 * sync is file-to-file, device values are also written: into the source database's parameter for
 * file-to-device, and into the destination parameter itself for device-to-file.
 * SynchronizeParameters is the public entry point and runs six passes in a fixed order: plain
 * parameters, non-block matrices, the block matrix, Profibus lists, IEC 103 data configuration and
 * ArcAEM tables. Each pass selects its own entry types from the shared Parameters list, steps one
 * shared ProgressCalculator and reports through the metadata's TaskHandler. Matrix passes first
 * rebuild a signal-to-bit layout from the destination group's DBItem tree and then set or clear
 * single bits with SetBit.
 */
using DataModel.G5.Matrix;
using DataModel.IEC103;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Services.Domain.Synchronization;
using VelraBex.Services.Domain.Synchronization.Matrix;
using VelraBex.Services.Interfaces;
using log4net;
using RelayCom.VepsetStack;
using RelayCom.VS4Codecs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using VelraBex.Infrastructure.Services;

namespace VelraBex.Services
{
    public class SynchronizationService : ISynchronizationService, IService
    {
        private ILogger logger;
        /// <summary>
        /// A user value equal to this string in the output-level list marks the start of the next
        /// output set rather than naming a signal; see GetOutputMatrixSignalInformationList.
        /// </summary>
        private const string OUTPUT_SEPARATOR = "1";

        /// <summary>
        /// Built once in the constructor and used only by SynchronizeSimpleParameter, to decide
        /// whether a value may be copied and to truncate it to the target parameter.
        /// </summary>
        private DeviceService deviceService;

        /// <summary>
        /// The service owns its DeviceService instance, giving it the same logger and the supplied
        /// copy service.
        /// </summary>
        public SynchronizationService(ILogger logger, IIsagrafCopyService copyService)
        {
            this.logger = logger;
            this.deviceService = new DeviceService(this.logger, copyService);
        }

        public void SynchronizeParameters(SynchronizationMetadata synchronizationMetadata)
        {
            // The calculator is sized by the count of all entries, whatever their type. Each pass
            // below steps it once per entry it visits.
            ProgressCalculator progressCalculator = new ProgressCalculator(synchronizationMetadata.Parameters.Count, 1, 80);

            // The passes run strictly in this order. Only some of them catch exceptions per entry,
            // so an exception that escapes one pass ends the whole call and later passes do not
            // run.
            this.SynchronizeBasicParameters(synchronizationMetadata, progressCalculator);

            this.SynchronizeBasicMatrices(synchronizationMetadata, progressCalculator);

            // The block matrix is handled as a single parsed object. All Block entries are applied
            // to it first and then encoded back in one step, unlike the per-bit updates of the
            // other matrix kinds.
            this.SynchronizeBlockMatrix(synchronizationMetadata, progressCalculator);

            this.SynchronizeProfibusParameters(synchronizationMetadata, progressCalculator);

            this.SynchronizeIec103DataConfigParameters(synchronizationMetadata, progressCalculator);

            this.SynchronizeArcAemParameters(synchronizationMetadata, progressCalculator);
        }

        /// <summary>
        /// Walks the ArcAEM table entries and hands each one to SynchronizeArcAemTableParameter. An
        /// entry whose item name has no parameter in the destination is skipped without a message.
        /// </summary>
        private void SynchronizeArcAemParameters(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            IEnumerable<SynchronizedArcAemTableParameter> arcaemParameterList = synchronizationMetadata.Parameters.OfType<SynchronizedArcAemTableParameter>();

            foreach (var item in arcaemParameterList)
            {
                // Progress is stepped before the lookup, so skipped and failing entries still
                // advance the percentage.
                CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                try
                {
                    var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(item.MapConfigParameter.ItemName);
                    if (destinationParameter != null)
                    {
                        if (item is SynchronizedArcAemTableParameter arcAemTableParameter)
                        {
                            this.SynchronizeArcAemTableParameter(synchronizationMetadata, destinationParameter, arcAemTableParameter);
                        }
                        else
                        {
                            this.logger.Warn(Infrastructure.Enums.LogPrefix.Services, $"SynchronizeService.SynchronizeBasicParameter(), unsupported parameter type: {synchronizationMetadata.GetType().ToString()}");
                        }
                    }
                }
                catch (Exception ex)
                {
                    this.logger.Error(Infrastructure.Enums.LogPrefix.Services, "SynchronizeService.SynchronizeBasicParameters()", ex);
                    synchronizationMetadata.TaskHandler.AddMessage(string.Format(Properties.Resources.message_CannotSynchronizeBasicParameter, item.ItemName));
                }
            }
        }

        /// <summary>
        /// Copies IEC 103 data-configuration rows. Source values are first filtered against the
        /// options that the destination group actually offers, and then the filtered array is
        /// written into the fixed protocol-configuration parameter.
        /// </summary>
        private void SynchronizeIec103DataConfigParameters(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            IEnumerable<SynchronizedIec103DataConfigParameter> dataConfigParameterList = synchronizationMetadata.Parameters.OfType<SynchronizedIec103DataConfigParameter>();

            foreach (var item in dataConfigParameterList)
            {
                CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                // The entry's name identifies a parameter group, not a single parameter. A missing
                // group skips the entry silently.
                var destinationParameterNode = synchronizationMetadata.DestinationConfigurationDatabase.FindPGroup(item.ItemName);
                if (destinationParameterNode == null)
                {
                    continue;
                }
                var iec103Handler = new Iec103Codec();
                // Nothing here catches exceptions, so a missing parameter stops this pass
                // and every later pass.
                var parameterList = destinationParameterNode.VS_Parameter.ChildItems;
                // The selectable options are read from the destination group's child items. As a
                // result, validity is judged against the destination device's option list.
                var destinationIec103OptionList = iec103Handler.ParseSelectableItems(parameterList);
                // Returns only the source values that are valid for the destination. A shorter
                // array than item.Values means some rows were dropped.
                var validSourceValueArray = iec103Handler.GetValidUserValues(item.Values, destinationIec103OptionList);
                // A length mismatch produces one general message for the whole set. When the
                // lengths are equal, each row is compared in the loop below. Either way, the
                // filtered array is still copied afterwards.
                if (validSourceValueArray.Length != item.Values.Length)
                {
                    synchronizationMetadata.TaskHandler.AddMessage(Properties.Resources.message_SynchronizationDataConfigNotAllCopied);
                    synchronizationMetadata.HasErrors = true;
                }
                else
                {
                    for (int i = 0; i < validSourceValueArray.Length; i++)
                    {
                        if (validSourceValueArray[i] != item.Values[i])
                        {
                            // The row number is zero-padded to three digits, so row 7 is reported
                            // as "007".
                            synchronizationMetadata.TaskHandler.AddMessage(String.Format(Properties.Resources.message_SynchronizationDataConfigNotCopiedRow, i.ToString("D3")));
                            synchronizationMetadata.HasErrors = true;
                        }
                    }
                }
                // The target is the fixed protocol-configuration parameter rather than a parameter
                // named after the entry, so every data-config entry writes to the same place.
                var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(Iec103Constants.PROT_CONF_NAME);
                destinationParameter.CopyUserValueArray(validSourceValueArray);
                if (!synchronizationMetadata.IsFile2FileSync)
                {
                    // For device-to-file, the destination's device values receive the unfiltered
                    // item.Values. Otherwise, the source parameter's device values receive the
                    // filtered array.
                    if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
                    {
                        destinationParameter.CopyDeviceValueArray(item.Values);
                    }
                    else
                    {
                        var sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(Iec103Constants.PROT_CONF_NAME);
                        sourceParameter.CopyDeviceValueArray(validSourceValueArray);
                    }
                }
            }
        }

        /// <summary>
        /// Writes Profibus list entries into the destination's list parameter. Only destinations
        /// whose CommObject is a DBItem are handled; anything else is skipped with no message.
        /// </summary>
        private void SynchronizeProfibusParameters(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            IEnumerable<SynchronizedProfibusParameter> profibusParameterList = synchronizationMetadata.Parameters.OfType<SynchronizedProfibusParameter>();

            foreach (var item in profibusParameterList)
            {
                CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(item.ItemName);
                if (destinationParameter?.CommObject is DBItem dbItem)
                {
                    // The checker is built from the destination's current list and from all
                    // entries to be copied. It decides per entry whether the target slot may be
                    // overwritten.
                    ProfibusCopyRuleChecker profibusCopyRuleChecker = new ProfibusCopyRuleChecker(ProfibusListCodec.ParseNewList(dbItem), item.EntryParameters);

                    // The entries' order matters, because each successful copy updates the
                    // checker's state before the next entry is checked.
                    foreach (SynchronizedProfibusEntryParameter entryParameter in item.EntryParameters)
                    {
                        if (profibusCopyRuleChecker.CanCopy(entryParameter))
                        {
                            // itemNo 0: type
                            // itemNo 1: group number
                            // itemNo 2: entry name

                            int setIndex = 3;

                            // Worked example: an entry with a parsed offset of 5 is written to
                            // value index 8, past the three header values.
                            int calculatedIndex = entryParameter.GetParsedOffset() + setIndex;

                            destinationParameter.SetUserValue(calculatedIndex, entryParameter.Value);

                            if (!synchronizationMetadata.IsFile2FileSync)
                            {
                                if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
                                {
                                    destinationParameter.SetDeviceValue(calculatedIndex, entryParameter.Value, false);
                                }
                                else
                                {
                                    // A missing source parameter skips only the device-side write.
                                    // The user value has already been set.
                                    var sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(item.ItemName);
                                    sourceParameter?.SetDeviceValue(calculatedIndex, entryParameter.Value, false);
                                }
                            }

                            // Recording the copy keeps later CanCopy answers consistent with
                            // entries already written in this loop.
                            profibusCopyRuleChecker.UpdateStatusAfterCopy(entryParameter);
                        }
                        else
                        {
                            // A refused entry is reported with the destination's translated
                            // description and the raw offset, not the computed index, and marks
                            // the whole sync as having errors.
                            synchronizationMetadata.TaskHandler.AddMessage(string.Format(Properties.Resources.message_SynchronizationProfibusParameterReserved, destinationParameter.TranslatedDescription, entryParameter.Offset));
                            synchronizationMetadata.HasErrors = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Applies every Block-type matrix entry to one parsed BlockMatrix and then encodes it
        /// back. Only the first entry's group name is used, so all Block entries are taken to live
        /// on the same tab.
        /// </summary>
        private void SynchronizeBlockMatrix(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            List<SynchronizedMatrixParameter> synchronizedMatrixList = synchronizationMetadata.Parameters.OfType<SynchronizedMatrixParameter>().Where(p => p.MatrixType == Infrastructure.Enums.MatrixType.Block).ToList();

            if (synchronizedMatrixList.Count > 0)
            {
                var blockMatrixTabName = synchronizedMatrixList.First().GroupName;

                // If the group does not parse as a BlockMatrix, nothing is applied and no progress
                // steps are taken for these entries.
                if (GetMatrix(synchronizationMetadata.DestinationConfigurationDatabase, blockMatrixTabName) is BlockMatrix destinationBlockMatrix)
                {
                    try
                    {
                        foreach (var matrixParameter in synchronizedMatrixList)
                        {
                            this.CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                            this.SynchronizeBlockMatrixParameter(synchronizationMetadata, destinationBlockMatrix, matrixParameter);
                        }

                        // The encode step runs only when the destination database is a
                        // ParameterDB. Its last argument is true for device-to-file and false
                        // otherwise.
                        if (synchronizationMetadata.DestinationConfigurationDatabase is ParameterDB destinationParameterDB)
                        {
                            LowMatrixCodec.EncodeBlockMatrix(destinationBlockMatrix, destinationParameterDB.Device.GetHLDevice(), synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile);
                        }
                    }
                    catch (Exception ex)
                    {
                        // An exception stops the remaining Block entries and skips the encode. It
                        // is only logged: no task message is added and HasErrors is not set.
                        this.logger.Error(Infrastructure.Enums.LogPrefix.Services, "SynchronizeService.SynchronizeBlockMatrix()", ex);
                    }
                    finally
                    {
                        // Runs even after a failure, so the handlers attached to the parsed matrix
                        // are removed on every path.
                        destinationBlockMatrix.RemoveEventHandlers();
                    }
                }
            }
        }

        /// <summary>
        /// Adds or removes one connection in the block matrix. A connection is a tuple of the row's
        /// position in RowItems and the channel's position in BlockableChannels. Rows are found by
        /// InputSignalName, and channels by the channel number parsed from OutputSignalName.
        /// </summary>
        private void SynchronizeBlockMatrixParameter(SynchronizationMetadata synchronizationMetadata, BlockMatrix blockMatrix, SynchronizedMatrixParameter matrixParameter)
        {
            // If no row has this name, IndexOf returns -1 and no stored connection will match that
            // row.
            var rowItem = blockMatrix.RowItems.Find(p => p.ItemName == matrixParameter.InputSignalName);
            int rowIndex = blockMatrix.RowItems.IndexOf(rowItem);
            // An output name that is not an integer is ignored, with no change and no message.
            if (int.TryParse(matrixParameter.OutputSignalName, out int channelIndex))
            {
                var channel = blockMatrix.BlockableChannels.Find(p => p.ChnNro == channelIndex);
                int channelIdx = blockMatrix.BlockableChannels.IndexOf(channel);
                // The match uses list positions, not the channel number. SingleOrDefault throws if
                // the same row/channel pair is stored twice; that exception is caught by the
                // caller.
                var connection = blockMatrix.Connections.SingleOrDefault(p => p.Item1 == rowIndex && p.Item2 == channelIdx);

                if (connection != null)
                {
                    // An existing connection with Active or any other connected type is left as it
                    // is. Only NoConnection removes it.
                    if (matrixParameter.ConnectionType == Infrastructure.Enums.Comparison.MatrixConnectionType.NoConnection)
                    {
                        blockMatrix.Connections.Remove(connection);
                        // A channel stays in use while any other row still connects to it. The
                        // ChannelsInUse count drops only when the last connection to the channel
                        // is removed.
                        channel.InUse = blockMatrix.Connections.Any(p => p.Item2 == channelIdx);
                        if (!channel.InUse)
                        {
                            blockMatrix.ChannelsInUse--;
                        }
                    }
                }
                else if (matrixParameter.ConnectionType == MatrixConnectionType.Active)
                {
                    // A channel that is already in use needs no new slot, so only a first
                    // connection to a channel counts against the limit.
                    if (!channel.InUse)
                    {
                        // At most 32 channels may be in use. Example: at 31 the count becomes 32
                        // and the connection is added, but the next new channel at 32 is refused.
                        if (blockMatrix.ChannelsInUse < 32)
                        {
                            blockMatrix.ChannelsInUse++;
                        }
                        else
                        {
                            // A refused connection leaves the matrix unchanged and flags the sync,
                            // and the method returns before adding anything.
                            synchronizationMetadata.TaskHandler.AddMessage(Properties.Resources.message_SynchronizeBlockMatrix_UsingChannelExceedLimit);
                            synchronizationMetadata.HasErrors = true;
                            return;
                        }
                        channel.InUse = true;
                    }
                    connection = new Tuple<int, int>(rowIndex, channelIdx);
                    blockMatrix.Connections.Add(connection);
                }
            }
        }

        /// <summary>
        /// Shared by all passes. The task handler's percentage and state are pushed only when
        /// IncreaseStep returns true, not on every step.
        /// </summary>
        private void CalculatorIncreaseStep(ProgressCalculator calculator, DataModel.ISingleTaskHandler taskHandler)
        {
            if (calculator.IncreaseStep())
            {
                taskHandler.UpdateMajorPercentage(calculator.CurrentPercent);
                taskHandler.UpdatedState();
            }
        }

        /// <summary>
        /// Parses the group's DBItem into a matrix object. The parameter database must also be a
        /// device-level IParameterDB for the parse to receive it, and the out value of the parse is
        /// discarded.
        /// </summary>
        private static LowMatrix GetMatrix(DataModel.G5.IParameterDB parameterDb, string groupName)
        {
            var parameterDbGroup = parameterDb.FindPGroup(groupName);
            var deviceParameterDb = parameterDb as RelayCom.VepsetStack.IParameterDB;
            var deviceItem = parameterDbGroup.VS_Parameter.CommObject as DBItem;

            return LowMatrixCodec.ParseMatrix(deviceParameterDb, deviceItem, 0, out _, false);
        }

        /// <summary>
        /// Handles every matrix entry that is not Block type. Output matrices have separate
        /// unlatched and latched words, and every other type, including AutoRecloser, goes through
        /// the normal single-word path.
        /// </summary>
        private void SynchronizeBasicMatrices(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            var matrixParameterList = synchronizationMetadata.Parameters.OfType<SynchronizedMatrixParameter>().Where(p => p.MatrixType != Infrastructure.Enums.MatrixType.Block);

            foreach (var item in matrixParameterList)
            {
                CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                try
                {
                    if (item.MatrixType == Infrastructure.Enums.MatrixType.Output)
                    {
                        this.SynchronizeOutputMatrixParameter(synchronizationMetadata, item);
                    }
                    else
                    {
                        this.SynchronizeNormalMatrixParameter(synchronizationMetadata, item);
                    }
                }
                catch (Exception ex)
                {
                    this.logger.Error(Infrastructure.Enums.LogPrefix.Services, "SynchronizeService.SynchronizeBasicMatrices()", ex);
                }
            }
        }

        /// <summary>
        /// Finds the bit layout for the entry's matrix group and, if the entry's output signal
        /// appears in it, updates that bit.
        /// </summary>
        private void SynchronizeNormalMatrixParameter(SynchronizationMetadata synchronizationMetadata, SynchronizedMatrixParameter matrixParameter)
        {
            // AutoRecloser groups use a fixed layout with one word and sequential bits. Other
            // groups carry word and bit positions in each child item.
            var matrixSignalInformationList = matrixParameter.MatrixType == Infrastructure.Enums.MatrixType.AutoRecloser
                ? GetAutoRecloserMatrixSignalInformationList(synchronizationMetadata.DestinationConfigurationDatabase, matrixParameter.GroupName)
                : GetNormalMatrixSignalInformationList(synchronizationMetadata.DestinationConfigurationDatabase, matrixParameter.GroupName);

            // The layout is matched by OutputSignalName. An unknown output does nothing, and
            // duplicate names make SingleOrDefault throw, which the caller catches.
            var signalInformation = matrixSignalInformationList?.SingleOrDefault(p => p.SignalName == matrixParameter.OutputSignalName);
            if (signalInformation != null)
            {
                this.SynchronizeNormalMatrixParameter(synchronizationMetadata, matrixParameter, signalInformation);
            }
        }

        /// <summary>
        /// Output-matrix counterpart of the method above. Its layout also carries the latched word
        /// index.
        /// </summary>
        private void SynchronizeOutputMatrixParameter(SynchronizationMetadata synchronizationMetadata, SynchronizedMatrixParameter matrixParameter)
        {
            var matrixSignalInformationList = GetOutputMatrixSignalInformationList(synchronizationMetadata.DestinationConfigurationDatabase, matrixParameter.GroupName);
            var signalInformation = matrixSignalInformationList?.SingleOrDefault(p => p.SignalName == matrixParameter.OutputSignalName);
            if (signalInformation != null)
            {
                this.SynchronizeOutputMatrixParameter(synchronizationMetadata, matrixParameter, signalInformation);
            }
        }

        /// <summary>
        /// Sets or clears one bit in the word that the layout names, in the parameter called
        /// InputSignalName. The user value comes from the destination. The device value comes from
        /// the source database's parameter for file-to-device, and from the destination itself in
        /// every other mode.
        /// </summary>
        private void SynchronizeNormalMatrixParameter(SynchronizationMetadata synchronizationMetadata, SynchronizedMatrixParameter matrixParameter, MatrixSignalInformation signalInformation)
        {
            var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(matrixParameter.InputSignalName);
            var sourceParameter = synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice ? synchronizationMetadata.SourceConfigurationDatabase.FindParameter(matrixParameter.InputSignalName) : destinationParameter;
            if (destinationParameter != null && sourceParameter != null)
            {
                // The user and device words are read separately, so each keeps its own other bits
                // and only the target bit changes.
                var unlatchedUserValue = destinationParameter.GetUserValue(signalInformation.UnlatchedIndex);
                var unlatchedDeviceValue = sourceParameter.GetDeviceValue(signalInformation.UnlatchedIndex);
                // Only Active sets the bit. Every other connection type, Latched included, clears
                // it here.
                if (matrixParameter.ConnectionType == MatrixConnectionType.Active)
                {
                    unlatchedUserValue = this.SetBit(unlatchedUserValue, signalInformation.BitIndex, true);
                    unlatchedDeviceValue = this.SetBit(unlatchedDeviceValue, signalInformation.BitIndex, true);
                }
                else
                {
                    unlatchedUserValue = this.SetBit(unlatchedUserValue, signalInformation.BitIndex, false);
                    unlatchedDeviceValue = this.SetBit(unlatchedDeviceValue, signalInformation.BitIndex, false);
                }

                destinationParameter.SetUserValue(signalInformation.UnlatchedIndex, unlatchedUserValue);
                // Device values are written only when a device side exists. For device-to-file,
                // sourceParameter is the destination parameter itself.
                if (!synchronizationMetadata.IsFile2FileSync)
                {
                    sourceParameter.SetDeviceValue(signalInformation.UnlatchedIndex, unlatchedDeviceValue, false);
                }
            }
        }

        /// <summary>
        /// Updates the same bit in two words. The unlatched word records whether the output is on
        /// at all, and the latched word records whether it latches.
        /// </summary>
        private void SynchronizeOutputMatrixParameter(SynchronizationMetadata synchronizationMetadata, SynchronizedMatrixParameter matrixParameter, OutputMatrixSignalInformation signalInformation)
        {
            var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(matrixParameter.InputSignalName);
            var sourceParameter = synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice ? synchronizationMetadata.SourceConfigurationDatabase.FindParameter(matrixParameter.InputSignalName) : destinationParameter;
            if (destinationParameter != null && sourceParameter != null)
            {
                var unlatchedUserValue = destinationParameter.GetUserValue(signalInformation.UnlatchedIndex);
                var latchedUserValue = destinationParameter.GetUserValue(signalInformation.LatchedIndex);

                var unlatchedDeviceValue = sourceParameter.GetDeviceValue(signalInformation.UnlatchedIndex);
                var latchedDeviceValue = sourceParameter.GetDeviceValue(signalInformation.LatchedIndex);

                bool isLatched = matrixParameter.ConnectionType == MatrixConnectionType.Latched;
                // Worked cases: Latched sets both bits, Active sets unlatched and clears latched,
                // and NoConnection clears both.
                bool isMatrixValueON = matrixParameter.ConnectionType == MatrixConnectionType.Latched || matrixParameter.ConnectionType == MatrixConnectionType.Active;

                unlatchedUserValue = SetBit(unlatchedUserValue, signalInformation.BitIndex, isMatrixValueON);
                latchedUserValue = SetBit(latchedUserValue, signalInformation.BitIndex, isLatched);

                unlatchedDeviceValue = SetBit(unlatchedDeviceValue, signalInformation.BitIndex, isMatrixValueON);
                latchedDeviceValue = SetBit(latchedDeviceValue, signalInformation.BitIndex, isLatched);

                destinationParameter.SetUserValue(signalInformation.UnlatchedIndex, unlatchedUserValue);
                destinationParameter.SetUserValue(signalInformation.LatchedIndex, latchedUserValue);
                if (!synchronizationMetadata.IsFile2FileSync)
                {
                    sourceParameter.SetDeviceValue(signalInformation.UnlatchedIndex, unlatchedDeviceValue, false);
                    sourceParameter.SetDeviceValue(signalInformation.LatchedIndex, latchedDeviceValue, false);
                }

                // When the input signal is a logic output, the change is also pushed to the view
                // synchronizer. The key is tied to the destination database's UniqueId, so only
                // views of that database receive it.
                if (ParameterValuesHelper.IsLogicOutput(matrixParameter.InputSignalName))
                {
                    ViewSynchronizer.ViewSynchronizer.Instance.SynchronizeSourceView($"FromLogicIntoMatrix{synchronizationMetadata.DestinationConfigurationDatabase.UniqueId}", new ViewSynchronizer.SynchronizationData.LogicSynchronizationData(matrixParameter));
                }
            }
        }

        /// <summary>
        /// Handles every entry that is not a matrix entry and dispatches it by concrete type:
        /// simple, then array, then table. An entry of any other type is logged as unsupported and
        /// left unchanged.
        /// </summary>
        private void SynchronizeBasicParameters(SynchronizationMetadata synchronizationMetadata, ProgressCalculator progressCalculator)
        {
            // The filter excludes only matrix entries, so entry types that later passes handle are
            // also visited and stepped here.
            foreach (var item in synchronizationMetadata.Parameters.Where(p => !(p is SynchronizedMatrixParameter)))
            {
                CalculatorIncreaseStep(progressCalculator, synchronizationMetadata.TaskHandler);
                try
                {
                    var destinationParameter = synchronizationMetadata.DestinationConfigurationDatabase.FindParameter(item.ItemName);
                    // An entry with no destination parameter is skipped without a message.
                    if (destinationParameter != null)
                    {
                        if (item is SynchronizedSimpleParameter simpleParameter)
                        {
                            this.SynchronizeSimpleParameter(synchronizationMetadata, destinationParameter, simpleParameter);
                        }
                        else if (item is SynchronizedArrayParameter arrayParameter)
                        {
                            this.SynchronizeArrayParameter(synchronizationMetadata, arrayParameter, destinationParameter, item);
                        }
                        else if (item is SynchronizedTableParameter tableParameter)
                        {
                            this.SynchronizeTableParameter(synchronizationMetadata, destinationParameter, tableParameter);
                        }
                        else
                        {
                            this.logger.Warn(Infrastructure.Enums.LogPrefix.Services, $"SynchronizeService.SynchronizeBasicParameter(), unsupported parameter type: {item.GetType().ToString()}");
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Errors are isolated per entry. They are logged and reported to the user with
                    // the entry's name, and the loop goes on with the next entry.
                    this.logger.Error(Infrastructure.Enums.LogPrefix.Services, "SynchronizeService.SynchronizeBasicParameters()", ex);
                    synchronizationMetadata.TaskHandler.AddMessage(String.Format(Properties.Resources.message_CannotSynchronizeBasicParameter, item.ItemName));
                }
            }
        }

        /// <summary>
        /// Synchronize the value of <see cref="SynchronizedTableParameter"/> to the parameter in <see cref="SynchronizedParameter.ItemName"/>
        /// </summary>
        /// <param name="synchronizationMetadata"></param>
        /// <param name="item">Destination configuration parameter</param>
        /// <param name="tableParameter">Synchronized parameter</param>
        private void SynchronizeTableParameter(SynchronizationMetadata synchronizationMetadata, DataModel.G5.Parameter item, SynchronizedTableParameter tableParameter)
        {
            // The flags record whether any value actually differs, so the arrays are written back
            // only when something changed.
            bool isUserValueChanged = false;
            bool isDeviceValueChanged = false;
            var destinationUserValueArray = item.GetUserValueArray().ToArray();
            string[] destinationDeviceValueArray = null; // It would be set only when the operation is File_To_Device or Device_To_File
            DataModel.G5.Parameter sourceParameter = null;
            // The device array comes from the source database's parameter for file-to-device and
            // from the destination parameter for device-to-file. In other modes it stays null and
            // the loop only updates user values.
            if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice)
            {
                sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(item.ItemName);
                destinationDeviceValueArray = sourceParameter?.GetDeviceValueArray().ToArray();
            }
            else if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
            {
                sourceParameter = item;
                destinationDeviceValueArray = item.GetDeviceValueArray().ToArray();
            }

            // Worked example: a user array of ["1","2"] with values {1:"5", 4:"9"} becomes
            // ["1","5"]. Index 4 lies beyond the array and is dropped without a message.
            foreach (var synchronizedValue in tableParameter.Values)
            {
                if (synchronizedValue.Index < destinationUserValueArray.Length && destinationUserValueArray[synchronizedValue.Index] != synchronizedValue.Value)
                {
                    destinationUserValueArray[synchronizedValue.Index] = synchronizedValue.Value;
                    isUserValueChanged = true;
                }
                // The device side is checked independently of the user side, so a value can
                // already match one array and still change the other.
                if (destinationDeviceValueArray != null && synchronizedValue.Index < destinationDeviceValueArray.Length && destinationDeviceValueArray[synchronizedValue.Index] != synchronizedValue.Value)
                {
                    destinationDeviceValueArray[synchronizedValue.Index] = synchronizedValue.Value;
                    isDeviceValueChanged = true;
                }
            }

            if (isUserValueChanged)
            {
                item.SetUserValueArray(destinationUserValueArray);
            }

            // The device array is written to sourceParameter, which for device-to-file is the
            // destination parameter itself.
            if (sourceParameter != null && isDeviceValueChanged && !synchronizationMetadata.IsFile2FileSync)
            {
                sourceParameter.SetDeviceValueArray(destinationDeviceValueArray, false, false);
            }
        }

        /// <summary>
        /// ArcAEM counterpart of SynchronizeTableParameter. Each row string is parsed into an
        /// ArcAEMUnitMap, a single field of that map is set through an ArcAEMBinder, and each row's
        /// ConfigResult is written back as the new string.
        /// </summary>
        private void SynchronizeArcAemTableParameter(SynchronizationMetadata synchronizationMetadata, DataModel.G5.Parameter item, SynchronizedArcAemTableParameter tableParameter)
        {
            bool isUserValueChanged = false;
            bool isDeviceValueChanged = false;

            // Parses each row string by position. A row that does not parse leaves its slot null
            // in the collection.
            ObservableCollection<DataModel.G5.ArcAEM.ArcAEMUnitMap> GetArcAEMUnitMapCollection(string[] values)
            {
                var valueMaps = new DataModel.G5.ArcAEM.ArcAEMUnitMap[values.Length];
                for (int i = 0; i < values.Length; i++)
                {
                    if (DataModel.G5.ArcAEM.ArcAEMUnitMap.TryParse(values[i], out var arcAEMUnitMap))
                    {
                        valueMaps[i] = arcAEMUnitMap;
                    }
                }


                return new ObservableCollection<DataModel.G5.ArcAEM.ArcAEMUnitMap>(valueMaps);
            }

            var destinationUserValueArray = GetArcAEMUnitMapCollection(item.GetUserValueArray().ToArray());
            ObservableCollection<DataModel.G5.ArcAEM.ArcAEMUnitMap> destinationDeviceValueArray = null; // It would be set only when the operation is File_To_Device or Device_To_File
            DataModel.G5.Parameter sourceParameter = null;
            // As for tables, device rows come from the source database for file-to-device and from
            // the destination for device-to-file. Otherwise they stay null.
            if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice)
            {
                sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(item.ItemName);
                destinationDeviceValueArray = GetArcAEMUnitMapCollection(sourceParameter?.GetDeviceValueArray().ToArray());
            }
            else if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
            {
                sourceParameter = item;
                destinationDeviceValueArray = GetArcAEMUnitMapCollection(item.GetDeviceValueArray().ToArray());
            }
            foreach (var synchronizedValue in tableParameter.Values)
            {
                // The binder is given the collection by ref together with the row index and the
                // entry's FieldIndex. Its field mapping uses the parent group's children after the
                // first seven.
                var destinationUserBinder = new DataModel.G5.ArcAEM.ArcAEMBinder(ref destinationUserValueArray, item, synchronizedValue.Index, tableParameter.FieldIndex, item.Parent.ChildItems.Skip(7).ToArray());
                // The true flag selects the user-value side of the binder, and the false flag
                // below selects the device side.
                if (synchronizedValue.Index < destinationUserValueArray.Count && destinationUserBinder.GetFieldMappedValue(true) != synchronizedValue.Value)
                {
                    destinationUserBinder.SetFieldMappedValue(true, synchronizedValue.Value);
                    isUserValueChanged = true;
                }

                // A device binder is created for every value, even when there is no device
                // collection. The null check that follows prevents it from being used in that
                // case.
                var destinationDeviceBinder = new DataModel.G5.ArcAEM.ArcAEMBinder(ref destinationDeviceValueArray, sourceParameter, synchronizedValue.Index, tableParameter.FieldIndex, sourceParameter?.Parent.ChildItems.Skip(7).ToArray());
                if (destinationDeviceValueArray != null && synchronizedValue.Index < destinationDeviceValueArray.Count && destinationDeviceBinder.GetFieldMappedValue(false) != synchronizedValue.Value)
                {
                    destinationDeviceBinder.SetFieldMappedValue(false, synchronizedValue.Value);
                    isDeviceValueChanged = true;
                }
            }

            // Each row is turned back into its string form through ConfigResult before the user
            // array is replaced.
            if (isUserValueChanged)
            {
                item.SetUserValueArray(destinationUserValueArray.Select(x => x.ConfigResult).ToArray());
            }

            if (sourceParameter != null && isDeviceValueChanged && !synchronizationMetadata.IsFile2FileSync)
            {
                sourceParameter.SetDeviceValueArray(destinationDeviceValueArray?.Select(x => x.ConfigResult).ToArray(), false, false);
            }
        }


        /// <summary>
        /// Writes each indexed value into the destination's user values and, depending on the mode,
        /// into a device value. The caller passes the same entry as both arrayParameter and
        /// synchronizedParameter, and the latter only supplies the name for the source lookup.
        /// </summary>
        private void SynchronizeArrayParameter(SynchronizationMetadata synchronizationMetadata, SynchronizedArrayParameter arrayParameter, DataModel.G5.Parameter item, SynchronizedParameter synchronizedParameter)
        {
            for (int i = 0; i < arrayParameter.Values.Count; i++)
            {
                var synchronizedValue = arrayParameter.Values[i];
                item.SetUserValue(synchronizedValue.Index, synchronizedValue.Value);

                // Device-to-file writes into the destination parameter. File-to-device writes into
                // the same-named parameter in the source database, and a missing one is skipped.
                if (!synchronizationMetadata.IsFile2FileSync)
                {
                    if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
                    {
                        item.SetDeviceValue(synchronizedValue.Index, synchronizedValue.Value, false);
                    }
                    else if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice)
                    {
                        // The source parameter is looked up again for each value.
                        var sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(synchronizedParameter.ItemName);
                        sourceParameter?.SetDeviceValue(synchronizedValue.Index, synchronizedValue.Value, false);
                    }
                }
            }
        }

        /// <summary>
        /// Copies one scalar value at index 0. The copy happens only when the source database has
        /// the parameter and the destination's CommObject is a DBItem; otherwise the entry is
        /// skipped silently, even for device-to-file.
        /// </summary>
        private void SynchronizeSimpleParameter(SynchronizationMetadata synchronizationMetadata, DataModel.G5.Parameter item, SynchronizedSimpleParameter simpleParameter)
        {
            var sourceParameter = synchronizationMetadata.SourceConfigurationDatabase.FindParameter(item.ItemName);
            if (sourceParameter != null)
            {
                if (item.CommObject is DBItem parameterDbItem)
                {
                    // The check combines the source's range, range options, user values and item
                    // length with the destination DBItem's type. The value actually written still
                    // comes from the synchronized entry, not from the source's user value.
                    var copyItemStatus = deviceService.GetCopyItemStatus(sourceParameter.RangeOptions, sourceParameter.Range, sourceParameter.GetUserValueArray(), parameterDbItem.Type, parameterDbItem, sourceParameter.ItemLength);
                    if (copyItemStatus.CanCopy())
                    {
                        // The value is truncated against the destination parameter for the user
                        // side. For file-to-device the device value is truncated against the
                        // source parameter, which may have a different length.
                        item.SetUserValue(0, deviceService.TruncateValue(simpleParameter.Value, item));
                        if (!synchronizationMetadata.IsFile2FileSync)
                        {
                            if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeDeviceToFile)
                            {
                                item.SetDeviceValue(0, deviceService.TruncateValue(simpleParameter.Value, item), false);
                            }
                            else if (synchronizationMetadata.SynchronizationOperationType == Infrastructure.Enums.CopyOperationType.SynchronizeFileToDevice)
                            {
                                sourceParameter?.SetDeviceValue(0, deviceService.TruncateValue(simpleParameter.Value, sourceParameter), false);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Builds the output-matrix layout from the group's DBItem. Child 0 must be a literal and
        /// child 1's third child holds the output-level list. Any other shape returns an empty
        /// list.
        /// </summary>
        private List<OutputMatrixSignalInformation> GetOutputMatrixSignalInformationList(DataModel.G5.IParameterDB parameterDb, string groupName)
        {
            var destinationMatrixSignalInformation = new List<OutputMatrixSignalInformation>();
            var parameterDbGroup = parameterDb.FindPGroup(groupName);

            if (parameterDbGroup != null)
            {
                int i = 0;
                if (parameterDbGroup.VS_Parameter.CommObject is DBItem dbItem)
                {
                    if (dbItem.GetChildCount() - i < 2)
                    {
                        return destinationMatrixSignalInformation;
                    }
                    if (!dbItem.GetChild(i++).IsLiteral)
                    {
                        return destinationMatrixSignalInformation;
                    }
                    // At this point i is 1 because of the post-increment above, so this is child 1
                    // and then its child at index 2.
                    var outputLevelDbItem = dbItem.GetChild(i).GetChild(2);
                    int length = outputLevelDbItem.GetUserValueLength();
                    int setNumber = 0;
                    int bitInByteCounter = 0;

                    // Worked example: the list ["A","B","1","C"] gives A in set 0 at bit 0, B in
                    // set 0 at bit 1, and C in set 1 at bit 0.
                    for (int j = 0; j < length; j++)
                    {
                        string userValue = outputLevelDbItem.GetUserValue(j);
                        if (userValue.Equals(OUTPUT_SEPARATOR))
                        {
                            setNumber++;
                            bitInByteCounter = 0;
                            continue;
                        }

                        // The set number selects both word indices from LowMatrixCodec's unlatched
                        // and latched tables, and the bit is the signal's position within its set.
                        var signalInformation = new OutputMatrixSignalInformation()
                        {
                            SignalName = userValue,
                            SetNumber = setNumber,
                            BitIndex = bitInByteCounter,
                            UnlatchedIndex = LowMatrixCodec.UNLATCHED_VALUE_INDEX[setNumber],
                            LatchedIndex = LowMatrixCodec.LATCHED_VALUE_INDEX[setNumber]
                        };
                        destinationMatrixSignalInformation.Add(signalInformation);
                        bitInByteCounter++;
                    };
                }
            }

            return destinationMatrixSignalInformation;
        }

        /// <summary>
        /// Builds the normal-matrix layout. It finds the first literal child flagged PTYPE_MATRIX
        /// and reads the signals after it until a parameter or end-parameter literal. Each
        /// non-literal child contributes its own word and bit positions.
        /// </summary>
        public List<MatrixSignalInformation> GetNormalMatrixSignalInformationList(DataModel.G5.IParameterDB parameterDb, string groupName)
        {
            var destinationMatrixSignalInformation = new List<MatrixSignalInformation>();
            var parameterDbGroup = parameterDb.FindPGroup(groupName);

            if (parameterDbGroup != null)
            {
                int i = 0;
                if (parameterDbGroup.VS_Parameter.CommObject is DBItem dbItem)
                {
                    int groupChildCount = dbItem.GetChildCount();
                    for (; i < groupChildCount; i++)
                    {
                        var childItem = dbItem.GetChild(i);
                        if (childItem.IsLiteral && childItem.VepsetFlag == DataModel.G5.ParameterFlag.PTYPE_MATRIX)
                        {
                            break;
                        }
                    }

                    // Skips the matrix marker. If no marker was found, i goes past the child count
                    // and the list stays empty.
                    i++;

                    while (i < groupChildCount)
                    {
                        var item = dbItem.GetChild(i);

                        // Literal children are only markers. Parameter and end-parameter flags end
                        // the signal block, and every other flag is stepped over.
                        if (item.IsLiteral)
                        {
                            switch (item.VepsetFlag)
                            {
                                case DataModel.G5.ParameterFlag.PTYPE_INPUT: // Missed "Type"
                                case DataModel.G5.ParameterFlag.PTYPE_TABLEINDEX:
                                    i++;
                                    continue;
                                case DataModel.G5.ParameterFlag.PTYPE_PARAMETER: // End of input signals
                                case DataModel.G5.ParameterFlag.PTYPE_ENDPARAMETER:
                                    return destinationMatrixSignalInformation;
                                default:
                                    i++;
                                    continue;
                            }
                        }
                        // User value 1 holds the word index and user value 2 the bit index. For
                        // example, values "4" and "3" give UnlatchedIndex 4 and BitIndex 3.
                        string unlatchedItemIndexStr = item.GetUserValue(1);
                        string bitIndexStr = item.GetUserValue(2);
                        // A child whose positions do not parse ends the scan, and the signals
                        // gathered so far are still returned.
                        if (!int.TryParse(unlatchedItemIndexStr, out int unlatchedItemIndex) || !int.TryParse(bitIndexStr, out int bitIndex))
                        {
                            return destinationMatrixSignalInformation;
                        }

                        var inputSignalInformation = new MatrixSignalInformation()
                        {
                            SignalName = item.ItemName,
                            BitIndex = bitIndex,
                            UnlatchedIndex = unlatchedItemIndex
                        };

                        destinationMatrixSignalInformation.Add(inputSignalInformation);
                        i++;
                    }
                }
            }

            return destinationMatrixSignalInformation;
        }

        /// <summary>
        /// Builds the AutoRecloser layout without reading positions from the children. The group
        /// needs at least two children with child 0 a literal. Scanning starts at child 2, and each
        /// non-literal child gets the next bit.
        /// </summary>
        public List<MatrixSignalInformation> GetAutoRecloserMatrixSignalInformationList(DataModel.G5.IParameterDB parameterDb, string groupName)
        {
            var destinationMatrixSignalInformation = new List<MatrixSignalInformation>();
            var parameterDbGroup = parameterDb.FindPGroup(groupName);

            if (parameterDbGroup != null)
            {
                int i = 0;
                if (parameterDbGroup.VS_Parameter.CommObject is DBItem dbItem)
                {
                    int groupChildCount = dbItem.GetChildCount();
                    if (groupChildCount - i < 2)
                    {
                        return destinationMatrixSignalInformation;
                    }
                    if (!dbItem.GetChild(i).IsLiteral)
                    {
                        return destinationMatrixSignalInformation;
                    }

                    int bitIndex = 0;
                    // Worked example: non-literal children at 2, 3 and 4 followed by a literal at
                    // 5 give bits 0, 1 and 2, all in the same word.
                    for (int index = 2; index < groupChildCount; index++)
                    {
                        var item = dbItem.GetChild(index);

                        // The first literal after the start ends the signal list.
                        if (item.IsLiteral)
                        {
                            return destinationMatrixSignalInformation;
                        }

                        // A PTYPE_MATRIX parameter includes three native numeric and one enum field. 
                        // The native numeric fields represent the Unlatched, NonActive and Latched values
                        // using bits 0 through 4, which represent the five output contacts in order.
                        // A matrix can be separated into multiple parameters
                        const int unlatchedItemIndex = 6; // OutputLevel_1_Unlatched
                        var inputSignalInformation = new MatrixSignalInformation()
                        {
                            SignalName = item.ItemName,
                            BitIndex = bitIndex,
                            UnlatchedIndex = unlatchedItemIndex
                        };
                        destinationMatrixSignalInformation.Add(inputSignalInformation);
                        bitIndex++;
                    }
                }
            }

            return destinationMatrixSignalInformation;
        }

        /// <summary>
        /// Parses the value as an int, clears the bit, and sets it again when isSet is true. A
        /// value that is not an integer returns null. Example: "5" with bit 2 gives "1" when
        /// clearing and "5" when setting, and with bit 1 set it gives "7".
        /// </summary>
        private string SetBit(string value, int bitIndex, bool isSet)
        {
            int resultValue = 0;

            if (!int.TryParse(value, out resultValue))
            {
                return null;
            }

            // C# masks int shift counts to five bits, so only bit indexes 0 through 31 address
            // distinct bits.
            resultValue = resultValue & ~(1 << bitIndex);

            if (isSet)
            {
                resultValue = resultValue | (1 << bitIndex);
            }

            return resultValue.ToString();
        }
    }

}
