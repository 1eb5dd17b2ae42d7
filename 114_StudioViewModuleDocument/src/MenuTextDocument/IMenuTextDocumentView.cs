using System.Collections.Generic;
using Studio.Data.Library;
using Studio.View.Library;
using Studio.View.Module.Document.MenuTextDocument.Model;

namespace Studio.View.Module.Document.MenuTextDocument
{
    /// <summary>
    /// Show the menu text document as list
    /// </summary>
    public interface IMenuTextDocumentView : IModificableDocumentView
    {
        /// <summary>
        /// To Update the List Data
        /// </summary>
        /// <param name="data"></param>
        void UpdateData(List<MenuTextDocumentItem> data);

        /// <summary>
        /// To know the modified document
        /// </summary>
        /// <param name="mark"></param>
        void MarkAsModified(bool mark);

        /// <summary>
        /// To Refresh the Title
        /// </summary>
        void RefreshTitle();
    }
}
