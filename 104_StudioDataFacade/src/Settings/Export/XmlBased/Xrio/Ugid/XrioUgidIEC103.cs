/*
 * Builds hierarchical group identifiers from the chain of group names leading to the current
 * group. The instance keeps a stack of the current path and a count per identifier across calls,
 * so groups must arrive parent before child, as in a depth-first walk. It must also use one
 * instance for the whole pass. Each call trims the stack back to the group's parent, pushes the
 * group, and joins the stack into an identifier. A repeated identifier gets a numeric suffix.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid
{
  internal class XrioUgidIEC103 : XrioUgid
  {
    #region < Fields and constants >

    /// <summary>
    /// Pairs of GenericId and cleaned name, with the current group on top and its ancestors below.
    /// </summary>
    private Stack<KeyValuePair<int, string>> groupPathItems;
    /// <summary>
    /// Maps each identifier produced so far to how many times it has been repeated; 0 means seen
    /// once.
    /// </summary>
    private Dictionary<string, int> groupBasePath;

    #endregion

    #region < Private Methods >

    private string GenerateUgid()
    {
      string ugid = "";

      // A Stack enumerates from the top down, so prepending each item yields root-first order; for
      // example, top "B" over "A" gives "_A_B", then "GROUP_A_B".
      foreach (KeyValuePair<int, string> item in groupPathItems)
      {
        ugid = string.Concat(XrioIdentifiers.IdSeparator, item.Value, ugid);
      }

      ugid = XrioIdentifiers.GroupIdPrefix + ugid;

      return ugid;
    }

    private string CleanLocalGroupName(string localGroupName)
    {
      string cleanGroupName = localGroupName.Trim();
      cleanGroupName = cleanGroupName.ToUpper();

      // Every character that is not an upper-case letter or digit becomes '_'; for example " Trip
      // time " becomes "TRIP_TIME".
      Regex regEx = new Regex("[^A-Z0-9]");
      cleanGroupName = regEx.Replace(cleanGroupName, XrioIdentifiers.IdSeparator.ToString());

      return cleanGroupName;
    }

    #endregion

    #region < Constructors >

    public XrioUgidIEC103()
      : base()
    {
      this.groupPathItems = new Stack<KeyValuePair<int, string>>();
      this.groupBasePath = new Dictionary<string, int>();
    }

    #endregion

    #region < XrioUgid Members >

    public override string PrepareUgidForCurrentContext(ASettingsGroup group)
    {
      string localGroupName = CleanLocalGroupName(group.Name);

      bool insertionComplete = false;
      // Pops entries until the top is the group's parent. If the parent is never found, the stack
      // empties and the group starts a new root path. group.Parent must be non-null.
      while (this.groupPathItems.Count > 0 && !insertionComplete)
      {
        if (this.groupPathItems.Peek().Key == group.Parent.GenericId)
        {
          // Correct position in stack
          insertionComplete = true;
        }
        else
        {
          // Current top item is not corresponding to the parent of the current group
          // -> Pop top item from the stack
          this.groupPathItems.Pop();
        }
      }

      this.groupPathItems.Push(new KeyValuePair<int, string>(group.GenericId, localGroupName));

      string ugid = GenerateUgid();

      int basePathIndex = 0;
      string basePathIndexString = "";
      // The first occurrence is stored with 0 and gets no suffix. Later occurrences raise the
      // count, giving suffixes "_1", "_2" and so on.
      if (!this.groupBasePath.TryGetValue(ugid, out basePathIndex))
      {
        this.groupBasePath.Add(ugid, basePathIndex);
      }
      else
      {
        basePathIndex++;
        this.groupBasePath[ugid] = basePathIndex;

        basePathIndexString = XrioIdentifiers.IdSeparator + basePathIndex.ToString();

        // The suffix is also written into the stack entry, so children of this duplicate get the
        // suffixed path rather than colliding with the first group's children.
        KeyValuePair<int, string> item = this.groupPathItems.Pop();
        this.groupPathItems.Push(new KeyValuePair<int, string>(item.Key, item.Value + basePathIndexString));
      }

      ugid = ugid + basePathIndexString;

      return ugid;
    }

    #endregion
  }
}
