/*
 * Shared base for translation dictionaries. Subclasses load dictionary files and implement the
 * Translate methods, while this class supplies the device, the language, the per-device exclusion
 * list and the helpers those implementations call. The exclusion list is fetched once in the
 * constructor. IsExcluded treats a missing list or a null name as not excluded. GetParameterName
 * turns the special channel text into the device application name, which callers then use as the
 * parameter name for exclusion checks.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using System;
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public abstract class VampsetDictionary : ITranslationDictionary
    {
        protected const string ParameterDescriptionStart = "T>";

        protected readonly ITranslationExclusions exclusions;

        public abstract bool Load(string filePath, bool reference);

        public abstract string TranslateLabel(string name, string text);

        public abstract string TranslateDescription(string name, string text);

        public abstract string TranslateEnum(string name, string text);

        public abstract string TranslateChannel(string name, string text, string channelDescription, string channelLabel);

        public abstract string TranslateChannelLabel(string text, string description);

        public abstract string TranslateChannelDescription(string text, string label);

        public IDevice Device { get; }

        public string Language { get; }

        protected VampsetDictionary(IDevice device, string language)
        {
            this.Device = new Device(device);
            this.Language = language;

            // May be null; IsExcluded guards against that.
            this.exclusions = Translator.GetExclusions(device);
        }

        public string GetLinkTarget(string linkName)
        {
            // Names not present in Links give null.
            return Links.TryGetValue(linkName, out string linkTarget) ? linkTarget : null;
        }

        protected bool IsExcluded(string name, ParameterAttributeType attribute)
        {
            return (name != null) && (this.exclusions != null) && this.exclusions.Contains(name, attribute);
        }

        protected string GetParameterName(string text)
        {
            // Only text equal to ParameterDescriptionStart gives a name; any other text gives
            // null, which IsExcluded reports as not excluded.
            return (string.Compare(text, ParameterDescriptionStart) == 0) ? this.Device.Application : null;
        }

        // Special text
        protected static readonly Dictionary<string, string> Links = new Dictionary<string, string>()
        {
            { "Feeder", "D_TO1F" },
            { "Generator", "D_TO1G" },
            { "Line", "D_TO1L" },
            { "Motor", "D_TO1M" },
            { "Transform", "D_TO1T" }
        };
    }
}
