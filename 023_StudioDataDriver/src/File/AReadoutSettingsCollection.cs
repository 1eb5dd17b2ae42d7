using System;
using System.Collections.ObjectModel;
using System.Linq;
using Studio.Data.Model;

namespace Studio.Data.Driver.File
{
  /// <summary>
  /// Collection class for the settings
  /// </summary>
  [System.Reflection.DefaultMember("Item")]
  public class AReadoutSettingsCollection : KeyedCollection<string, ISetting>
  {
    /// <summary>
    /// Generates <see cref="ISetting"/> key, this is the Address(<see cref="string"/>) of the <see cref="ISetting"/> object.
    /// </summary>
    /// <param name="item">The <see cref="ISetting"/> object to generate th key for.</param>
    /// <returns>Returns the key <see cref="string"/> for <see cref="ISetting"/> object.</returns>
    public virtual string SettingItemKey(ISetting item)
    {
      return string.Format("{0}:{1}", item.Row, item.Column);
    }

    /// <summary>
    /// When implemented in a derived class, extracts the key from the specified element.
    /// </summary>
    /// <param name="item">The element from which to extract the key.</param>
    /// <returns>The key for the specified element.</returns>
    protected override string GetKeyForItem(ISetting item)
    {
      return this.SettingItemKey(item);
    }
  }

  /// <summary>
  /// An eventargs class for notifying whether a readout has completed.
  /// </summary>
  public class AReadoutEventArgs : EventArgs
  {
    private ISetting mSetting;
    private int mStatus;

    /// <summary>
    /// Initializes a new instance of the <see cref="AReadoutEventArgs"/> class.
    /// </summary>
    /// <param name="setting">The setting.</param>
    /// <param name="status">The status. 0-indicates success, const negative-failure</param>
    public AReadoutEventArgs(ISetting setting, int status)
    {
      this.mSetting = setting;
      this.mStatus = status;
    }

    /// <summary>
    /// Gets the ISetting object which has been readout successfully.
    /// </summary>
    /// <value>The setting.</value>
    public ISetting Setting
    {
      get
      {
        return this.mSetting;
      }
    }

    /// <summary>
    /// Gets the readout status.
    /// </summary>
    /// <value>The status.</value>
    /// <remarks>status=0 indicates success, const negative values-failure.</remarks>
    public int Status
    {
      get
      {
        return this.mStatus;
      }
    }
  }
}
