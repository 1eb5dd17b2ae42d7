/*
 * Search-results view contract: clear results, insert matches, and mark a search's start and end.
 */
namespace Studio.View.Panel.Search
{
    using View.Library;

    public interface IPanelSearchView : IView
    {
        void ClearResults();
        void InsertResult(object entry, object storage);
        void BeginSearch();
        void EndSearch();
    }
}
