using System;
using System.IO;
using System.Reflection;
using MelbeZo.Communication_Settings;
using Xunit;

namespace MelbeZo.Tests
{
    public class CommunicationSettingsTests
    {
        [Fact]
        public void CommunicationSetupIsSavedAndReadBack()
        {
            string file = Path.Combine(Path.GetTempPath(), "mz" + Guid.NewGuid().ToString("N") + ".ini");
            typeof(UserSettings).GetField("FILE_NAME", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, file);
            try
            {
                Communication.InitCommunicationSettings();
                CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr = "127.0.0.1";
                CommunicationSettings.gEthernetSettingsPhaseA.u16TcpPortNo = 5001;
                CommunicationSettings.gFrontSerialSettings.u16BaudRate = 9600;
                Communication.gPollTimer = 3500;
                Assert.True(UserSettings.WriteUserSettings());

                Communication.InitCommunicationSettings();
                Communication.gPollTimer = 0;
                UserSettings.LoadUserSettings();

                Assert.Equal("127.0.0.1", CommunicationSettings.gEthernetSettingsPhaseA.strIpAddr);
                Assert.Equal(5001, CommunicationSettings.gEthernetSettingsPhaseA.u16TcpPortNo);
                Assert.Equal(9600, CommunicationSettings.gFrontSerialSettings.u16BaudRate);
                Assert.Equal(3500, Communication.gPollTimer);
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
