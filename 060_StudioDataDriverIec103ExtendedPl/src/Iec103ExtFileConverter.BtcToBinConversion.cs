using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using Studio.Data.Model.Interface;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	public partial class Iec103ExtPlatformBTCFileConverterBtcToBin
	{
		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcConvertBtcToBin", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
		private static extern int Iec103BtcConvertBtcToBin(string szSrcPath, string destinationPath, ref int errorCount);

		/// <summary>
		/// Converts a .btc settings file to the device's binary form with the BTC library. With
		/// no destination given, the binary goes beside the source with the extension .bin.
		/// </summary>
		public virtual ConversionStatus Convert(string sourcePath, ref string destinationPath)
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;

			try
			{
				if (string.IsNullOrEmpty(destinationPath))
				{
					destinationPath = Path.ChangeExtension(sourcePath, ".bin");
				}

				errorCount = 0;
				if (Iec103BtcConvertBtcToBin(sourcePath, destinationPath, ref errorCount) != Iec103ExtPlatform.Iec103Success || errorCount != 0)
				{
					conversionStatus = ConversionStatus.Convert;
				}
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Convert;
			}
			return conversionStatus;
		}

		/// <summary>
		/// One message with the error count of the last conversion, none when it had no errors.
		/// </summary>
		public virtual List<string> GetConversionMessagesList()
		{
			List<string> conversionMessageList = new List<string>();
			if (errorCount != 0)
			{
				conversionMessageList.Add(string.Format("{0} {1}", ConversionMessage, errorCount));
			}
			return conversionMessageList;
		}
	}
}
