/*
 * A file proxy whose InfoFileIsSupported reports the inherited IsSupported flag as the localized
 * "Yes" or "No". It is shown read-only under the "Verified" display name.
 */
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Library.File;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Library
{
	public class Iec61850Ed2FileProxy : FileProxy
	{
		[ReadOnly(true), GlobalizedCategory("GeneralInformation"), Browsable(true), GlobalizedDisplayName("Verified"), GlobalizedDescription("Verified")]
		public override string InfoFileIsSupported
		{
			get
			{
				return LanguageResources.GetString(base.IsSupported ? "Yes" : "No");
			}
		}
		public Iec61850Ed2FileProxy(DataFile element) : base(element)
		{
		}
	}
}
