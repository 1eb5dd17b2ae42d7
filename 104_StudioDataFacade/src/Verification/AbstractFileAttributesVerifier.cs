/*
 * Runs one attribute check on a file and reports it through two events: OnVerifying is raised
 * before the check, and OnVerified after it with the file and a failure flag. Subclasses supply
 * the check in VerifyFileAttributes. An exception thrown by that check counts as a failure.
 * Exceptions thrown by event handlers are caught and dropped, so a handler cannot stop Verify.
 */
using System;
using System.IO;

namespace Studio.Data.Facade.Verification
{
    public abstract class AbstractFileAttributesVerifier : IFileAttributesVerifier
    {
        #region Events
        protected abstract bool VerifyFileAttributes(FileInfo fileInfo);
        public event EventHandler OnVerifying;
        private void EventOnVerifying()
        {
            try
            {
                if (OnVerifying != null)
                    OnVerifying(this, EventArgs.Empty);
            }
            catch (Exception) { }
        }

        public event EventHandler<VerificationEventArgs> OnVerified;
        private void EventOnVerified(VerificationEventArgs args)
        {
            try
            {
                if (OnVerified != null)
                    OnVerified(this, args);
            }
            catch (Exception) { }
        }
        #endregion
        #region methods

        public void Verify(string fileName)
        {
            EventOnVerifying();
            FileInfo fileInfo = new FileInfo(fileName);
            VerificationEventArgs args = null;
            try
            {
                bool passed = VerifyFileAttributes(fileInfo);
                // The check returns true when the file passes, so the failure flag is its
                // negation.
                args = new VerificationEventArgs(fileInfo, !passed);
            }
            catch (Exception)
            {
                args = new VerificationEventArgs(fileInfo, true);
            }
            finally
            {
                EventOnVerified(args);
            }
        }
        #endregion
    }
}
