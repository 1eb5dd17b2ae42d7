using Studio.View.Module.Document.Disturbances;

namespace Studio.View.Module.Modbus.Documents.Disturbances
{
  public class ModbusDisturbanceFormatProvider : IDisturbanceFormatProvider
  {
    /// <summary>
    /// Only one format is offered, so DefaultFormatIndex 0 always selects it.
    /// </summary>
    private string[] mSupportedFormats = new string[] { "1991" };

    private DisturbanceFormatProviderModeEnum mMode = DisturbanceFormatProviderModeEnum.InternalModule;

    private int mDefaultFormatIndex = 0;

    #region IDisturbanceFormatProvider Members
    #region Main options
    #region Properties
    /// <summary>
    /// Gets or sets the <see cref="DisturbanceFormatProviderModeEnum"/>.
    /// Solve, if we use native module or we must to use PCM600.
    /// </summary>
    public DisturbanceFormatProviderModeEnum Mode
    {
      get { return this.mMode; }
      // The setter ignores assignments; the mode is always InternalModule.
      set { }
    }

    /// <summary>
    /// Gets or sets supported formats.
    /// </summary>
    public string[] SupportedFormats
    {
      get { return this.mSupportedFormats; }
    }

    /// <summary>
    /// Gets or sets the default format index.
    /// </summary>
    public int DefaultFormatIndex
    {
      get { return this.mDefaultFormatIndex; }
    }
    #endregion
    #endregion


    #endregion
  }
}
