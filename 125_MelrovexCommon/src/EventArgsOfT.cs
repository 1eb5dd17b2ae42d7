#region Using Directives

using System;

#endregion

namespace Melrovex.Common {

  /// <summary>
  /// Defines a generic base class for <see cref="System.EventArgs"/> class.
  /// </summary>
  /// <typeparam name="T">The type of the content to convey.</typeparam>
  public class EventArgs<T> : System.EventArgs {

    #region Private Fields

    /// <summary>
    /// Holds the conveyed content.
    /// </summary>
    private T mContent;

    #endregion

    #region Constructors

    /// <summary>
    /// Instantiates a new instance of this class.
    /// </summary>
    /// <param name="content">The content to convey.</param>
    public EventArgs( T content ) {
      // The content is stored as given. Null is accepted for reference types.
      mContent = content;
    }

    #endregion

    #region Properties

    /// <summary>
    /// Gets the content of the event.
    /// </summary>
    public T Content {
      get {
        return mContent;
      }

      // The setter is protected, so only subclasses can replace the content. Handlers see it
      // read-only.
      protected set {
        mContent = value;
      }
    }

    #endregion

  }

}
