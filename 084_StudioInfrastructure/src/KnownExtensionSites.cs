/*
 * Fixed string names for extension sites, each equal to its field name.
 */
namespace Studio.Infrastructure
{
    public sealed class KnownExtensionSites
    {
        /// <summary>
        /// The private constructor prevents instances, leaving only the static fields to use.
        /// </summary>
        private KnownExtensionSites() { }
        
        /// <summary>
        /// These are static readonly rather than const, so other assemblies read the values at run
        /// time instead of copying them in at compile time.
        /// </summary>
        public static readonly string MainLayoutPanel = "MainLayoutPanel";
        public static readonly string MainMenuStrip = "MainMenuStrip";
        public static readonly string DockPanel = "DockPanel";
        public static readonly string NavigationPanel = "NavigationPanel";
        public static readonly string InformationPanel = "InformationPanel";
        public static readonly string PanelExplorer = "PanelExplorer";
        public static readonly string PanelHelp = "PanelHelp";
        public static readonly string PanelLog = "PanelLog";
        public static readonly string PanelProperties = "PanelProperties";
        public static readonly string PanelStartup = "PanelStartup";
        public static readonly string PanelAccessControl = "PanelAccessControl";
        public static readonly string PanelSearchResults = "PanelSearchResults";
        public static readonly string PanelOptions = "PanelOptions";
        public static readonly string PanelFavorites = "PanelFavorites";
        public static readonly string StartPageMainMenuStrip = "StartPageMainMenuStrip";

    }
}
