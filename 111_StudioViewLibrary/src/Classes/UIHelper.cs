/*
 * Holds one shared font whose family name comes from the current language resources; the static
 * constructor creates it on first use. Call ProcessLanguageChanged after a language switch to
 * rebuild it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;


namespace Studio.View.Library.Classes
{
    public static class UIHelper
    {
        static UIHelper()
        {
            ProcessLanguageChanged();
        }

        public static Font ProturaFont { get; private set; }

        public static void ProcessLanguageChanged()
        {
            string fontName = LanguageResources.GetString("FontName4Settings");

            if (ProturaFont != null)
            {
                // An unchanged family keeps the existing font; otherwise it is disposed, so
                // references to the old font must not be used afterwards.
                if (ProturaFont.Name.Equals(fontName, StringComparison.InvariantCultureIgnoreCase))
                {
                    return;
                }
                ProturaFont.Dispose();
            }

            ProturaFont = new Font(fontName, 9.0f, FontStyle.Regular);
        }
    }
}
