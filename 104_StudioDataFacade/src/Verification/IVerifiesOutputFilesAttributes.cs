/*
 * Lets an implementing type expose and replace its array of file attribute verifiers.
 */
namespace Studio.Data.Facade.Verification
{
    public interface IVerifiesOutputFilesAttributes
    {
        IFileAttributesVerifier[] FileAttributesVerifiers { set; get; }
    }
}
