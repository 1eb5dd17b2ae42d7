using System;
using JaldeMex.SoftwareUpdate;
using Xunit;

namespace JaldeMex.Tests
{
    [Collection("JaldeMex")]
    public class LaunchManagerTests
    {
        public LaunchManagerTests()
        {
            HiddenStrings.Ensure();
        }

        [WindowsDesktopFact]
        public void FirstLaunchBecomesTheAgentAndALaterOneHandsOverItsCommandLine()
        {
            using (Sandbox sandbox = new Sandbox())
            {
                try
                {
                    Assert.Equal(LaunchResult.NewServerCreated, LaunchManager.LaunchOrConnect());
                    UpdateManagerPersistent.SetLastInfosToNowAndSave();
                    // The second launch hands the command line (which holds the reset switch) over.
                    Assert.Equal(LaunchResult.Succeeded, LaunchManager.LaunchOrConnect());
                    Assert.Equal(DateTime.MinValue, UpdateManagerPersistent.LastInfoOnNewCriticalUpdates);
                }
                finally
                {
                    LaunchManager.StopServiceHost();
                }
            }
        }
    }
}
