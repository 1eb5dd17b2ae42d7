/*
 * Checks and adjusts a setting cell's text value before transfer, choosing the check from the
 * cell's data type. Validate is the only public entry and hands the cell to one of four private
 * helpers: limited strings, index values, numbers with an optional unit, or binary flag strings.
 * The dialog-based helpers build a dialog from the cell's name, value and bounds and call its
 * Verify method. On success they write the adjusted text back into setting.Value. Any failure is
 * logged and returns false.
 */
using System;
using System.Linq;
using ZenleZa.Transfer.Common;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.Dialogs;

namespace ZenleZa.TransferCourier
{
	/// <summary>
	/// Validates setting data. Authoring tool repeats the validation code
	/// for every individual case, using different GUI. We do this to help
	/// the programmer readability and not to miss any steps per every case.
	/// </summary>
	public static class CourierSettingValidator
	{
		/// <summary>
		/// Limited chars should be used in many cases too.
		/// </summary>
		private static bool EditLimitedString(ref ASettingCellEx setting)
		{
			// When MaxValue is not a positive integer, maxLength stays at zero or below and the
			// two fallbacks apply. For MaxValue "abc" and value "Relay1" the limit becomes 6, and
			// with an empty value it becomes 20.
			int maxLength;
			Int32.TryParse(setting.MaxValue, out maxLength);

			if (maxLength <= 0)
			{
				maxLength = setting.Value.Length;
			}

			if (maxLength <= 0)
			{
				maxLength = 20;
			}

			string value = default(string);

			using (DialogString dialogValue = new DialogString(setting.Name, setting.Value, maxLength))
			{
				dialogValue.LimitCharsToCourierChars = true;

				// The first characters of MinValue and MaxValue are passed to the dialog as its
				// lowest and highest allowed characters.
				if (!string.IsNullOrEmpty(setting.MinValue))
				{
					dialogValue.MinChar = setting.MinValue[0];
				}

				if (!string.IsNullOrEmpty(setting.MaxValue))
				{
					dialogValue.MaxChar = setting.MaxValue[0];
				}

				string str = setting.Value.ToString();
				// On failure the dialog's message comes back in value, so value is what gets
				// logged.
				if (!dialogValue.Verify(ref str, ref value))
				{
					Logger.Error(value);
					return false;
				}

				setting.Value = str;
			}

			return true;
		}

		private static bool EditIndexWithMinMaxValue(ref ASettingCellEx setting)
		{
			string errorText = default(string);
			using (DialogSetting dialogTime = new DialogSetting(setting.Name, setting.Value, setting.IndexStrings, setting.MinValue, setting.MaxValue, setting.StepSize))
			{
				string value = setting.Value.ToString();
				if (!dialogTime.Verify(ref value, ref errorText))
				{
					Logger.Error(errorText);
					return false;
				}
				setting.Value = value;
				return true;
			}
		}
		
		private static bool EditNumericUnit(ref ASettingCellEx setting, bool roundToInteger)
		{
			string value = default(string);
			string errorText = default(string);
			string warningText = default(string);

			using (DialogNumeric dialogNumeric = new DialogNumeric(setting.Name, setting.Value, setting.MinValue, setting.MaxValue, setting.StepSize, setting.Unit))
			{
				value = setting.Value.ToString();

				// Only the text before the first letter is kept, so "12.5 ms" becomes "12.5 " and
				// is then trimmed to "12.5".
				if (!string.IsNullOrEmpty(setting.Unit))
				{
					// Remove unit.
					value = new string(value.TakeWhile(c => !char.IsLetter(c)).ToArray());
				}

				value = value.Trim();

				if (!dialogNumeric.Verify(ref value, ref errorText, ref warningText))
				{
					Logger.Error(errorText);
					return false;
				}

				// A warning does not fail validation; it is only logged and the value is still
				// stored.
				if (warningText.Length > 0)
				{
					Logger.Warning(warningText);
				}

				// Truncation works on the text: "12.7" becomes "12", while ".5" is kept because
				// its point is at index 0.
				if (roundToInteger)
				{
					// Only integer part. Round down.
					int pointIndex = value.LastIndexOf(".");
					if (pointIndex > 0)
					{
						value = value.Substring(0, pointIndex);
					}
				}
				setting.Value = value;
			}
			return true;
		}

		/// <summary>
		/// Checks the value without a dialog. The trimmed text is written back first and stays
		/// trimmed even when a check fails.
		/// </summary>
		private static bool EditBinaryFlags(ref ASettingCellEx setting)
		{
			// Binary values, like LEDs.
			setting.Value = setting.Value.Trim();

			// Every character must be '0' or '1', so an empty value passes this check.
			int binaryChars = setting.Value.ToCharArray().Count(c => { return c == '1' || c == '0'; });

			if (binaryChars != setting.Value.Length)
			{
				// No validation message was displayed.
				Logger.Error(string.Format("Expected binary text value for cell '{0}'.", setting.AddressAsHexString()));
				return false;
			}

			// When index strings exist, each character is one flag, so "1010" needs exactly four
			// of them.
			if (setting.IndexStrings != null)
			{
				if (setting.Value.Length != setting.IndexStrings.Count())
				{
					Logger.Error(string.Format("Length of binary text value should be {0}.", setting.IndexStrings.Count()));
					return false;
				}
			}

			return true;
		}

		public static bool Validate(ref ASettingCellEx setting)
		{
			// A Type that is not a tagDataType reaches the error at the end and returns false. So
			// do DateISO, TimeISO and any type not listed.
			if (setting.Type is ISetting.tagDataType dataType)
			{
				switch (dataType)
				{
					case ISetting.tagDataType.DateISO:
					case ISetting.tagDataType.TimeISO:
						break;

					case ISetting.tagDataType.Password:
					case ISetting.tagDataType.ASCII_UTF16:

					case ISetting.tagDataType.StringEnum: // This is actually KEY '/'
					case ISetting.tagDataType.PrimTransf: // KEYS '*' and '**'
					case ISetting.tagDataType.Dimension:
					case ISetting.tagDataType.SecTransf:
					case ISetting.tagDataType.None:
					case ISetting.tagDataType.Channel:
						return EditLimitedString(ref setting);

					case ISetting.tagDataType.Index: // KEY '$'
						return EditIndexWithMinMaxValue(ref setting);

					case ISetting.tagDataType.Flags:

					case ISetting.tagDataType.FlagEnum:
						return EditBinaryFlags(ref setting);

					case ISetting.tagDataType.TimeStamp:
					case ISetting.tagDataType.UnsignedWord:

					case ISetting.tagDataType.SignedWord:
					case ISetting.tagDataType.Time:

						// These types keep only the integer part, while MultipleWords and Double
						// below keep decimals.
						return EditNumericUnit(ref setting, true);

					case ISetting.tagDataType.MultipleWords:
					case ISetting.tagDataType.Double: // Can contain a decimal point.

						return EditNumericUnit(ref setting, false);
				}
			}

			Logger.Error("Data type is not yet supported by Transfer Tool.");
			return false;
		}
	}
}
