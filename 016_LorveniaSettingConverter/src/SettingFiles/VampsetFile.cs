using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.SettingFiles
{
    /// <summary>
    /// A P3/P5 device setting file (.vf2, or .epz holding one). The setting text starts with a
    /// "***" header line; "[Group/Subgroup]" opens a group, and each "Name/@Property=Value" line
    /// gives one property of the parameter Name in that group. On save every line is written
    /// back as read, with the parameter's current property values.
    /// </summary>
    public abstract class VampsetFile : SettingFile
    {
        private static readonly Regex GroupRegex = new Regex(@"^\[(.*)\]$", RegexOptions.Compiled | RegexOptions.CultureInvariant);

        private static readonly Regex PropertyRegex = new Regex(@"^(\s*)(.+?)/@([^=]+)=(.*)$", RegexOptions.Compiled | RegexOptions.CultureInvariant);

        /// <summary>
        /// Per model: the file details that differ between models.
        /// </summary>
        protected static readonly Dictionary<string, VampsetFileInfo> FileInfos = new Dictionary<string, VampsetFileInfo>();

        /// <summary>
        /// The parameters by their own name ("/Name"); the first of a name wins.
        /// </summary>
        protected readonly Dictionary<string, VampsetFileParameter> internalSettings = new Dictionary<string, VampsetFileParameter>();

        protected readonly List<VampsetFileParameter> parametersRecLinkAdd = new List<VampsetFileParameter>();

        protected readonly SettingFileManager fileManager;

        /// <summary>
        /// The lines as read: a text line, or the parameter and property name a line stands for.
        /// </summary>
        private readonly List<(string Text, VampsetFileParameter Parameter, string Property)> lines = new List<(string, VampsetFileParameter, string)>();

        protected VampsetFile(string filePath, SettingFileType fileType, SettingFileManager fileManager, string filePrefix, string product)
            : base(filePath, fileType, filePrefix, product)
        {
            this.fileManager = fileManager;
        }

        public override void Clear()
        {
            base.Clear();
            internalSettings.Clear();
            parametersRecLinkAdd.Clear();
            lines.Clear();
        }

        /// <summary>
        /// The order code written in the file (OrderCode, else FlashOrderCode); null when the file
        /// cannot be read as a setting file.
        /// </summary>
        public static string GetOrderCode(string filePath, ErrorCollection errors)
        {
            string orderCode = null;
            var archive = new VampsetArchive(filePath);
            try
            {
                if (archive.Decompress())
                {
                    string flashOrderCode = null;
                    foreach (string line in File.ReadLines(archive.VampsetFilePath, Encoding.UTF8))
                    {
                        Match match = PropertyRegex.Match(line);
                        if (match.Success && match.Groups[3].Value.Trim() == "Value")
                        {
                            string name = match.Groups[2].Value.Trim();
                            if (name == "OrderCode" && orderCode == null)
                            {
                                orderCode = match.Groups[4].Value.Trim();
                            }
                            else if (name == "FlashOrderCode" && flashOrderCode == null)
                            {
                                flashOrderCode = match.Groups[4].Value.Trim();
                            }
                        }
                    }
                    orderCode = orderCode ?? flashOrderCode;
                }
            }
            catch (Exception ex)
            {
                errors.AddException(Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
            }
            finally
            {
                archive.Clear();
            }
            return orderCode;
        }

        protected abstract void ProcessParameter(VampsetFileParameter parameter);

        protected abstract bool LoadDevice();

        protected abstract bool LoadDisturbanceRecorder();

        protected abstract bool SaveDisturbanceRecorder();

        /// <summary>
        /// The value of a property of the parameter with the given own name ("/Name"); empty when
        /// there is none.
        /// </summary>
        protected string GetPropertyValue(string itemName, string propertyName)
        {
            return internalSettings.TryGetValue(itemName, out var parameter)
                ? parameter.GetScalarProperty(propertyName)?.GetValue() ?? string.Empty
                : string.Empty;
        }

        protected override bool LoadSettingsInternally()
        {
            Clear();

            var archive = new VampsetArchive(FilePath);
            bool success = archive.Decompress();
            AddErrors(archive);
            if (!success)
            {
                archive.Clear();
                return false;
            }

            try
            {
                ReadLines(archive.VampsetFilePath);
            }
            finally
            {
                archive.Clear();
            }

            return LoadDevice() && LoadDisturbanceRecorder();
        }

        private void ReadLines(string vampsetFilePath)
        {
            SettingGroup group = Root;
            string groupPath = string.Empty;
            var parameters = new Dictionary<string, VampsetFileParameter>();
            string[] text = File.ReadAllLines(vampsetFilePath, Encoding.UTF8);
            SetStepCount(text.Length);

            for (int i = 0; i < text.Length; i++)
            {
                string line = text[i];
                PerformStep();

                Match groupMatch = GroupRegex.Match(line.Trim());
                Match propertyMatch = PropertyRegex.Match(line);
                if (groupMatch.Success)
                {
                    groupPath = string.Empty;
                    group = Root;
                    foreach (string name in groupMatch.Groups[1].Value.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Trim()))
                    {
                        groupPath += "/" + name;
                        SettingGroup subGroup = group.Groups.FirstOrDefault(x => x.Name == name);
                        if (subGroup == null)
                        {
                            subGroup = new SettingGroup(name) { DisplayName = name, BaseDisplayName = group.FullDisplayName };
                            group.AddGroup(subGroup);
                        }
                        group = subGroup;
                    }
                    lines.Add((line, null, null));
                }
                else if (propertyMatch.Success)
                {
                    string nameIndent = propertyMatch.Groups[1].Value;
                    string name = propertyMatch.Groups[2].Value.Trim();
                    string propertyName = propertyMatch.Groups[3].Value.Trim();
                    string value = propertyMatch.Groups[4].Value;
                    string fullName = groupPath + "/" + name;

                    if (!parameters.TryGetValue(fullName, out var parameter))
                    {
                        parameter = new VampsetFileParameter(new ItemId(FileType, fullName, "/" + name), FilePrefix, name, nameIndent,
                            VampsetFileParameterType.NULL, VampsetFileParameterType.NULL, true)
                        {
                            Line = i + 1,
                            DisplayName = name,
                            BaseDisplayName = group.FullDisplayName
                        };
                        parameters.Add(fullName, parameter);
                        group.AddSetting(parameter);
                        if (!settings.ContainsKey(fullName))
                        {
                            settings.Add(fullName, parameter);
                        }
                        if (!internalSettings.ContainsKey(parameter.Id.ItemName))
                        {
                            internalSettings.Add(parameter.Id.ItemName, parameter);
                        }
                        ProcessParameter(parameter);
                    }

                    parameter.AddProperty(new SettingScalarProperty(parameter, propertyName, nameIndent, value, true));
                    lines.Add((line, parameter, propertyName));
                }
                else
                {
                    lines.Add((line, null, null));
                }
            }

            // A unit read before the value still applies to it.
            foreach (var parameter in parameters.Values)
            {
                parameter.SetUnit(parameter.Unit);
            }
        }

        /// <summary>
        /// Writes the settings to the file path, as .vf2 text or as an .epz archive after the
        /// target's extension.
        /// </summary>
        public bool SaveSettings(string filePath)
        {
            ClearErrors();
            bool success = SaveDisturbanceRecorder();

            string vampsetFilePath = Path.GetTempFileName();
            try
            {
                using (var writer = new StreamWriter(vampsetFilePath, false, new UTF8Encoding(false)))
                {
                    foreach (var line in lines)
                    {
                        if (line.Parameter == null)
                        {
                            writer.WriteLine(line.Text);
                            continue;
                        }

                        SettingProperty property = line.Parameter.GetProperty(line.Property);
                        if (property is SettingScalarProperty scalar)
                        {
                            writer.WriteLine("{0}{1}/@{2}={3}", scalar.NameIndent, line.Parameter.Name, line.Property, scalar.GetValue());
                        }
                        else if (property is SettingVectorProperty vector)
                        {
                            writer.WriteLine("{0}{1}/@{2}={3}", vector.NameIndent, line.Parameter.Name, line.Property, string.Join(",", vector.Values));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                AddException(Resources.AnExceptionOccurredWhileWritingTheFile, filePath, ex.Message);
                return false;
            }

            var archive = new VampsetArchive(FilePath);
            success &= archive.Compress(vampsetFilePath, filePath);
            AddErrors(archive);

            return success;
        }
    }
}
