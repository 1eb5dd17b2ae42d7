using System;
using System.Linq;
using ZenleZa.Transfer.Common;

namespace ZenleZa.TransferCourier
{
	/// <summary>
	/// Data formated to be generic that also common interface uses to share data.
	/// </summary>
	internal class TransferCourierDeviceData : TransferDeviceData
	{
		/// <summary>
		/// Instead of only Courier device this platform defines property also for Modbus devices
		/// specifies device edition because same software version can be in different types of devices.
		/// </summary>
		public enum CalvitecEdition
		{
			/// <summary>
			/// Numeric values are explicit, so existing numbers should not be changed.
			/// </summary>
			NonCalvitec = 0,
			Edition_1 = 1,
			Edition_2 = 2,
			Other = 3
		}

		public string Description { get; set; }
		public string PlantReference { get; set; }
		public string SerialNumber { get; set; }
		public string SoftwareReference { get; set; }
		public string Banner { get; set; }
		public CalvitecEdition CalvitecPx40Edition { get; set; }
		public bool IsIEC61850Supported { get; set; }

		/// <summary>
		/// Issue letter is combined from the last part of software version.
		/// </summary>
		public string ModelIssue
		{
			get
			{
				string issue = string.Empty;

				// Throws when SoftwareReference is null; a one-character or empty reference gives
				// an empty issue.
				int versionLength = SoftwareReference.Length;
				if (versionLength > 1)
				{
					// "ABC_D" gives "D"; with no underscore in that spot the last two characters
					// are used, so "ABCDE" gives "DE".
					if (SoftwareReference[versionLength - 2] == '_')
					{
						issue = SoftwareReference.Substring(versionLength - 1);
					}
					else
					{
						issue = SoftwareReference.Substring(versionLength - 2);
					}
				}

				return issue;
			}
		}

		public override string ToString()
		{
			// Only for logging; the text follows the property values as they currently stand.
			return $"Device Type: '{this.Type}', Model: '{this.Model}', Serial: '{this.SerialNumber}', Software Reference: '{this.SoftwareReference}', Plant Reference: '{this.PlantReference}', Description: '{this.Description}', Banner: '{this.Banner}', CalvitecPx40Edition: '{this.CalvitecPx40Edition}'";
		}
	}
}
