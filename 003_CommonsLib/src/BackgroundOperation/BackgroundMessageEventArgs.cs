#region Using Directives

using System;
using Melrovex.Common;
using System.Windows.Forms;

#endregion

namespace CommonsLib.BackgroundOperation
{

  /// <summary>
  /// Defines the event arguments conveyed by the <see cref="IBackgroundOperation.MessageChanged"/> event.
  /// </summary>
  public class BackgroundMessageEventArgs : EventArgs<string>
  {

    #region Private Fields

    /// <summary>
    /// The status icon to convey.
    /// </summary>
    private MessageBoxIcon mIcon;

    /// <summary>
    /// Indicates whether the message is a status message.
    /// </summary>
    private bool mIsStatusMessage;

    /// <summary>
    /// Indicates whether the message refers to details.
    /// </summary>
    private bool mReferDetails;

    #endregion

    #region Properties

    /// <summary>
    /// Gets the icon.
    /// </summary>
    public MessageBoxIcon Icon
    {
      get
      {
        return mIcon;
      }
    }

    /// <summary>
    /// Gets a value indicating whether the message is a status message.
    /// </summary>
    public bool IsStatusMessage
    {
      get
      {
        return mIsStatusMessage;
      }
    }

    /// <summary>
    /// Gets a value indicating whether the message refers to details.
    /// </summary>
    public bool ReferDetails
    {
      get
      {
        return mReferDetails;
      }
    }

    #endregion

    #region Constructors

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="message">The conveyed message.</param>
    public BackgroundMessageEventArgs( string message ) : this(message, MessageBoxIcon.Asterisk) { }

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="message">The conveyed message.</param>
    /// <param name="isStatusMessage">A value indicating whether the message is a status message.</param>
    public BackgroundMessageEventArgs( string message, bool isStatusMessage )
      : this( message, MessageBoxIcon.Asterisk )
    {
      // This assignment runs after the chained constructor, so it overrides the default of false.
      mIsStatusMessage = isStatusMessage;
    }

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="message">The conveyed message.</param>
    /// <param name="icon">The status icon to convey.</param>
    public BackgroundMessageEventArgs( string message, MessageBoxIcon icon ) : base( message )
    {
      // All other constructors chain here. The icon defaults to Asterisk, and IsStatusMessage and
      // ReferDetails stay false unless set afterwards.
      mIcon = icon;
    }

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="message">The conveyed message.</param>
    /// <param name="isStatusMessage">A value indicating whether the message is a status message.</param>
    /// <param name="referDetails">A value indicating whether the message refers to details.</param>
    public BackgroundMessageEventArgs( string message, bool isStatusMessage, bool referDetails )
      : this( message, MessageBoxIcon.Asterisk )
    {
      // With referDetails true, the progress presenter appends the show-details sentence to the
      // message.
      mIsStatusMessage = isStatusMessage;
      mReferDetails = referDetails;
    }

    #endregion

  }

}
