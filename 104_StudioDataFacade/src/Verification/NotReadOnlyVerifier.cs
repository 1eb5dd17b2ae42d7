/*
 * Passes a file without the ReadOnly attribute, or one that does not exist on disk.
 */
using System;
using System.IO;

namespace Studio.Data.Facade.Verification
{
    public class NotReadOnlyVerifier : AbstractFileAttributesVerifier, IFileAttributesVerifier
    {
        #region methods

        protected override bool VerifyFileAttributes(FileInfo fileInfo)
        {
            FileAttributes attributeToCompareWith = FileAttributes.ReadOnly;
            // The result starts as false, so an exception while reading attributes makes the check
            // fail.
            bool toReturn = false;
            try
            {
                if (fileInfo.Exists)
                    toReturn = (!((fileInfo.Attributes & attributeToCompareWith) == attributeToCompareWith));
                else
                    toReturn = true;
            }
            catch (Exception)
            {
            }
            return toReturn;
        }
        #endregion
    }
}
