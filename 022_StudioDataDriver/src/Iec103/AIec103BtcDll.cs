/*
 * Declares cdecl entry points of studio.iec103btc.dll: init, shutdown and resource reload, model
 * creation, the BTC-to-BIN and hex conversions, an availability check and a validation-message
 * query. Strings cross as sbyte* pointers to null-terminated bytes that the caller allocates and
 * frees. Every function returns an int. Parameters such as errorCount and pAvailable are int*
 * pointers, so native code can write a second value back into caller memory. The struct holds no
 * instance data; it only groups these static externs.
 */
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Iec103
{
	internal struct AIec103BtcDll
	{
		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcInit", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcInit(sbyte* strBaseDir, sbyte* strProgDir);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcCreate", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcCreate(sbyte* strModelFileName, sbyte* outFileName);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcConvertBtcToBin", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcConvertBtcToBin(sbyte* szSrcPath, sbyte* destinationPath, int* errorCount);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcCheckAvailability", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcCheckAvailability(sbyte* strModelFileName, int* pAvailable);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103DevelTest", CallingConvention = CallingConvention.Cdecl)]
		public extern static int Iec103DevelTest();

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcShutDown", CallingConvention = CallingConvention.Cdecl)]
		public extern static int Iec103BtcShutDown();

		/// <summary>
		/// No buffer length is passed, so the size of msg is set entirely by the caller's
		/// allocation.
		/// </summary>
		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcGetValidationMessage", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcGetValidationMessage(sbyte* msg);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcReloadResources", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcReloadResources(sbyte* strLang);

		[DllImport("studio.iec103btc.dll", EntryPoint = "Iec103BtcConvertToHex", CallingConvention = CallingConvention.Cdecl)]
		public extern unsafe static int Iec103BtcConvertToHex(sbyte* strInFileName, sbyte* strOutFileName, int dataType);
	} // end of struct AIec103BtcDll

} // end of namespace
