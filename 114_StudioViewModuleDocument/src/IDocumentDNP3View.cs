using System.Collections.Generic;
using Melrovex.TreeListView;
using Studio.View.Library;
using Studio.Data.Driver;


namespace Studio.View.Module.Document
{
    /// <summary>
    /// Интерфейс для класса формы просмотра и редактирования DNP3 конфигурации.
    /// </summary>
    public interface IDocumentDNP3View 
        : IModificableDocumentView
    {         
        #region Properties

        /// <summary>
        /// Признак изменения документа.
        /// </summary>
        bool IsModified { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Помечает документ как измененный.
        /// </summary>
        /// <param name="mark">флаг</param>
        void MarkAsModified(bool mark);

        /// <summary>
        /// Отображает данные
        /// </summary>
        /// <param name="header"></param>
        /// <param name="settings"></param>
        void ShowData(string header, ISettingsCollection settings);

        /// <summary>
        /// Обновляет вид дерева.
        /// </summary>
        void UpdateView();

        #endregion

        #region My Methods

        /// <summary>
        /// Выдает список данных для печати
        /// </summary>
        /// <param name="all">Или только выбранные данные</param>
        /// <returns></returns>
        ICollection<TreeListNode> GetDataForPrint(bool all);

        #endregion
    }
}
