using Studio.Data.Driver;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// The organization of an Melrovex device is hierarchical where the top level is the file,
    /// the next level is represented by a group of RAM/ROM areas and finally the leaf element
    /// is a setting/parameter. This interface defines methods to copy and to compare 
    /// a device top level object or an area or a setting. 
    /// </summary>
    public interface ISettingsCopier
    {
        /// <summary>
        /// Copy source setting over a destination setting
        /// </summary>
        /// <param name="destination"></param>
        /// <param name="source"></param>
        /// <returns></returns>
        bool CopySetting(Data.Driver.ISetting destination, Data.Driver.ISetting source);

        /// <summary>
        /// Compare source setting with a destination setting
        /// </summary>
        /// <param name="destination"></param>
        /// <param name="source"></param>
        /// <returns></returns>
        bool CompareSetting(Data.Driver.ISetting destination, Data.Driver.ISetting source);

        /// <summary>
        /// Compare source setting group with a destination setting group
        /// </summary>
        /// <param name="destination"></param>
        /// <param name="source"></param>
        /// <returns></returns>
        bool CompareSettingGroup(ISettingsCollection destination, ISettingsCollection source);
    }
}
