/*
 * Builds group identifiers from a group's name or its column, depending on where the group sits in
 * the tree. No state is kept between calls.
 */
using System;
using System.Linq;
using System.Text;
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid
{
  internal class XrioUgidCourier : XrioUgid
  {
    public override string PrepareUgidForCurrentContext(ASettingsGroup group)
    {
      string ugid = string.Concat(XrioIdentifiers.GroupIdPrefix, XrioIdentifiers.IdSeparator);

      // Only groups with GroupId 1 to 4 whose parent has no parent take the name branch. This
      // needs Parent to be non-null.
      if (group.GroupId >= 1 && group.GroupId <= 4 && group.Parent.Parent == null)
      {
        // Setting Groups
        StringBuilder sb = new StringBuilder(group.Name.ToUpper());
        // Overwrites the second-to-last character with '_', so a name of at least two characters
        // is required; for example "GROUP 1" becomes "GROUP_1".
        sb[group.Name.Length - 2] = XrioIdentifiers.IdSeparator;
        string groupName = sb.ToString();

        ugid += groupName;
      }
      else
      {
        // Custom parameter Groups
        int colIndex = group.Column;
        // Writes the column as two upper-case hex digits; for example column 26 gives "GROUP_1A".
        ugid += String.Format("{0:X2}", colIndex);
      }

      return ugid;
    }
  }
}
