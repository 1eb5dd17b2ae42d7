using Lorvenia.Data.Enums;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IVerificationService
    {
        VerificationResult Verify(string filePath);
    }
}
