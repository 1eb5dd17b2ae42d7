/*
 * Names the equation kinds; None is -1, below the kinds numbered 0 to 2.
 */
namespace Studio.View.Module.IEC103.Documents.Dialogs
{
  public enum PSLEquationType
  {
    None = -1, // 0xFFFFFFFF
    OneOutOfN = 0,
    MOutOfN = 1,
    Logic = 2,
  }
}
