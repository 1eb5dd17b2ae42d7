using TORVATRA.Wizard.Base;

namespace TORVATRA.Wizard.Pages
{
    /// <summary>
    /// Base of the data-model manager's wizard pages.
    /// </summary>
    public class TORVATRAPageBase : WizardPageBase
    {
    }
}
