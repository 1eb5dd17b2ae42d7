using System;
using Xunit;

namespace JaldeMex.Tests
{
    /// <summary>
    /// A test of a job that needs WPF and the Windows named pipes (the agent's download queue and
    /// its single-instance launch). Mono has neither (no PresentationFramework/PresentationCore,
    /// no named-pipe channel in its WCF), so there the test is skipped; it runs on Windows.
    /// </summary>
    public sealed class WindowsDesktopFactAttribute : FactAttribute
    {
        public WindowsDesktopFactAttribute()
        {
            if (Type.GetType("Mono.Runtime") != null
                || Type.GetType("System.Windows.Application, PresentationFramework, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35") == null)
            {
                Skip = "Needs WPF and Windows named pipes (not on Mono)";
            }
        }
    }
}
