/*
 * Defines what an import explorer view must do: accept a parent element before import, advance and
 * label progress, show errors or data, receive IEDs, and report which IEDs the user selected or
 * checked.
 */
namespace Studio.View.Module.IEC61850
{
    using System;
    using Studio.Data.Library;
    using Studio.View.Library;
    using System.Collections.ObjectModel;
    using Studio.Iec61850Bridge.Interface;

    [CLSCompliant(false)]
    public interface IDocumentImportExplorerView : IDocumentView, IView, IPrintable
    {
        void PrepareForImport(IElementProxy parent);
        void PerformStep();
        void DisplayError(string message);
        void DisplayData();
        void RefreshData();
        void SetTitle(string title);
        void AddItem(ISclIed IED);
        ReadOnlyCollection<ISclIed> SelectedItems { get; }
        ReadOnlyCollection<ISclIed> CheckedItems { get; }
        string ProgressLabel { get; set; }
    }
}
