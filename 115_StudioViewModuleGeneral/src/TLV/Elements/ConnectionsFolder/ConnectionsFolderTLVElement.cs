/*
 * Presents a connection folder as a view element: Refresh fills its caption and tooltip from
 * language resources, and two fixed icon indexes separate its collapsed and expanded looks.
 */
using Studio.Data.Library;
using Studio.Security;

namespace Studio.View.Module.General.TLV.Elements.ConnectionsFolder
{
    public class ConnectionsFolderTLVElement : TLVElement
    {
        public ConnectionsFolderTLVElement(ConnectionFolderProxy el)
            : base(el, string.Empty)
        {
        }

        public override void Refresh()
        {
            Text = Melrovex.Globalization.LanguageResources.GetString("Connections");
            // The caption uses a fixed resource key, but the tooltip is looked up by the wrapped
            // data's type name.
            ToolTip = Melrovex.Globalization.LanguageResources.GetString(Data.TypeName);

            Studio.Security.Tools.IsElementAccessible(Data.Data.Parent);
        }

        public override int IndexIcon
        {
            get { return 16; }
        }

        public override int IndexExpandedIcon
        {
            get { return 15; }
        }
    }
}
