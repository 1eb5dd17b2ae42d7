/*
 * The contract each options page implements: category path, show and hide notifications, refresh,
 * and validation that hands back an error message by reference.
 */
namespace Studio.View.Panel.Options.Pages
{
    public interface IOptionsPage
    {
        string[] GetOptionsCategory();

        void OnPageShow();
        void OnPageHide();

        void UpdatePage();

        bool ValidateConfiguration(ref string errorMsg);
    }
}
