/*
 * Gathers the string keys of the options pages into static read-only fields, so code refers to
 * each page by one shared spelling.
 */
using Studio.View.Panel.Options.Pages;

namespace Studio.View.Panel.Options.Pages
{
    /// <summary>
    /// Administra los nombres de las páginas de opciones definidas en el sistema.
    /// </summary>
    public class KnownOptionsPages
    {
        /// <summary>
        /// Static readonly, not const, so other assemblies read the current value at run time
        /// rather than a copy compiled into them.
        /// </summary>
        public static readonly string PanelEditors = "PanelEditors";
        public static readonly string PanelFileTypes = "PanelFileTypes";
        public static readonly string PanelExplorer = "PanelExplorer";
        public static readonly string PanelPrint = "PanelPrint";
        /// <summary>
        /// Its value is PanelGeneralOptions, which differs from the field name.
        /// </summary>
        public static readonly string PanelApplicationOptions = "PanelGeneralOptions";
        /// <summary>
        /// Its value puts Serial before Dflt, the reverse of the order in the field name.
        /// </summary>
        public static readonly string PanelIECDfltSerialOptions = "PanelIECSerialDfltOptions";
        public static readonly string PanelCourierDfltSerialOptions = "PanelCourierDfltSerialOptions";
        public static readonly string PanelModbusDfltSerialOptions = "PanelModbusDfltSerialOptions";
        public static readonly string PanelPredefinedConnectionsOptions = "PanelPredefinedConnectionsOptions";        
        public static readonly string PanelComtradeFileNamingOptions = "PanelComtradeFileNamingOptions";
        public static readonly string PanelDefaultConnectionOptions = "PanelDefaultConnectionOptions";
        public static readonly string PanelIEC103Options = "PanelIEC103Options";
        public static readonly string PanelModules = "PanelModules";
        public static readonly string PanelPassword = "PanelPassword";
        public static readonly string PanelEvents = "PanelEvents";
    }
}
