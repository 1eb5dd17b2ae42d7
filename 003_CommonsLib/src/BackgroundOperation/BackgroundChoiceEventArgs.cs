#region Using Directives

using System;
using Melrovex.Common;

#endregion

namespace CommonsLib.BackgroundOperation {

  /// <summary>
  /// Defines the event arguments conveyed by the 
  /// <see cref="IBackgroundOperation.WaitingForUserChoice"/> event.
  /// </summary>
  public class BackgroundChoiceEventArgs : EventArgs<BackgroundChoiceButtons> {

    #region Constructors

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="options">The conveyed message.</param>
    public BackgroundChoiceEventArgs( BackgroundChoiceButtons options )
      : base( options ) {
    }

    #endregion

  }

}
