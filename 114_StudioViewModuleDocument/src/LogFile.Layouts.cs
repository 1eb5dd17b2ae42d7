using Studio.Data.Driver;
using Studio.Data.Driver.File;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Melrovex.Globalization;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// The two layouts of the measurements log: landscape writes one line per readout (the time,
    /// then one column per setting, under a header line of the setting names); portrait writes one
    /// block per readout, a line per setting with the time, the name and the value.
    /// </summary>
    public partial class LogFile
    {
        private void SaveLogLandcape(StreamWriter stream)
        {
            List<ISetting> settings = SelectedSettings();
            string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;

            // A new or overwritten file starts with the header line.
            if (NewFile || !Append)
            {
                List<string> names = new List<string> { LanguageResources.GetString("Time") };
                foreach (ISetting setting in settings)
                    names.Add(setting.Name.Trim());
                stream.WriteLine(string.Join(separator, names.ToArray()));
                NewFile = false;
                Append = true;
            }

            List<string> values = new List<string> { CurrentTime() };
            foreach (ISetting setting in settings)
                values.Add(ValueToPresent(setting));
            stream.WriteLine(string.Join(separator, values.ToArray()));
            stream.Flush();
        }

        private void SaveLogPortrait(StreamWriter stream)
        {
            string separator = CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            string time = CurrentTime();
            foreach (ISetting setting in SelectedSettings())
                stream.WriteLine(string.Join(separator, new[] { time, setting.Name.Trim(), ValueToPresent(setting) }));
            stream.WriteLine();
            stream.Flush();
        }

        private string CurrentTime()
        {
            return DateTime.Now.ToString(LogFileDetailsHelper.TimeFormats2String(Presenter.LogFileConfiguration.TimeFormat), CultureInfo.InvariantCulture);
        }

        // The settings read, in the order the document shows them.
        private List<ISetting> SelectedSettings()
        {
            List<ISetting> settings = new List<ISetting>();
            AReadoutSettingsCollection selected = Presenter.ReadoutFileWrapper.SelectedSettingsCollection;
            foreach (string key in Presenter.ReadoutFileWrapper.AllSelectedSettingsSequence)
            {
                if (selected.Contains(key))
                    settings.Add(selected[key]);
            }
            return settings;
        }
    }
}
