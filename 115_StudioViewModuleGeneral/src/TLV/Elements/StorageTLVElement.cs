/*
 * Tree element for a storage proxy, labelled with the localized "System" prefix, whose colour,
 * font, tooltip and icon depend on whether the storage is loaded and whether security is enabled
 * on it.
 */
using System.Drawing;
using System.Text;

using Studio.Data.Library;
using Studio.Data.Model;
using System;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.General.TLV.Elements
{
	public class StorageTLVElement : TLVElement
	{
		#region Constructor
		public StorageTLVElement(StorageProxy el)
            : base(el)
		{
		}
		#endregion

		#region Presentation Properties
		protected override string GetPredecessor()
		{
			return Melrovex.Globalization.LanguageResources.GetString("System");
		}

		public override void Refresh()
		{
            base.Refresh();

			StorageProxy el = this.Data as StorageProxy;
			if (el != null)
			{
				GenericElementProxy<DataStorage> storage = el;
				// Not loaded gives gray, loaded with security enabled gives black, loaded without
				// it gives navy.
				ForeColor = (el.Loaded) ? (storage.TypedData.SecurityEnabled) ? Color.Black : Color.Navy : Color.Gray;
				NodeFont = (el.Loaded) ? BoldViewFont : DefaultViewFont;
				StringBuilder sb = new StringBuilder();
				sb.AppendFormat("{0}: {1}", storage.TypeName, storage.Name);
				if (!String.IsNullOrEmpty(storage.Description))
				{
					sb.AppendFormat("\r\n{0}", storage.Description);
				}
				// The tooltip reads "TypeName: Name", then the description line if there is one,
				// then "Loaded: Yes/No", and, only for a loaded storage, the access control line;
				// TypedData is read only in the loaded cases.
				sb.AppendFormat("\r\n{0}: {1}", 
					Melrovex.Globalization.LanguageResources.GetString("Loaded"), 
					Melrovex.Globalization.LanguageResources.GetString((el.Loaded) ? "Yes" : "No"));
				if (el.Loaded)
				{
					sb.AppendFormat("\r\n{0}: {1}",
						Melrovex.Globalization.LanguageResources.GetString("AccessControl"),
						Melrovex.Globalization.LanguageResources.GetString(storage.TypedData.SecurityEnabled ? "Enabled" : "Disabled"));
				}
				ToolTip = sb.ToString();
			}
		}

		public override int IndexIcon
		{
			get
			{
				StorageProxy el = this.Data as StorageProxy;
				if (el != null)
				{
					// Icon 1 for a loaded storage and 26 otherwise; data that is not a storage
					// proxy falls back to the base index.
					return (el.Loaded) ? 1 : 26;
				}
				return base.IndexIcon;
			}
		}

		public override int IndexExpandedIcon
		{
			// Expanded and collapsed nodes share the same icon.
			get { return IndexIcon;	}
		}
		#endregion
	}
}
