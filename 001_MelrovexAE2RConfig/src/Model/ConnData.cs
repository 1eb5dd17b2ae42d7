using System.Collections.Generic;

namespace Melrovex.AE2RConfig.Model
{
    /// <summary>
    /// One connection entry of an AE2R ini file: the key "AExxx" of the section of the file's
    /// connection type, its value "ethernet address,device address,bus address" (Ethernet) or
    /// "device address,bus address" (serial, modem), and whether a password is stored for it.
    /// </summary>
    public class ConnData
    {
        public string ConfigurationName { get; private set; }
        public string EthAddress { get; private set; }
        public string DevAddress { get; private set; }
        public string BayAddress { get; private set; }
        public bool PassSet { get; private set; }

        /// <summary>
        /// The connection entries of the file, in the order of the file.
        /// </summary>
        public static List<ConnData> Read(IniFileManager iniManager)
        {
            string section = iniManager.IsEthernetINIFile ? IniFileManager.EthertnetSectionName
                : iniManager.IsSerialINIFile ? IniFileManager.SerialSectionName
                : IniFileManager.ModemSectionName;

            List<ConnData> result = new List<ConnData>();
            foreach (string key in iniManager.EnumSection(section))
            {
                List<string> fields = new List<string>(iniManager.GetSetting(section, key).Split(','));
                if (!iniManager.IsEthernetINIFile)
                {
                    fields.Insert(0, string.Empty);
                }
                while (fields.Count < 3)
                {
                    fields.Add(string.Empty);
                }

                result.Add(new ConnData
                {
                    ConfigurationName = key,
                    EthAddress = fields[0].Trim(),
                    DevAddress = fields[1].Trim(),
                    BayAddress = fields[2].Trim(),
                    PassSet = !string.IsNullOrEmpty(iniManager.GetSetting(IniFileManager.PasswordsSectionName, key))
                });
            }
            return result;
        }
    }
}
