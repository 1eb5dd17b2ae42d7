/*
 * Carries the outcome of one verification: the file that was checked and whether the check failed.
 * Both values are set only by the constructor.
 */
using System;
using System.IO;

namespace Studio.Data.Facade.Verification
{
    public class VerificationEventArgs : EventArgs
    {
        public FileInfo FileInfo { get; private set; }
        public bool VerificationFailed { get; private set; }

        public VerificationEventArgs(FileInfo fileInfo, bool verificationFailed)
        {
            FileInfo = fileInfo;
            VerificationFailed = verificationFailed;
        }
    }
}
