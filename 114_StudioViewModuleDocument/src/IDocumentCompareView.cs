using Melrovex.Common;
using Studio.View.Library;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Представление для сравнения документов.
    /// </summary>
    public interface IDocumentCompareView : IDocumentView, IPrintable
    {
        /// <summary>
        /// Метод инициализации элементов отображения.
        /// </summary>
        void PrepareData(ICollection<CompareInfo> data);

        /// <summary>
        /// Отображает данные в табличном виде с применением заданных фильтров
        /// </summary>
        /// <param name="filters"></param>
        void ShowData(ICollection<IFilter> filters);

        /// <summary>
        /// Returns grid rows for printing, with all choosing between every row and a subset. The
        /// collection is read-only, so callers cannot add or remove rows through it.
        /// </summary>
        ReadOnlyCollection<System.Windows.Forms.DataGridViewRow> GetDataForPrint(bool all);
    }
}
