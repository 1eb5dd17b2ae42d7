using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.ViewModels;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// The signing state shown with a conversion project.
    /// </summary>
    public class SignViewModel : WindowBehaviour, ISignViewModel
    {
    }
}
