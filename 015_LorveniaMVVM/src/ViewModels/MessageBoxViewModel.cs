/*
 * Backs a modal message box. The caller sets Title, Content, ActionType and ActionOption, and the
 * view binds its buttons to the four commands. Each command stores its ActionResult and then
 * raises RequestClose, so whoever closes the window can read the chosen result afterwards.
 */
using System;
using System.Windows.Input;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Interface.Enums;

namespace Lorvenia.MVVM.ViewModels
{
    public class MessageBoxViewModel : ObservableObject, IMessageBoxViewModel
    {
        private ActionType _actionType;

        private ActionOption _actionOption;

        /// <summary>
        /// Raises no change notification because it is only read after the dialog closes. Until a
        /// command runs, it holds the enum's default value.
        /// </summary>
        public ActionResult ActionResult { get; set; }

        private string _title;

        private string _content;

        /// <summary>
        /// Raised only from SetActionResult, after ActionResult has been assigned.
        /// </summary>
        public event EventHandler RequestClose;

        public ICommand OkCommand { get; set; }

        public ICommand YesCommand { get; set; }

        public ICommand NoCommand { get; set; }

        public ICommand CancelCommand { get; set; }

        public MessageBoxViewModel()
        {
            OkCommand = new DelegateCommand(() => { SetActionResult(ActionResult.Ok); });
            CancelCommand = new DelegateCommand(() => { SetActionResult(ActionResult.Cancel); });
            YesCommand = new DelegateCommand(() => { SetActionResult(ActionResult.Yes); });
            NoCommand = new DelegateCommand(() => { SetActionResult(ActionResult.No); });
        }

        /// <summary>
        /// Assigns the result before raising the event, so close handlers already see the chosen
        /// button.
        /// </summary>
        private void SetActionResult(ActionResult result)
        {
            ActionResult = result;
            // With no subscriber nothing closes, but the result is still recorded.
            RequestClose?.Invoke(this, EventArgs.Empty);
        }

        public string Title
        {
            get => _title;
            set
            {
                _title = value;
                OnPropertyChanged(nameof(Title));
            }
        }

        public string Content
        {
            get => _content;
            set
            {
                _content = value;
                OnPropertyChanged(nameof(Content));
            }
        }

        public ActionType ActionType
        {
            get => _actionType;
            set
            {
                _actionType = value;
                OnPropertyChanged(nameof(ActionType));
            }
        }

        public ActionOption ActionOption
        {
            get => _actionOption;
            set
            {
                _actionOption = value;
                OnPropertyChanged(nameof(ActionOption));
            }
        }
    }
}
