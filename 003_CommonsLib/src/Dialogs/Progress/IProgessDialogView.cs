#region Using Directives

using CommonsLib.BackgroundOperation;
using System;
using System.Windows.Forms;

#endregion

namespace CommonsLib.Dialogs.Progress
{

  /// <summary>
  /// Defines the Ip changer progess dialog view methods and properties.
  /// </summary>
  public interface IProgessDialogView
  {

    #region Methods

    /// <summary>
    /// Launches the view instance.
    /// </summary>
    /// <param name="parent">The view owner instance.</param>
    /// <returns><c>true</c> if starting process has succeeded.</returns>
    bool Start( Form parent );

    #endregion

    #region Proeprties

    /// <summary>
    /// Gets or sets the current progress value.
    /// </summary>
    int Value { get; set; }

    /// <summary>
    /// Gets or sets the end progress value.
    /// </summary>
    int Maximum { get; set; }

    /// <summary>
    /// Gets or sets the start progress value.
    /// </summary>
    int Minimum { get; set; }

    /// <summary>
    /// Gets or sets the log message.
    /// </summary>
    string Label { get; set; }

    /// <summary>
    /// Gets or sets a value indicating whether the process is working.
    /// </summary>
    bool Works { get; set; }

    #endregion

    /// <summary>
    /// Prompts the user to make a choice.
    /// </summary>
    /// <param name="buttons">The options to prompt that will be displayed to the user.</param>
    void AllowChoice( BackgroundChoiceButtons buttons );

    /// <summary>
    /// Change the Label without writing the log !
    /// </summary>
    /// <param name="message"></param>
    void SetLabelWithoutLog(string message);
  }

}
