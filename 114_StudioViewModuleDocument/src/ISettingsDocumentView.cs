#region using

using System.Collections.ObjectModel;
using System.Windows.Forms;

using Melrovex.TLV.Tree;
using Studio.View.Library;
using Studio.Data.Library;
using Studio.Data.Driver;

#endregion

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Returns the allowed output stylesrequested when printing.
    /// </summary>
    public enum OutputFormat
    {
        /// <summary>
        /// Order matters if values are stored or cast as integers; Lanscape is 0 and Portrait is 1.
        /// </summary>
        Lanscape,
        Portrait
    }

    /// <summary>
    /// Returns the allowed output formats requested when printing.
    /// </summary>
    public enum OutputValue
    {
        WithOutItsUnit,
        WithItsUnit
    }

    /// <summary>
    /// Returns the allowed options requested when printing.
    /// </summary>
    public enum TimeFormats
    {
        /// <summary>
        /// Members have no explicit values, so they map to 0 through 3 in declaration order.
        /// </summary>
        TimeFormat1,
        TimeFormat2,
        TimeFormat3,
        TimeFormat4
    }

    /// <summary>
    /// Returns the supported row styles requested.
    /// </summary>
    /// <remarks>
    /// "Reading" is the row style given when doing readout.
    /// "Readed" is the row style for when the attribute has been readed.
    /// "NotReaded" is the row style for when the attribute has not been readed.
    /// </remarks>
    public enum RowStyle
    {
        /// <summary>
        /// Disabled is 0 and is therefore the default value of an unassigned RowStyle.
        /// </summary>
        Disabled,
        Default,
        Reading,
        Readed,
        NotReaded,
        // The readout's names: the value read matches the instrument, or not
        EquivalentToTheInstrument = Readed,
        NotEquivalentToTheInstrument = NotReaded
    }
    
    /// <summary>
    /// A document that shows one or more ISettingsCollection.
    /// </summary>
    public interface ISettingsDocumentView : IModificableDocumentView
    {
        bool IsModified { get; }

        /// <summary>
        /// Highlight the document header to indicate the document has changed.
        /// </summary>
        /// <param name="mark"></param>
        void MarkAsModified(bool mark);

        /// <summary>
        /// Displays one settings collection under the given header text.
        /// </summary>
        void ShowData(string header, ISettingsCollection settings);

        /// <summary>
        /// Returns the tree nodes to print; the flag chooses between all rows and a subset.
        /// </summary>
        ReadOnlyCollection<TreeNodeAdv> GetDataForPrint(bool all);

        ImageList DataImageList { get; }

        /// <summary>
        /// Write-only, so the view receives the proxy but never exposes it back.
        /// </summary>
        IFileProxy FileProxy { set; }

        /// <summary>
        /// Signals that the control needs to redraw the whole content. If possible,
        /// use UpdateViewLight.
        /// </summary>
        void UpdateView();

        /// <summary>
        /// Signals that the control needs to redraw the whole content but will try to
        /// do so in a light manner.
        /// </summary>
        void UpdateViewLight();

        /// <summary>
        /// Shows or hides the template.
        /// </summary>
        void ShowTemplate(bool val);
        /// <summary>
        /// Refreshes the document tab header.
        /// </summary>
        void RefreshDocumentTitle();
    }
}
