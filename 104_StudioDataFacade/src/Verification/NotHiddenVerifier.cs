/*
 * Passes a file that lacks the Hidden attribute, and also passes a file that does not exist. If
 * reading the attributes throws, the check fails, because the result starts as false and the catch
 * leaves it unchanged.
 */
using System.IO;

namespace Studio.Data.Facade.Verification
{
    public class NotHiddenVerifier : AbstractFileAttributesVerifier, IFileAttributesVerifier
    {
        #region methods

        protected override bool VerifyFileAttributes(FileInfo fileInfo)
        {
            FileAttributes attributeToCompareWith = FileAttributes.Hidden;
            bool toReturn = false;
            try
            {
                if (fileInfo.Exists)
                    toReturn = (!((fileInfo.Attributes & attributeToCompareWith) == attributeToCompareWith));
                else
                    toReturn = true;
            }
            catch (System.Exception)
            {
            }
            return toReturn;
        }

        #endregion
    }
}
