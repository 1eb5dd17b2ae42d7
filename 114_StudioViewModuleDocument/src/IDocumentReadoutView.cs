#region using

using Studio.Data.Library;
using Studio.View.Library;
using Studio.Data.Driver;
using Melrovex.TLV.Tree;

#endregion

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Displays a list of addresses along with their current value read from an IED.
    /// </summary>
    /// <remarks>
    /// Addresses are either improted from a template or from an Melrovex language file (.winedi2
    /// file + .idx file).
    /// </remarks>
    public interface IDocumentReadoutView : IModificableDocumentView
    {
        bool DialogMode { get; }

        bool HideGroupColumn { get; }

        void MarkAsModified(bool mark);

        void ShowData();

        /// <summary>
        /// Called when cyclic readout ends so the view can leave its reading state.
        /// </summary>
        void CyclicReadoutStoped();

        /// <summary>
        /// Sets the visual state of one setting's row, for example Reading during a readout and
        /// Readed or NotReaded afterwards.
        /// </summary>
        void UpdateRowStyle(Data.Driver.ISetting setting, RowStyle style);

        int IndexToInsertAt();

        /// <summary>
        /// Settings added one at a time; AddingFinish is called after the last one so the view can
        /// finish the batch.
        /// </summary>
        void AddSetting(Data.Driver.ISetting setting);

        void AddingFinish();

        void UpdateView();

        string GetAddressStr(Data.Driver.ISetting setting);
    }
}
