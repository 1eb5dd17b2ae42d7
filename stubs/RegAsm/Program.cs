// Stand-in for the .NET Framework's RegAsm.exe (COM registration of an assembly), a Windows
// host tool that is not here: it records what it was asked on its standard output and
// registers nothing.
using System;

namespace RegAsm
{
    class Program
    {
        static int Main(string[] args)
        {
            Console.WriteLine("RegAsm {0}", string.Join(" ", args));
            return 0;
        }
    }
}
