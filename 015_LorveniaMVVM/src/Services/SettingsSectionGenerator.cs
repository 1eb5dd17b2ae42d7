/*
 * Derives from ConversionComponent and keeps the UI settings passed at construction. It also holds
 * constants for a three-placeholder id format, input and output prefixes and a default property
 * name. GetSettingPrefix maps a device type to one of the two prefixes.
 */
using Lorvenia.Data.Models;
using Lorvenia.Data.Schemas.ConversionTemplates;
using Lorvenia.MVVM.Generic;
using System.Collections.Generic;
using Lorvenia.Data.Enums;

namespace Lorvenia.MVVM.Services
{
    public class SettingsSectionGenerator : ConversionComponent
    {
        private ICollection<UISettingModel> _settings;

        public const string IdPattern = "{0}{1}/{2}";
        public const string OutputPrefix = "output";
        public const string InputPrefix = "input";
        public const string DefaultProperty = "@Value";

        public SettingsSectionGenerator(ICollection<UISettingModel> settings)
        {
            _settings = settings;
        }

        public override void Process(template template)
        {

        }

        private void ProcessRules(setting setting, UISettingModel settingModel)
        {
        }

        /// <summary>
        /// DeviceType.P5 gives "output"; every other device type gives "input".
        /// </summary>
        private string GetSettingPrefix(DeviceType type)
        {
            if (type == DeviceType.P5)
            {
                return OutputPrefix;
            }

            return InputPrefix;
        }
    }
}
