using System.Windows.Forms;

namespace CommonsLib
{
  /// <summary>
  /// The program's main window, set by the program when it opens it; the library's dialogs use it as
  /// their owner and marshal to its thread. Null while no program has set it.
  /// </summary>
  public static class WindowManager
  {
    public static Form MainForm { get; set; }
  }
}
