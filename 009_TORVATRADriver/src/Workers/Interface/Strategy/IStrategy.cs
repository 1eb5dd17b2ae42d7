/*
 * Base of every strategy: exposes the BackgroundOperation that owns it.
 */
namespace TORVATRA.Driver.Workers.Interface.Strategy
{
    public interface IStrategy
    {
        BackgroundOperation Owner { get; }
    }
}
