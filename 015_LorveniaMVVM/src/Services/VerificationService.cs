/*
 * Checks a file's embedded approval key against its content. The content reader must run first,
 * since it both returns the text without the key and sets Key. A blank key yields NoSign, a key
 * equal to the encrypted content yields OK, and any other key yields Error.
 */
using System;
using Lorvenia.Data.Enums;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Services.Crypto;

namespace Lorvenia.MVVM.Services
{
    public class VerificationService : IVerificationService
    {
        private readonly IContentReaderService _contentReaderService;
        public VerificationService(IContentReaderService contentReaderService)
        {
            _contentReaderService = contentReaderService;
        }
        public VerificationResult Verify(string filePath)
        {
            string content = _contentReaderService.ReadContent(filePath);
            if (string.IsNullOrWhiteSpace(_contentReaderService.Key))
            {
                return VerificationResult.NoSign;
            }

            bool isVerified = Verify(content, _contentReaderService.Key);
            if (isVerified)
            {
                return VerificationResult.OK;
            }

            return VerificationResult.Error;
        }

        private static bool Verify(string content, string key)
        {
            // The content is encrypted with the project's Rijndael helper using AESProvider, and
            // the output is compared to the stored key with an invariant-culture, case-sensitive
            // comparison.
            string currHash = Rijndael.Encrypt(content, Rijndael.EncryptionMethod.AESProvider);
            return string.Equals(key, currHash, StringComparison.InvariantCulture);
        }
    }
}
