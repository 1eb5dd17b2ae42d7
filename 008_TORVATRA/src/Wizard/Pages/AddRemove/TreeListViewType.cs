/*
 * Three view kinds whose default underlying values are Model 0, Category 1 and Protocol 2.
 */
namespace TORVATRA.Wizard.Pages.AddRemove
{
    public enum TreeListViewType
    {
        Model,
        Category,
        Protocol
    }
}
