/*
 * Handles setting files for P5 devices. A static constructor registers four P5 order codes in
 * FileInfos. IsValid recognises a file by its order-code prefix. LoadDevice builds the Device from
 * header properties. ProcessParameter collects every "RecLinkAdd" parameter into
 * parametersRecLinkAdd, and only LoadDisturbanceRecorder and SaveDisturbanceRecorder read that
 * list. So both depend on ProcessParameter having run over the parameters first.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Properties;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Lorvenia.SettingConverter.Interface.SettingFiles;

namespace Lorvenia.SettingConverter.SettingFiles
{
  public class P5VampsetFile : VampsetFile
  {
    static P5VampsetFile()
    {
      // F30 and M30 share one VampsetFileInfo name, and U20 and V20 share another, so two hardware
      // variants map to each entry.
      FileInfos.Add("P5F30", new VampsetFileInfo("VS_LED_Name_3xx_P53"));
      FileInfos.Add("P5M30", new VampsetFileInfo("VS_LED_Name_3xx_P53"));
      FileInfos.Add("P5U20", new VampsetFileInfo("VS_LED_Name_3xx_P52"));
      FileInfos.Add("P5V20", new VampsetFileInfo("VS_LED_Name_3xx_P52"));
    }

    /// <summary>
    /// The constructor.
    /// </summary>
    public P5VampsetFile(string filePath, SettingFileType fileType, SettingFileManager fileManager) : base(filePath, fileType, fileManager, "P5", "P5")
    {
    }

    /// <summary>
    /// Returns true only when the order code read from the file is non-empty and begins with "P5".
    /// For example, "P5F30-XYZ" passes and "P3U30" fails. Any problems found while reading the
    /// order code go into errors, and the info line is logged only on success.
    /// </summary>
    public static bool IsValid(string filePath, ErrorCollection errors)
    {
      bool isValid = false;
      var orderCode = GetOrderCode(filePath, errors);
      if (!string.IsNullOrEmpty(orderCode))
      {
        isValid = Regex.IsMatch(orderCode, "^P5.*");
      }

      if (isValid)
      {
        Loggers.Info(Resources.FileIsAValidFile, filePath, Resources.P5VampsetFileType);
      }

      return isValid;
    }

    protected override void ProcessParameter(VampsetFileParameter parameter)
    {
      // The comparison is exact and case-sensitive, so "reclinkadd" is not collected.
      if (string.Compare(parameter.Name, "RecLinkAdd") == 0)
      {
        parametersRecLinkAdd.Add(parameter);
      }
    }

    protected override bool LoadDevice()
    {
      var success = true;

      var orderCode = GetPropertyValue("/FlashOrderCode", "Value");
      var prgVersion = GetPropertyValue("/PrgVersion", "Value");
      var buildVersion = GetPropertyValue("/BuildVersion", "Value");
      var applOption = GetPropertyValue("/ApplOption", "Value");

      // The family member is the text before the first '-', so "P5U20-ABC" gives "P5U20". With no
      // dash, or a dash at index 0, the whole order code is kept.
      var pos = orderCode.IndexOf('-');
      var familyMember = pos > 0 ? orderCode.Substring(0, pos) : orderCode;
      var deviceOrderCode = orderCode;
      // The firmware version joins the two header values with a dot, so program version "30" and
      // build "105" give "30.105".
      var firmwareVersion = string.Format(Globals.InternalFormatProvider, "{0}.{1}", prgVersion, buildVersion);
      Device = new Device("P5", familyMember, deviceOrderCode, firmwareVersion, applOption);

      return success;
    }

    protected override bool LoadDisturbanceRecorder()
    {
      var success = true;

      if (parametersRecLinkAdd.Count > 0)
      {
        var parameter = parametersRecLinkAdd[0];

        // Only the first collected RecLinkAdd parameter's item name is looked up in
        // internalSettings.
        if (internalSettings.TryGetValue(parameter.Id.ItemName, out var setting))
        {
          var vector = setting.GetVectorProperty("Value");
          if (vector == null)
          {
            // When the setting has no Value vector, a one-element placeholder holding an empty
            // string is added. Each collected parameter then gets a Value property built from that
            // vector.
            var v = new List<string> { string.Empty };
            vector = new SettingVectorProperty(setting, "Value", parameter.NameIndent, v, true);
            setting.AddProperty(vector);

            // The vector is fetched again after AddProperty, so the later code works on the
            // property the setting now holds.
            vector = setting.GetVectorProperty("Value");
            foreach (var param in parametersRecLinkAdd)
            {
              var prop = new SettingVectorProperty(param, "Value", param.NameIndent, vector.Vector, true);
              param.AddProperty(prop);
            }
          }

          // A "-" anywhere in the values means the links come from the "/RecLinksString" setting
          // instead. Its first value replaces all values, with commas turned into semicolons, so
          // "1,4,7" becomes "1;4;7".
          if (vector.Values.Contains("-"))
          {
            var path = '/' + "RecLinksString";
            if (internalSettings.TryGetValue(path, out var settingLinks))
            {
              var vectorLinks = settingLinks.GetVectorProperty("Value");
              if (vectorLinks != null)
              {
                var value = vectorLinks.GetValue(0);

                value = value.Replace(',', ';');

                vector.Values.Clear();
                vector.Values.Add(value);
              }
            }
          }
        }
      }

      return success;
    }

    protected override bool SaveDisturbanceRecorder()
    {
      var success = true;

      foreach (var param in parametersRecLinkAdd)
      {
        var vector = param.GetVectorProperty("Value");
        // Drops only a Value vector that is exactly one empty string, which is the placeholder
        // LoadDisturbanceRecorder adds when none existed. Real link values are kept.
        if (vector != null && vector.Values.Count == 1 && vector.Values[0].Length == 0)
        {
          param.RemoveProperty("Value");
        }
      }

      return success;
    }
  }
}
