/*
 * Extends the document view with checking for unsaved changes, stopping those checks and saving
 * changes.
 */
namespace Studio.View.Library
{
    public interface IModificableDocumentView : IDocumentView
    {
        bool CheckModification();

        void StopCheckingModification();

        bool SaveModifications();
    }
}
