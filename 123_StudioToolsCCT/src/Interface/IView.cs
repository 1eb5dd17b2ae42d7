using System.Resources;

namespace Studio.Tools.CCT.Interface
{
    /// <summary>
    /// A window of the curve tool that takes its texts from the language resources.
    /// </summary>
    public interface IView
    {
        void ChangeLanguage(ResourceManager rm);
    }
}
