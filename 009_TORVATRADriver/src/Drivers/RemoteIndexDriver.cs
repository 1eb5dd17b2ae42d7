/*
 * Gives each model file of a remote index an install state by comparing it with a local list.
 * Types are matched by name and protocol. Model files are matched by file source after the remote
 * path has its brand directory removed. All remote states are reset to None first. Each file then
 * ends as NotInstalled, NonReplaceable, OutOfDate or Actual.
 */
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using System.Collections.Generic;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    ///     Imports index from remote source and set  state
    /// </summary>
    public class RemoteIndexDriver
    {
        /// <summary>
        /// Writes states on the remote models, and also on matched local models that are
        /// replaceable. Every element of both lists is cast to IType, so any other element type
        /// throws.
        /// </summary>
        public static void UpdateDataModelListStatus(List<IElement> remoteListToUpdate
            , List<IElement> localList)
        {
            // The reset runs first so no state from an earlier call is left on a file that the
            // loop below does not reach.
            ClearActualStates(remoteListToUpdate);
            //get remote types Updating source data models
            //Get Types from Remote Index
            var remoteTypes = remoteListToUpdate;
            // A remote type with no local type by the same name and protocol has all its files
            // marked NotInstalled.
            foreach (IType remoteType in remoteTypes)
            {
                //get local type
                var localType = localList.Find(Predicates.FindByNameAndProtocol(remoteType.Name
                    , remoteType.Protocol)) as IType;
                //if local type found
                if (localType != null)
                {
                    foreach (IModelFile sourceModel in remoteType.ModelFiles)
                    {
                        // The local file sources are compared without the brand directory, so the
                        // remote path is trimmed the same way.
                        var modifiedFileSource = Supplier.RemoveBrandDirecory(sourceModel.FileSource);
                        var localModel =
                            localType.ModelFiles.Find(Predicates.FindByFileSource(modifiedFileSource));
                        //if we found model
                        if (localModel != null)
                        {
                            // A non-replaceable local file is never compared by date; the remote
                            // entry takes its message and NonReplaceable state.
                            if (localModel.IsNonReplaceable)
                            {
                                sourceModel.CannotInstallMessage = localModel.CannotInstallMessage;
                                sourceModel.DataModelState = DataModelStateEnum.NonReplaceable;
                            }
                            else
                            {
                                //set status by comparing
                                localModel.DataModelState = SetStateForLocalDataModel(sourceModel, localModel);
                                // Both sides end with the same state from the date comparison.
                                sourceModel.DataModelState = localModel.DataModelState;
                            }
                        }
                        else
                        {
                            sourceModel.DataModelState = DataModelStateEnum.NotInstalled;
                        }
                    }
                }
                else
                {
                    foreach (IModelFile sourceModel in remoteType.ModelFiles)
                    {
                        sourceModel.DataModelState = DataModelStateEnum.NotInstalled;
                    }
                }
            }
        }
        /// <summary>
        /// Sets every model file of every remote type to None.
        /// </summary>
        private static void ClearActualStates(List<IElement> remoteList)
        {
            foreach (IType remoteType in remoteList)
            {
                foreach (IModelFile sourceModel in remoteType.ModelFiles)
                {
                    sourceModel.DataModelState = DataModelStateEnum.None;
                }
            }
        }
		
        /// <summary>
        /// Set status for local data model from source
        /// </summary>
        /// <param name="sourceModel"></param>
        /// <param name="localModel"></param>
        /// <returns></returns>
		public static DataModelStateEnum SetStateForLocalDataModel(IModelFile sourceModel, IModelFile localModel)
        {
            // Only a strictly newer remote date gives OutOfDate. For example, a remote date of the
            // 5th against a local date of the 3rd gives OutOfDate, while equal dates or an older
            // remote date give Actual.
            if (sourceModel.ModificationDate > localModel.ModificationDate)
            {
                return DataModelStateEnum.OutOfDate;
            }            
            return DataModelStateEnum.Actual;
        }
    }
}
