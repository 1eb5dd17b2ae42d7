/*
 * Callback signature that takes a current and a maximum progress value.
 */
namespace ZenleZa.Transfer.Common.Interface
{
    public delegate void ProgressChanged(int currentProgress, int maxProgress);
}
