using System.Collections.Generic;
using System.Windows.Forms;
using Studio.View.Library;

namespace Studio.View.Module.Document.Disturbances
{
    /// <summary>
    /// Interface to implement to customize the steps in which
    /// a disturbance is read and converted.
    /// </summary>
    internal interface IDialogDisturbancesView : IView
    {
        /// <summary>
        /// Does what it is needed to report the progress of a task.
        /// </summary>
        /// <param name="percentage">Percentage of completion.</param>
        void ReportProgress(int percentage);

        /// <summary>
        /// Updates the disturbances list.
        /// </summary>
        /// <param name="list">List of disturbances.</param>
        void UpdateView(List<ListViewItem> list);

        /// <summary>
        /// Does what it is needed to report a message.
        /// </summary>
        /// <param name="message">Message to report.</param>
        /// <param name="errorState">/// Indicates whether to show the message as an error.</param>
        void ShowMessage(string message, bool errorState);

        /// <summary>
        /// Does what it is needed to report a message.
        /// </summary>
        /// <param name="message">Message to report.</param>
        /// <param name="errorState">/// Indicates whether to show the message as an error.</param>
        void ShowMessage(string message, bool errorState, bool showPrompt);

        /// <summary>
        /// Does what it is needed at the beginning of the task.
        /// </summary>
        void StartOperation();

        /// <summary>
        /// Does what it is needed at the end of the task.
        /// </summary>
        void EndOperation();
    }
   
}
