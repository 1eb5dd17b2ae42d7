/*
 * Lets an object expose a print configurator that can be asked to show itself.
 */
namespace Melrovex.Print.Document
{
    public interface IPrintConfigurator
    {
        void ShowConfigurator();
    }

    public interface IPrintConfiguratorProvider
    {
        IPrintConfigurator PrintConfigurator { get; }
    }
}
