/*
 * Lets a view re-apply its texts from the given resource manager when the language changes.
 */
using Melrovex.Globalization;

namespace Studio.View.Library
{
    public interface IView
    {  
        void ChangeLanguage(IResourceManager rm);
    }
}
