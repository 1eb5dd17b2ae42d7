using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Melrovex.Common
{
  /// <summary>
  /// Every wrapper catches all exceptions and returns false or null instead of throwing. The only
  /// other trace of the failure is the OnClipboardUsedByAnotherProcess event.
  /// </summary>
  public static class ClipboardWrapper
  {
    #region Monitoring another process using clipboard

    [DllImport( "User32.dll" )]
    internal static extern IntPtr GetOpenClipboardWindow();

    [DllImport( "User32.dll" )]
    internal static extern uint GetWindowThreadProcessId( IntPtr hWnd, out uint pid );

    public static event EventHandler OnClipboardUsedByAnotherProcess;

    /// <summary>
    /// If clipboard operation failed, check if it is due to another application blocking the clipboard.
    /// Then call the OnClipboardUsedByAnotherProcess event.
    /// </summary>
    private static void CheckIfUsedByAnotherProcess()
    {
      // GetOpenClipboardWindow returns the window that currently has the clipboard open. Zero
      // means nobody holds it, so the failure had another cause and no event is raised.
      IntPtr hWnd = GetOpenClipboardWindow();
      if ( hWnd != IntPtr.Zero )
      {
        uint pid;
        GetWindowThreadProcessId( hWnd, out pid );
        // The sender is null because the class is static. Handlers run on whichever thread hit the
        // failure.
        if ( OnClipboardUsedByAnotherProcess != null )
          OnClipboardUsedByAnotherProcess( null, EventArgs.Empty );
      }
    }
    #endregion

    #region Clipboard format SetFileDropList
    /// <summary>
    /// Adds a collection of files to the Clipboard, in Windows File Drop format,
    /// which causes them to be copied when you paste into Windows Explorer.
    /// </summary>
    /// <param name="filePaths"></param>
    public static bool SetFileDropList(System.Collections.Specialized.StringCollection filePaths)
    {
      try
      {
        // Windows Forms clipboard calls need an STA thread. The ThreadStateException from other
        // threads is also caught here and gives false.
        System.Windows.Forms.Clipboard.SetFileDropList(filePaths);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion


    #region Clipboard format GetFileDropList
    /// <summary>
    /// Gets a StringCollection containing the filenames stored on the Clipboard
    /// when the Clipboard is in Windows File Drop format.
    /// </summary>
    public static StringCollection GetFileDropList()
    {
      StringCollection fileDropList;
      try
      {
        fileDropList = System.Windows.Forms.Clipboard.GetFileDropList();
        return fileDropList;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        // Clipboard.GetFileDropList returns an empty collection when there is no file list, so
        // null here signals a failed call.
        return null;
      }
    }
    #endregion

    #region Clipboard format Clear
    /// <summary>
    /// Removes all formats of data from the Clipboard.
    /// </summary>
    public static bool Clear()
    {
      try
      {
        System.Windows.Forms.Clipboard.Clear();
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion

    #region Clipboard format GetDataObject
    /// <summary>
    /// Retrieves the data that is currently on the Clipboard.
    /// </summary>
    public static IDataObject GetDataObject()
    {
      try
      {
        return System.Windows.Forms.Clipboard.GetDataObject();
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return null;
      }
    }
    #endregion

    #region Clipboard format GetData
    /// <summary>
    /// Retrieves the data that is currently on the clipboard and is in the specified format.
    /// </summary>
    /// <param name="format"></param>
    public static Object GetData(string format)
    {
      try
      {
        return System.Windows.Forms.Clipboard.GetData(format);
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        // Clipboard.GetData also returns null when the format is absent, so null does not tell
        // failure from missing data.
        return null;
      }
    }
    #endregion

    #region Clipboard format ContainsData
    /// <summary>
    /// Determines whether the Clipboard contains data in the specified format.
    /// </summary>
    /// <param name="format"></param>
    public static bool ContainsData(string format)
    {
      try
      {
        return System.Windows.Forms.Clipboard.ContainsData(format);
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        // False means either that the format is absent or that the call failed.
        return false;
      }
    }
    #endregion

    #region Clipboard format ContainsText
    /// <summary>
    /// Determines whether the Clipboard contains data in the specified format.
    /// </summary>
    public static bool ContainsText(TextDataFormat format)
    {
      try
      {
        return System.Windows.Forms.Clipboard.ContainsText(format);
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }

    /// <summary>
    /// Determines whether the Clipboard contains data in the Text format.
    /// </summary>
    public static bool ContainsText()
    {
      try
      {
        return System.Windows.Forms.Clipboard.ContainsText();
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion

    #region Clipboard format GetText
    /// <summary>
    /// Retrieves text data from the Clipboard in text format.
    /// </summary>
    public static string GetText()
    {
      try
      {
        return System.Windows.Forms.Clipboard.GetText();
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        // Clipboard.GetText returns an empty string when there is no text, so null signals a
        // failed call.
        return null;
      }
    }

    /// <summary>
    /// Retrieves text data from the Clipboard in the specified format.
    /// </summary>
    public static string GetText(TextDataFormat format)
    {
      try
      {
        return System.Windows.Forms.Clipboard.GetText(format);
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return null;
      }
    }
    #endregion

    #region Clipboard format SetData
    /// <summary>
    /// Writes the specified data to the Clipboard using System.Windows.Forms.DataFormats
    /// </summary>
    /// <param name="format"></param>
    /// <param name="data"></param>
    public static bool SetData(string format, Object data)
    {
      try
      {
        System.Windows.Forms.Clipboard.SetData(format, data);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion

    #region Clipboard format SetDataObject
    /// <summary>
    /// Places nonpersistent data on the Clipboard.
    /// </summary>
    /// <param name="data"></param>
    public static bool SetDataObject(Object data)
    {
      try
      {
        System.Windows.Forms.Clipboard.SetDataObject(data);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }

    /// <summary>
    /// Places data on the Clipboard and uses copy to specify whether the
    /// data should remain on the Clipboard after the application exits.
    /// </summary>
    /// <param name="data"></param>
    /// <param name="copy"></param>
    public static bool SetDataObject(Object data, bool copy)
    {
      try
      {
        System.Windows.Forms.Clipboard.SetDataObject(data, copy);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }

    /// <summary>
    /// Places data on the Clipboard and uses copy to specify whether the
    /// data should remain after the application exits. If the operation fails,
    /// it is retried for the specified number of times, with a specified delay
    /// between retries.
    /// </summary>
    public static bool SetDataObject(Object data, bool copy, int retryTime, int retryDelay)
    {
      try
      {
        // Retrying happens inside Clipboard.SetDataObject, with retryDelay in milliseconds.
        // Example: 10 retries at 100 ms can block the caller for about one second before the check
        // runs.
        System.Windows.Forms.Clipboard.SetDataObject(data, copy, retryTime, retryDelay);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion

    #region Clipboard format SetText
    /// <summary>
    /// Places text data on the Clipboard using System.Windows.Forms.TextDataFormat.Text.
    /// </summary>
    public static bool SetText(string text)
    {
      try
      {
        // Clipboard.SetText throws on null or empty text. That case is caught too, returns false
        // and still runs the check.
        System.Windows.Forms.Clipboard.SetText(text);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }

    /// <summary>
    /// Places text data of the specified format on the Clipboard.
    /// </summary>
    public static bool SetText(string text, TextDataFormat format)
    {
      try
      {
        System.Windows.Forms.Clipboard.SetText(text, format);
        return true;
      }
      catch
      {
        CheckIfUsedByAnotherProcess();
        return false;
      }
    }
    #endregion
  }
}
