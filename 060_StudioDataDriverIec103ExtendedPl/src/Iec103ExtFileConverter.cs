/*
 * Provides two file converters for producing binary files. Each builds a progress message in its
 * constructor, and each catches exceptions, writes them to debug output and returns a status that
 * names the failing step. The BTC-to-BIN converter reports Success from InitializeConversion and
 * FinalizeConversion without calling anything. The HEX-to-BIN converter passes each step to the
 * static Iec103ExtPlatform: InitializeConversion and FinalizeConversion open and close the
 * platform's conversion session around Convert calls, and the message list is read from and
 * cleared on that platform.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using Studio.Data.Model.Interface;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
	#region BTC converters

	/// <summary>
	/// This class implements Iec103 BTC to BIN file converter.
	/// </summary>
	public partial class Iec103ExtPlatformBTCFileConverterBtcToBin : IFileConverter, IDisposable
	{
		/// <see cref="IFileConverter"/>
		private string conversionMessage;
		private int errorCount;
		/// <see cref="IFileConverter"/>
		public virtual string ConversionMessage
		{
			get { return conversionMessage; }
		}

		/// <summary>
		/// Constructs a new Iec103ExtPlatformBTCFileConverterBtcToBin.
		/// </summary>
		public Iec103ExtPlatformBTCFileConverterBtcToBin()
		{
			errorCount = 0;

			try
			{
				// The message is the localized "ConvertingToBinaryFile" resource with "..."
				// appended. If the lookup throws, the message becomes empty, so a failing resource
				// lookup does not escape the constructor.
				conversionMessage = string.Format("{0}...",
					Melrovex.Globalization.LanguageResources.GetString("ConvertingToBinaryFile"));
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionMessage = string.Empty;
			}
		}

		#region IDisposable Members

		/// <see cref="IDisposable"/>
		public void Dispose()
		{
			// Dispose(true) runs the overridable cleanup hook, which is empty here, so derived
			// classes can add cleanup there.
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
		}

		#endregion

		#region IFileConverter Members


		/// <see cref="IFileConverter"/>
		public virtual ConversionStatus InitializeConversion()
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;

			try
			{
				// Returns Success at once; no platform call is made at this step.
				return conversionStatus;
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Initialize;
			}
			return conversionStatus;
		}



		/// <see cref="IFileConverter"/>
		public virtual ConversionStatus FinalizeConversion()
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;

			try
			{
				// Returns Success at once, matching InitializeConversion in this converter.
				return conversionStatus;
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Finalize;
			}
			return conversionStatus;
		}

		/// <see cref="IFileConverter"/>
		public virtual void ClearConversionMessagesList()
		{}
		#endregion
	}

	#endregion

	#region Hex converters

	/// <summary>
	/// This class implements Iec103 HEX to BIN file converter.
	/// </summary>
	public class Iec103ExtPlatformBTCFileConverterHexToBin : IFileConverter, IDisposable
	{
		/// <see cref="IFileConverter"/>
		private string conversionMessage;
		/// <see cref="IFileConverter"/>
		public virtual string ConversionMessage
		{
			get { return conversionMessage; }
		}

		/// <summary>
		/// Constructs a new Iec103ExtPlatformBTCFileConverterHexToBin.
		/// </summary>
		public Iec103ExtPlatformBTCFileConverterHexToBin()
		{
			try
			{
				conversionMessage = string.Format("{0}...",
					Melrovex.Globalization.LanguageResources.GetString("ConvertingToBinaryFile"));
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionMessage = string.Empty;
			}
		}

		#region IDisposable Members

		/// <see cref="IDisposable"/>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
		}

		#endregion

		#region IFileConverter Members

		/// <see cref="IFileConverter"/>
		public virtual ConversionStatus InitializeConversion()
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;

			try
			{
				// Any platform return code other than Iec103Success is reported as
				// ConversionStatus.Initialize. A thrown exception gives the same status after
				// being logged, so callers see one failure value for both cases.
				if (Iec103ExtPlatform.InitalizeConversion() != Iec103ExtPlatform.Iec103Success)
				{
					conversionStatus = ConversionStatus.Initialize;
				}
				return conversionStatus;
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Initialize;
			}
			return conversionStatus;
		}
		
		/// <see cref="IFileConverter"/>
		public virtual ConversionStatus Convert(string sourcePath, ref string destinationPath)
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;
	
			try
			{
				// destinationPath is passed by ref, so the platform call can set the output path
				// that the caller receives. A success code still counts as failure when the path
				// comes back null or empty: for example, Iec103Success with a null path returns
				// ConversionStatus.Convert.
				if ((Iec103ExtPlatform.SingleConvert(sourcePath, ref destinationPath) != Iec103ExtPlatform.Iec103Success) ||
					(string.IsNullOrEmpty(destinationPath)))
				{
					conversionStatus = ConversionStatus.Convert;
					return conversionStatus;
				}

				return conversionStatus;
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Convert;
			}
			return conversionStatus;
		}

		/// <see cref="IFileConverter"/>
		public virtual ConversionStatus FinalizeConversion()
		{
			ConversionStatus conversionStatus = ConversionStatus.Success;

			try
			{
				// Ends the platform conversion session; a non-success code or an exception gives
				// ConversionStatus.Finalize.
				if (Iec103ExtPlatform.UninitializeConversion() != Iec103ExtPlatform.Iec103Success)
				{
					conversionStatus = ConversionStatus.Finalize;
				}
				return conversionStatus;
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
				conversionStatus = ConversionStatus.Finalize;
			}
			return conversionStatus;
		}


		/// <see cref="IFileConverter"/>
		public virtual List<string> GetConversionMessagesList()
		{
			// Starts with an empty list, so an exception from the platform call returns an empty
			// list instead of propagating; otherwise whatever list the platform returns is passed
			// through.
			List<string> conversionMessageList = new List<string>();

			try
			{
				conversionMessageList = Iec103ExtPlatform.GetConversionMessagesListRaw();
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
			}
			return conversionMessageList;
		}


		/// <see cref="IFileConverter"/>
		public virtual void ClearConversionMessagesList()
		{
			try
			{
				// Clears the message list kept by the platform; failures are only written to debug
				// output and are not reported to the caller.
				Iec103ExtPlatform.ClearConvertMsgList();
			}
			catch (Exception e)
			{
				Debug.WriteLine(string.Format("Exception occurred {0}", e.Message));
			}
		}
		#endregion
	}
	#endregion
}
