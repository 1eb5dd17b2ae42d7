namespace CommonsLib.Properties {

    /// <summary>
    /// The library's resources: the strings of Resources.resx, the 16x16 glyphs beside it, and the
    /// message icons, which are the system's own, scaled to the size asked for.
    /// </summary>
    internal class Resources {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("CommonsLib.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }

        private static System.Drawing.Bitmap Icon(System.Drawing.Icon icon, int size) {
            return new System.Drawing.Bitmap(icon.ToBitmap(), size, size);
        }

        private static System.Drawing.Bitmap Image(string name) {
            return new System.Drawing.Bitmap(typeof(Resources).Assembly.GetManifestResourceStream("CommonsLib.Properties." + name));
        }

        internal static string Abort {
            get {
                return ResourceManager.GetString("Abort", resourceCulture);
            }
        }

        internal static string AbortPending {
            get {
                return ResourceManager.GetString("AbortPending", resourceCulture);
            }
        }

        internal static string Close {
            get {
                return ResourceManager.GetString("Close", resourceCulture);
            }
        }

        internal static string OperationAborted {
            get {
                return ResourceManager.GetString("OperationAborted", resourceCulture);
            }
        }

        internal static string OperationEndedWithOneOrMoreWarnings {
            get {
                return ResourceManager.GetString("OperationEndedWithOneOrMoreWarnings", resourceCulture);
            }
        }

        internal static string OperationFailed {
            get {
                return ResourceManager.GetString("OperationFailed", resourceCulture);
            }
        }

        internal static string OperationSuccessful {
            get {
                return ResourceManager.GetString("OperationSuccessful", resourceCulture);
            }
        }

        internal static string PleaseUseShowDetails {
            get {
                return ResourceManager.GetString("PleaseUseShowDetails", resourceCulture);
            }
        }

        internal static string UnknownProblemOccured {
            get {
                return ResourceManager.GetString("UnknownProblemOccured", resourceCulture);
            }
        }

        internal static System.Drawing.Bitmap Info_16x16_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Information, 16);
            }
        }

        internal static System.Drawing.Bitmap Info_24x24_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Information, 24);
            }
        }

        internal static System.Drawing.Bitmap Info_32x32_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Information, 32);
            }
        }

        internal static System.Drawing.Bitmap Warning_16x16_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Warning, 16);
            }
        }


        internal static System.Drawing.Bitmap Warning_32x32_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Warning, 32);
            }
        }

        internal static System.Drawing.Bitmap Error_16x16_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Error, 16);
            }
        }


        internal static System.Drawing.Bitmap Error_32x32_72 {
            get {
                return Icon(System.Drawing.SystemIcons.Error, 32);
            }
        }

        internal static System.Drawing.Bitmap CopyHS {
            get {
                return Image("CopyHS.png");
            }
        }

        internal static System.Drawing.Bitmap FillDownHS {
            get {
                return Image("FillDownHS.png");
            }
        }

        internal static System.Drawing.Bitmap FillUpHS {
            get {
                return Image("FillUpHS.png");
            }
        }
    }
}
