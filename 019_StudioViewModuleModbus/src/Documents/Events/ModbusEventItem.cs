/*
 * Wraps one Modbus event as a tree item and splits its header text into parameter and value
 * columns. Both overrides find the last colon, then the last space before it, and cut the header
 * there; when that pattern is missing they fall back to the event index or the whole header.
 */
using System;
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Studio.Data.Driver.File.Modbus;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Module.Document;
using Studio.View.Module.Document.EventsDocument;
using Studio.Data.Driver.File;

namespace Studio.View.Module.Modbus.Documents.Events
{
  /// <summary>
  /// Implement an item of the Modbus events document.
  /// </summary>
  internal class ModbusEventItem : BaseItem
  {
    #region Fields

    /// <summary>
    /// Modbus Event object.
    /// </summary>
    private AModbusEvent mData;

    #endregion

    #region Properties

    /// <summary>
    /// The data.
    /// </summary>
    public AModbusEvent Data
    {
      get { return this.mData; }
    }

    #endregion

    #region Constructors

    public ModbusEventItem(AModbusEvent evt)
    {
      this.mData = evt;
    }

    #endregion

    #region Overrides

    protected override string GetParameter()
    {
      try
      {
        // Example: for the header "Breaker trip A: Active" the colon is at 14 and the last space
        // of "Breaker trip A" is at 12, so the parameter is "Breaker trip".
        int pos = this.mData.Header.LastIndexOf(":");
        if (pos > 0)
        {
          var subPos = this.mData.Header.Substring(0, pos).Trim().LastIndexOf(" ");
          if (subPos >= 0)
            return string.Format("{0}", this.mData.Header.Substring(0, subPos).Trim());
        }
      }
      catch (Exception ex)
      {
        EventLogger.Instance.WriteException(ex);
      }

      // Reached when the header has no colon past its first character, has no space before the
      // colon, or parsing threw.
      return string.Format("{0}: {1}", LanguageResources.GetString("ID"), this.mData.Index);
    }

    protected override string GetValue()
    {
      try
      {
        int pos = this.mData.Header.LastIndexOf(":");
        if (pos > 0)
        {
          var subPos = this.mData.Header.Substring(0, pos).Trim().LastIndexOf(" ");
          // Everything after the cut point is the value, so the same header gives "A: Active".
          if (subPos >= 0)
            return this.mData.Header.Substring(subPos + 1).Trim();
        }
      }
      catch (Exception ex)
      {
        EventLogger.Instance.WriteException(ex);
      }

      return this.mData.Header.Trim();
    }

    #endregion
  }
}
