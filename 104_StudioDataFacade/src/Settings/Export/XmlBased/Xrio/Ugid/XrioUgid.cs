/*
 * Declares the contract for turning a settings group into a group identifier string.
 */
using Studio.Data.Driver.File;

namespace Studio.Data.Facade.Settings.Export.XmlBased.Xrio.Ugid
{
  internal abstract class XrioUgid
  {
    public abstract string PrepareUgidForCurrentContext(ASettingsGroup group);
  }
}
