// Stand-in for the monitoring tool Monitoring.exe that the 093 launcher deploys and starts (a
// native program that is not here): it reports the arguments it was started with and the files
// deployed beside it, then exits.
using System;
using System.IO;

namespace Monitoring
{
    class Program
    {
        static int Main(string[] args)
        {
            Console.WriteLine("Monitoring started with: {0}", string.Join(" ", args));
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
            {
                Console.WriteLine("Deployed: {0}", Path.GetFileName(file));
            }
            return 0;
        }
    }
}
