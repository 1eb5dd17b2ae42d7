using System;
using System.Text;

namespace cCryptoAPIs
{
	/// <summary>
	/// Forwards hashing and random-salt requests to native entry points. The x64 or the 32-bit
	/// variant is chosen per call by Environment.Is64BitProcess.
	/// </summary>
	internal class CsCryptoWrapper
	{
		/// <summary>
		/// hashedString and finalHashString are handed to the native call as StringBuilder buffers,
		/// and len is cast to uint.
		/// </summary>
		public uint cs_crypto_sha256_dll(StringBuilder hashedString, int len, StringBuilder finalHashString)
		{
			if (Environment.Is64BitProcess)
			{
				return Module1._cs_crypto_sha256_dll_x64(hashedString, (uint)len, finalHashString);
			}
			return Module1._cs_crypto_sha256_dll(hashedString, (uint)len, finalHashString);
		}

		public uint cs_crypto_sha256_with_salt_dll(StringBuilder hashedString, int len, StringBuilder saltData, StringBuilder finalHashString)
		{
			if (Environment.Is64BitProcess)
			{
				return Module1._cs_crypto_sha256_with_salt_dll_x64(hashedString, len, saltData, finalHashString);
			}
			return Module1._cs_crypto_sha256_with_salt_dll(hashedString, len, saltData, finalHashString);
		}

		public uint cs_crypto_generateRandomAlphaString(StringBuilder Salt, uint Size)
		{
			if (Environment.Is64BitProcess)
			{
				return Module1._cs_crypto_generateRandomAlphaString_x64(Salt, Size);
			}
			return Module1._cs_crypto_generateRandomAlphaString(Salt, Size);
		}
	}
}
