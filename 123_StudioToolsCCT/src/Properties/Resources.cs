using System.Drawing;
using System.Resources;

namespace Studio.Tools.CCT.Properties
{
    /// <summary>
    /// The curve tool's images (Properties/Resources.resx); an image the file doesn't hold is null.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new ResourceManager("Studio.Tools.CCT.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        private static Bitmap Image(string name)
        {
            return (Bitmap)ResourceManager.GetObject(name);
        }

        internal static Bitmap cctSplash { get { return Image("cctSplash"); } }
        internal static Bitmap DeleteHS { get { return Image("DeleteHS"); } }
        internal static Bitmap Flag_greenHS { get { return Image("Flag_greenHS"); } }
        internal static Bitmap GenerateHS { get { return Image("GenerateHS"); } }
        internal static Bitmap GraphHS { get { return Image("GraphHS"); } }
        internal static Bitmap Help { get { return Image("Help"); } }
        internal static Bitmap NewDocumentHS { get { return Image("NewDocumentHS"); } }
        internal static Bitmap OpenHS { get { return Image("OpenHS"); } }
        internal static Bitmap RightArrowHS { get { return Image("RightArrowHS"); } }
        internal static Bitmap SaveHS { get { return Image("SaveHS"); } }
    }
}
