using System.Globalization;
using System.Reflection;
using System.Resources;

namespace UserCurveTool.Languages
{
    /// <summary>
    /// Resource manager of the language strings: a name that has no string gives the name itself.
    /// </summary>
    public class StudioResourceManager : ResourceManager
    {
        public StudioResourceManager(string baseName, Assembly assembly) : base(baseName, assembly)
        {
        }

        public override string GetString(string name, CultureInfo culture)
        {
            return base.GetString(name, culture) ?? name;
        }
    }
}
