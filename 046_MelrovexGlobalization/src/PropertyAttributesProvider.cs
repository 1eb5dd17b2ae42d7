using System.Resources;

namespace Melrovex.Globalization
{
    /// <summary>
    /// The delegate to populate properties descriptions
    /// for targeted framework elements
    /// </summary>
    public delegate void PropertyAttributesProvider(PropertyAttributes propertyAttributes);
}
