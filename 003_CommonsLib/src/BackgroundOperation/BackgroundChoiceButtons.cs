#region Using Directives


#endregion

namespace CommonsLib.BackgroundOperation {
  /// <summary>
  /// Defines the choice buttons.
  /// </summary>
  public enum BackgroundChoiceButtons {

    /// <summary>
    /// Indicates ignore button.
    /// </summary>
    Ignore = 0,

    /// <summary>
    /// Indicates cancel button.
    /// </summary>
    Cancel = 1,

    /// <summary>
    /// Indicates Yes/No/Cancel buttons.
    /// </summary>
    YesNoCancel = 2,

    /// <summary>
    /// Indicates Yes/No/Ignore/Cancel buttons.
    /// </summary>
    YesNoIgnoreCancel = 3,

    /// <summary>
    /// Indicates Yes/No buttons.
    /// </summary>
    YesNo = 4,

    /// <summary>
    /// Indicates Yes/No extended buttons.
    /// </summary>
    YesNoEx = 5,

    /// <summary>
    /// Indicates nothing.
    /// </summary>
    Nothing = 6,

    /// <summary>
    /// Indicates Rename/Skip/Cancel buttons.
    /// </summary>
    RenameSkipCancel = 7

  }

}
