/*
 * Acts as a translation dictionary that changes nothing: Load reports success without reading any
 * file, and each Translate method returns its text argument unchanged.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Translations {
  using Lorvenia.SettingConverter.Interface;

  public class VampsetEmptyDictionary : VampsetDictionary {

    public VampsetEmptyDictionary(IDevice device, string language) : base(device, language) { }

    /// <summary>
    /// Returns true for any path or reference flag, so callers see loading as successful.
    /// </summary>
    public override bool Load(string filePath, bool reference) {
      return true;
    }

    public override string TranslateLabel(string name, string text) {
      return text;
    }

    public override string TranslateDescription(string name, string text) {
      return text;
    }

    public override string TranslateEnum(string name, string text) {
      return text;
    }

    /// <summary>
    /// The name and channel context are ignored; the text passes through as is.
    /// </summary>
    public override string TranslateChannel(string name, string text, string channelDescription, string channelLabel) {
      return text;
    }

    public override string TranslateChannelLabel(string text, string description) {
      return text;
    }

    public override string TranslateChannelDescription(string text, string label) {
      return text;
    }

  }

}
