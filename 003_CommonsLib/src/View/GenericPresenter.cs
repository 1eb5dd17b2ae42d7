#region Using Directives

using System;

#endregion

namespace CommonsLib.View
{

  /// <summary>
  /// Base of the presenters: holds the view the presenter drives, and the dispose pattern its
  /// subclasses extend.
  /// </summary>
  /// <typeparam name="T">The view interface.</typeparam>
  public class GenericPresenter<T> : IDisposable
  {

    #region Constructors

    /// <summary>
    /// Initializes a new instance of this class.
    /// </summary>
    /// <param name="view">The view instance.</param>
    public GenericPresenter( T view )
    {
      ViewInstance = view;
    }

    #endregion

    #region Public Properties

    /// <summary>
    /// Gets the view driven by this presenter.
    /// </summary>
    public T ViewInstance { get; private set; }

    #endregion

    #region Public Methods

    /// <summary>
    /// Releases all the allocated resources of this instance.
    /// </summary>
    public void Dispose()
    {
      Dispose( true );
      GC.SuppressFinalize( this );
    }

    #endregion

    #region Protected Methods

    /// <summary>
    /// Releases all the allocated resources of this instance.
    /// </summary>
    /// <param name="dispose">
    /// A value indicating whether the managed resources should be disposed.
    /// </param>
    protected virtual void Dispose( bool dispose )
    {
    }

    #endregion

  }

}
