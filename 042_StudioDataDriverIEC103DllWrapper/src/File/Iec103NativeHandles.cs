namespace Studio.Data.Driver.IEC103DllWrapper.File
{
    // Native objects of studio.iec103bridge.dll that the managed side only holds and passes back by
    // pointer; their fields are read by the native library alone.

    /// <summary>
    /// A setting of a loaded file; the key of every per-setting call.
    /// </summary>
    public struct Iec103SettingId
    {
    }

    /// <summary>
    /// The device series and their models known to the bridge.
    /// </summary>
    public struct Iec103SeriesMap
    {
    }

    /// <summary>
    /// A settings group of a loaded file.
    /// </summary>
    public struct Iec103GroupDesc
    {
    }

    /// <summary>
    /// The settings groups of a loaded file.
    /// </summary>
    public struct Iec103GroupDescList
    {
    }

    /// <summary>
    /// The ICD export templates of a device model.
    /// </summary>
    public struct Iec103ICDExportTemplateList
    {
    }
}
