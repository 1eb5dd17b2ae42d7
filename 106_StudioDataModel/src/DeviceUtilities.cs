/*
 * Helpers that derive device names and types. DefaultDeviceName builds a file-name-safe name from
 * protocol, type and model. ObtainDeviceType infers a DeviceTypeEnum from a name and protocol
 * through ordered tests where the first match wins.
 */
namespace Studio.Data.Model
{
	using System;
	using System.Globalization;
	using System.Text;
	using Studio.Settings;

	public class DeviceUtilities
	{
		#region Public Methods
		public static string DefaultDeviceName(int protocolType, string type, string model)
		{
			StringBuilder name = new StringBuilder();

			if (protocolType == (Int32)ProtocolIdEnum.IEC103)
			{
				// With a model, IEC103 names come from the configured format with type and model
				// as arguments; without one, the type alone is used.
				if (!string.IsNullOrEmpty(model))
				{
                    name.AppendFormat(Studio.Settings.Properties.Settings.Default.IEC103PresentedTypeAndModelNameFormat, type, model);
				}
				else
				{
					name.Append(type);
				}
			}
			else
			{
				// For other protocols, a type containing "?" is replaced by the model, e.g. type
				// "P?" with model "X1" gives "X1". A null type throws here.
				if (type.Contains("?"))
				{
					name.Append(model);
				}
				else
				{
					name.Append(type);
				}
			}

			// Each invalid path or file-name character becomes '_', e.g. "A/B" gives "A_B";
			// trimming comes last.
			foreach (char c in System.IO.Path.GetInvalidPathChars())
			{
				name.Replace(c, '_');
			}

			foreach (char c in System.IO.Path.GetInvalidFileNameChars())
			{
				name.Replace(c, '_');
			}

			return name.ToString().Trim();
		}
		
		public static DeviceTypeEnum ObtainDeviceType(string deviceName, Int32 deviceProtocol)
		{
			DeviceTypeEnum deviceType = DeviceTypeEnum.None;
			// Invariant lowercasing makes the tests below case-insensitive; a null name throws
			// here.
			string testStringLower = deviceName.Trim().ToLower(CultureInfo.InvariantCulture);

			// Let's skip "FENNOZA " character at the beginning of the deviceName, if present...
			Int32 indexOfFennoza = testStringLower.IndexOf("fennoza ");
			if (indexOfFennoza >= 0)
			{
				// Skips the prefix and the six characters of "fennoza "; anything before the prefix
				// is dropped as well.
				testStringLower = testStringLower.Substring(indexOfFennoza + 6).Trim();
			}
			Int32 testStringLoweLength = testStringLower.Length;
				
			// Each test runs only while the type is still None. For IEC103, an exact "s30" gives
			// S30 and every other name gives PX30, so the name tests never apply there.
			if ((deviceType == DeviceTypeEnum.None) && (deviceProtocol == (Int32)ProtocolIdEnum.IEC103) && (testStringLower.Equals("s30")))
			{
				deviceType = DeviceTypeEnum.S30;
			}

			if ((deviceType == DeviceTypeEnum.None) && (deviceProtocol == (Int32)ProtocolIdEnum.IED) && (testStringLower.Equals("p3")))
			{
				deviceType = DeviceTypeEnum.P3;
			}

			if ((deviceType == DeviceTypeEnum.None) && (deviceProtocol == (int)ProtocolIdEnum.IED) && (testStringLower.Equals("p5")))
			{
				deviceType = DeviceTypeEnum.P5;
			}

			if ((deviceType == DeviceTypeEnum.None) && (deviceProtocol == (Int32)ProtocolIdEnum.IEC103))
			{
				deviceType = DeviceTypeEnum.PX30;
			}

			if ((deviceType == DeviceTypeEnum.None) && (testStringLower.IndexOf("modulex") >= 0))
			{
				deviceType = DeviceTypeEnum.Modulex;
			}

			// Names starting with "p" and at least three characters long are classified by their
			// third character, e.g. "p631" gives PX30 from '3'.
			if ((deviceType == DeviceTypeEnum.None) && (testStringLoweLength >= 3) && (testStringLower[0] == 'p'))
			{
				switch (testStringLower[2])
				{
					case 'f': // PXF
					case 'g': // PXG 
					case 'm': // PXM
					case 'p': // PXP
					case 'v': // PXV
					case '1': // PX1
						deviceType = DeviceTypeEnum.PX10;
						break;

					case '2': // PX2
						deviceType = DeviceTypeEnum.PX20;
						break;

					case '3': // PX3
						deviceType = DeviceTypeEnum.PX30;
						break;

					case '4': // PX4
						deviceType = DeviceTypeEnum.PX40;
						// A fourth character 1 to 3 makes it P740: "p741" gives P740, "p74"
						// stays PX40.
						if ((testStringLower[1] == '7') && (testStringLoweLength >= 4) && ((testStringLower[3] == '1') || (testStringLower[3] == '2') || (testStringLower[3] == '3')))
						{
							// P740
							deviceType = DeviceTypeEnum.P740;
						}
						break;

					// The name starts with 'p', so no later first-letter test matches; e.g. "pxz1"
					// returns None.
					default:
						deviceType = DeviceTypeEnum.None;
						break;
				}
			}

			// First-letter fallbacks; an empty name matches none of them and stays None.
			if ((deviceType == DeviceTypeEnum.None) && (testStringLoweLength > 0) && (testStringLower[0] == 'v'))
			{
				deviceType = DeviceTypeEnum.PX10;
			}

			if ((deviceType == DeviceTypeEnum.None) && (testStringLoweLength > 0) && (testStringLower[0] == 'm'))
			{
				deviceType = DeviceTypeEnum.MSeries;
			}

			if ((deviceType == DeviceTypeEnum.None) && (testStringLoweLength > 0) && (testStringLower[0] == 'k'))
			{
				deviceType = DeviceTypeEnum.KSeries;
			}

			if ((deviceType == DeviceTypeEnum.None) && (testStringLoweLength > 0) && (testStringLower[0] == 'l'))
			{
				deviceType = DeviceTypeEnum.LSeries;
			}

			return deviceType;
		}

		/// <summary>
		/// Formats with the invariant culture, whereas AppendFormat in DefaultDeviceName uses the
		/// current culture.
		/// </summary>
		public static string ConstructIEC103DeviceModel(string deviceType, string softwareVersion)
		{
			return String.Format(CultureInfo.InvariantCulture, Studio.Settings.Properties.Settings.Default.IEC103PresentedTypeAndModelNameFormat, deviceType, softwareVersion);
		}
		#endregion
	}
}
