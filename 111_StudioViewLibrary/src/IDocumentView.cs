/*
 * Contract for a printable, language-aware document view that reports progress, switches its
 * enabled state and closes.
 */
namespace Studio.View.Library
{
    public interface IDocumentView : IView, IPrintable
    {
        void SetProgress(int current, int maximum);
        void SetProgressMessage(string message);
        void SetViewState(bool enable, string message, bool theEnd);
        void Close();
    }


}
