using System.Globalization;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;

namespace Studio.View.Module.Connection.TLV.Elements.Connection
{
    /// <summary>
    /// Connection element of the system tree; as for device ports, a connection that is not the
    /// default one is shown in italic gray.
    /// </summary>
    public class ConnectionTLVElement : TLVElement
    {
        public ConnectionTLVElement(IConnectionProxy el)
            : base(el)
        {
        }

        protected override string GetPredecessor()
        {
            return LanguageResources.GetString("Connection");
        }

        public override void Refresh()
        {
            base.Refresh();

            if (this.Data != null)
            {
                DataConnection dataConnection = this.Data.Data as DataConnection;

                if (dataConnection != null)
                {
                    NodeFont = (dataConnection.IsDefault) ? DefaultViewFont : ItalicViewFont;
                    ForeColor = (dataConnection.IsDefault) ? System.Drawing.Color.Black : System.Drawing.Color.Gray;
                    ToolTip = string.Format(CultureInfo.InvariantCulture, "{0}\r\n{1}: {2}"
                                            , ToolTip
                                            , LanguageResources.GetString("IsDefault")
                                            , LanguageResources.GetString(dataConnection.IsDefault ? "Yes" : "No"));
                }
            }
        }
    }
}
