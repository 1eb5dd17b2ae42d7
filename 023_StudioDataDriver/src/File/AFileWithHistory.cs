using System;
using System.Collections.Generic;
using System.Linq;

namespace Studio.Data.Driver.File
{
  /// <summary>
  /// Entry of the history
  /// </summary>
  [Serializable()]
  public class AFileWithHistoryEntry
  {
    private ValueType mDateTime;
    private string mAddress;
    private object mPreviousValue;
    private object mCurrentValue;

    public AFileWithHistoryEntry(ValueType timestamp, string address, object prevValue, object currValue)
    {
      this.mDateTime = timestamp;
      this.mAddress = address;
      this.mPreviousValue = prevValue;
      this.mCurrentValue = currValue;
    }

    /// <summary>
    /// Parameterless constructor so serializers can create instances.
    /// </summary>
    public AFileWithHistoryEntry()
    {
    }
  }


  /// <summary>
  /// Collection class of the history entries.
  /// </summary>
  [Serializable()]
  [System.Reflection.DefaultMember("Item")]
  public class AFileHistoryEntriesCollection : List<AFileWithHistoryEntry>
  {
    /// <summary>
    /// Initializes a new instance of the <see cref="AFileHistoryEntriesCollection"/> class.
    /// </summary>
    public AFileHistoryEntriesCollection()
    {
    }
  }


  /// <summary>
  /// Settings file with history.
  /// </summary>
  public abstract class AFileWithHistory : AFileHeadered
  {
    private readonly AFileHistoryEntriesCollection mEntries = new AFileHistoryEntriesCollection();
    private static string mFileExtention = ".hist";

    /// <summary>
    /// Gets the entries.
    /// </summary>
    /// <value>The entries.</value>
    public AFileWithHistoryEntry[] Entries
    {
      get
      {
        // Returns a copy, so callers cannot change the stored list.
        return this.mEntries.ToArray();
      }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="AFileWithHistory"/> class.
    /// </summary>
    protected AFileWithHistory()
    {
    }

    /// <summary>
    /// Loads the history.
    /// </summary>
    private void HistoryLoad()
    {
    }

    /// <summary>
    /// Saves the history.
    /// </summary>
    private void HistorySave()
    {
    }
	}
}
