/*
 * Builds the group identifier as prefix, separator and numeric GroupId; for example, GroupId 3
 * gives "GROUP_3".
 */
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid
{
  internal class XrioUgidModbus : XrioUgid
  {
    public override string PrepareUgidForCurrentContext(ASettingsGroup group)
    {
      return string.Concat(XrioIdentifiers.GroupIdPrefix, XrioIdentifiers.IdSeparator, group.GroupId);
    }
  }
}
