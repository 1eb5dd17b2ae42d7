/*
 * Passes a config path and an install directory to the updater; any other argument count does
 * nothing.
 */
namespace Melrovex.Tools.IEDCAssemblyBindingPathsUpdater
{
    class Program
    {
        static void Main(string[] args)
        {
            if (args.Length != 2)
            {
                return;
            }
            Updater.Update(args[0], args[1]);
        }
    }
}
