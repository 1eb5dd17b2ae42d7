/*
 * Admits a connection only into a collection owned by a DataConnectionFolder, and only when folder
 * and connection share a protocol type. When both sides have a DataDevice ancestor and neither is
 * an EPro device, their model masks must match as well. Any other element, a null collection or an
 * owner that is not a connection folder is rejected.
 */
using System;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataConnectionCollectionVisitor : AbstractCollectionVisitor
    {
        #region AbstractCollectionVisitor Members

        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            DataConnection connection = element as DataConnection;
            if (connection != null)
            {
                if (collection != null)
                {
                    DataConnectionFolder folder = collection.Parent as DataConnectionFolder;

                    if (folder != null)
                    {
                        DataDevice connectionDevice = connection.GetFirstParentByType<DataDevice>();

                        if (connectionDevice != null)
                        {
                            DataDevice folderDevice = folder.GetFirstParentByType<DataDevice>();

                            if (folderDevice != null)
                            {
                                // If either device is EPro, the model mask is skipped and only the
                                // protocol types decide.
                                if (connectionDevice.IsEProDevice || folderDevice.IsEProDevice)
                                {
                                    return folder.ProtocolType == connection.ProtocolType;
                                }

                                // The model mask is the trimmed model id from its first digit onward. A
                                // model id with no digit uses the whole trimmed id as its mask.
                                string connectionDeviceIdMask = DataFileFolderCollectionVisitor.ModelIdFromFirstDigit(connectionDevice.ModelId);

                                string folderDeviceIdMask = DataFileFolderCollectionVisitor.ModelIdFromFirstDigit(folderDevice.ModelId);

                                // Example: model ids "AB12" and "XY12" both give "12" and pass on
                                // to the protocol check, while "AB12" and "AB13" are refused here.
                                if (!connectionDeviceIdMask.Equals(folderDeviceIdMask))
                                {
                                    return false;
                                }
                            }
                        }

                        // Also reached when either device ancestor is missing, so in that case the
                        // model check is skipped.
                        return folder.ProtocolType == connection.ProtocolType;
                    }
                }
            }

            return false;
        }

        #endregion
    }
}
