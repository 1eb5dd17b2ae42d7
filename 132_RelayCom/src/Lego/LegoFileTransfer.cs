using System.IO;
using DataModel.G5;
using RelayCom.VepsetStack;

namespace RelayCom.Lego
{
    /// <summary>
    /// Copies the sensor pairing files (zigbee folder, p5.json) of one configuration to another.
    /// </summary>
    public static class LegoFileTransfer
    {
        /// <summary>
        /// Copies when both configurations have a folder and the source has pairing files; with a
        /// group, only for the sensor network view. True when files were copied.
        /// </summary>
        public static bool Copy(Device source, Device destination, PGroup group = null)
        {
            if (group != null && group.ViewType != ParameterFlag.ZigbeeSensorNetwork)
            {
                return false;
            }

            var sourceStructure = source?.ParameterDB?.ConfigurationStructure;
            var destinationStructure = destination?.ParameterDB?.ConfigurationStructure;
            if (sourceStructure == null || destinationStructure == null || !sourceStructure.LegoFilesExist)
            {
                return false;
            }

            Directory.CreateDirectory(destinationStructure.LegoPath);
            foreach (var file in Directory.GetFiles(sourceStructure.LegoPath))
            {
                File.Copy(file, Path.Combine(destinationStructure.LegoPath, Path.GetFileName(file)), true);
            }

            return true;
        }
    }
}
