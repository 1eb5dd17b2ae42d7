/*
 * A view model for a dialog that picks an input, an output and a connection type for a matrix
 * connection. Initialize fills the choice lists from a MatrixConnectionStartup parameter and
 * preselects any current connection. The Inputs and Outputs setters each wrap their list in a
 * filtered default collection view. That view's predicate reads FilterTextInput or
 * FilterTextOutput, so those setters refresh the view. The Ok and Cancel commands record Canceled
 * and close the window, after which the caller reads Connection, built from the three selected
 * values.
 */
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Startup;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;

namespace Lorvenia.MVVM.ViewModels
{
    public class MatrixConnectionViewModel : WindowBehaviour, IMatrixConnectionViewModel
    {
        #region Fields

        /// <summary>
        /// Used here only to look up the window title in the constructor.
        /// </summary>
        private readonly IResourceService _resourceService;
        private string _input;
        private string _output;
        private SettingConverter.SettingFiles.Matrices.MatrixConnectionType _connectionType;
        private List<string> _inputs;
        private List<string> _outputs;
        private List<SettingConverter.SettingFiles.Matrices.MatrixConnectionType> _connectionTypes;
        private string _title;
        private ICollectionView _inputsView;
        private ICollectionView _outputsView;
        private string _filterTextInput;
        private string _filterTextOutput;

        #endregion Fields

        #region Constructors

        public MatrixConnectionViewModel(IResourceService resourceService)
        {
            _resourceService = resourceService;
            Title = _resourceService.Get("LabelSetMatrixConnectionType");
            OkCommand = new Commands.DelegateCommand<IClosable>(OkCommandAction);
            CancelCommand = new Commands.DelegateCommand<IClosable>(CancelCommandAction);
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Canceled is set before Close, so the value is already in place when the dialog closes
        /// and the caller inspects it.
        /// </summary>
        private void CancelCommandAction(IClosable obj)
        {
            Canceled = true;
            Close(obj);
        }

        private void OkCommandAction(IClosable obj)
        {
            Canceled = false;
            Close(obj);
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Stays false until one of the two commands runs, so a window closed by other means reads
        /// as not canceled.
        /// </summary>
        public bool Canceled { get; set; }

        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
                OnPropertyChanged("Title");
            }
        }

        public ICommand CancelCommand { get; set; }

        /// <summary>
        /// A new MatrixConnection is built on every read from the current Input, Output and
        /// ConnectionType, so it always reflects the latest selection rather than a stored copy.
        /// </summary>
        public SettingConverter.SettingFiles.Matrices.MatrixConnection Connection
        {
            get
            {
                return new SettingConverter.SettingFiles.Matrices.MatrixConnection(Input, Output, ConnectionType);
            }
        }

        public SettingConverter.SettingFiles.Matrices.MatrixConnectionType ConnectionType
        {
            get
            {
                return _connectionType;
            }
            set
            {
                _connectionType = value;
                OnPropertyChanged("ConnectionType");
                OnPropertyChanged("RequiredNotEmpty");
            }
        }

        public List<SettingConverter.SettingFiles.Matrices.MatrixConnectionType> ConnectionTypes
        {
            get
            {
                return _connectionTypes;
            }
            set
            {
                _connectionTypes = value;
                OnPropertyChanged("ConnectionTypes");
                OnPropertyChanged("RequiredNotEmpty");
            }
        }

        public List<string> Inputs
        {
            get
            {
                return _inputs;
            }
            set
            {
                _inputs = value;
                OnPropertyChanged("Inputs");
                // The filter is placed on the collection's default view, the one a bound list
                // control shows. Because Initialize passes a fresh list from ToList, each
                // assignment gets its own view.
                var collectionView = CollectionViewSource.GetDefaultView(value);
                // With a blank filter every item passes; otherwise an item passes when its text
                // contains the filter, ignoring case. For example, "aud" keeps "Audio 1" and hides
                // "Video 2".
                collectionView.Filter = item =>
                {
                    if (!string.IsNullOrWhiteSpace(FilterTextInput) && item is string settingName)
                    {
                        return settingName.IndexOf(FilterTextInput, StringComparison.InvariantCultureIgnoreCase) >= 0;
                    }
                    return true;
                };
                InputsView = collectionView;
            }
        }

        public string FilterTextInput
        {
            get
            {
                return _filterTextInput;
            }
            set
            {
                _filterTextInput = value;
                OnPropertyChanged("FilterTextInput");
                OnPropertyChanged("RequiredNotEmpty");
                // Refresh is needed because the filter predicate reads FilterTextInput on each
                // call; changing the text alone does not re-run it. InputsView is null until
                // Inputs has been set, and until then there is nothing to refresh.
                InputsView?.Refresh();
            }
        }

        public string FilterTextOutput
        {
            get
            {
                return _filterTextOutput;
            }
            set
            {
                _filterTextOutput = value;
                OnPropertyChanged("FilterTextOutput");
                OnPropertyChanged("RequiredNotEmpty");
                // Same as the input filter: OutputsView exists only once Outputs has been set,
                // and until then there is nothing to refresh.
                OutputsView?.Refresh();
            }
        }

        public string Input
        {
            get
            {
                return _input;
            }
            set
            {
                _input = value;
                OnPropertyChanged("Input");
                OnPropertyChanged("RequiredNotEmpty");
            }
        }

        public ICollectionView InputsView
        {
            get
            {
                return _inputsView;
            }
            set
            {
                _inputsView = value;
                OnPropertyChanged("InputsView");
            }
        }

        public ICollectionView OutputsView
        {
            get
            {
                return _outputsView;
            }
            set
            {
                _outputsView = value;
                OnPropertyChanged("OutputsView");
            }
        }

        public List<string> Outputs
        {
            get
            {
                return _outputs;
            }
            set
            {
                _outputs = value;
                OnPropertyChanged("Outputs");
                var collectionView = CollectionViewSource.GetDefaultView(value);
                // Same predicate as for inputs, but reading FilterTextOutput.
                collectionView.Filter = item =>
                {
                    if (!string.IsNullOrWhiteSpace(FilterTextOutput) && item is string settingName)
                    {
                        return settingName.IndexOf(FilterTextOutput, StringComparison.InvariantCultureIgnoreCase) >= 0;
                    }
                    return true;
                };
                OutputsView = collectionView;
            }
        }

        public string Output
        {
            get
            {
                return _output;
            }
            set
            {
                _output = value;
                OnPropertyChanged("Output");
                OnPropertyChanged("RequiredNotEmpty");
            }
        }

        /// <summary>
        /// True only when both Input and Output have non-blank text; the connection type is not
        /// checked. For example, Input "In1" with Output " " gives false.
        /// </summary>
        public bool RequiredNotEmpty
        {
            get
            {
                return !string.IsNullOrWhiteSpace(Input) && !string.IsNullOrWhiteSpace(Output);
            }
        }

        public ICommand OkCommand { get; set; }

        #endregion Properties

        #region Interfaces

        #region IInitializable

        /// <summary>
        /// ConnectionTypes first defaults to every value of the enum and is then replaced by the
        /// startup list if one is given. Only the first MatrixConnectionStartup among the
        /// parameters is used.
        /// </summary>
        public void Initialize(params object[] parameters)
        {
            ConnectionTypes = Enum.GetValues(typeof(SettingConverter.SettingFiles.Matrices.MatrixConnectionType))
                                  .Cast<SettingConverter.SettingFiles.Matrices.MatrixConnectionType>()
                                  .ToList();
            var initParameter = parameters.OfType<MatrixConnectionStartup>().FirstOrDefault();
            if (initParameter != null)
            {
                if (initParameter.Inputs != null)
                {
                    Inputs = initParameter.Inputs.ToList();
                }
                if (initParameter.Outputs != null)
                {
                    Outputs = initParameter.Outputs.ToList();
                }
                // Supplying a type list resets the selection to Unknown. A current connection in
                // the next step can then override it.
                if (initParameter.ConnectionTypes != null)
                {
                    ConnectionTypes = initParameter.ConnectionTypes.ToList();
                    ConnectionType = SettingConverter.SettingFiles.Matrices.MatrixConnectionType.Unknown;
                }
                // This runs after the lists are set, so the preselected input, output and type are
                // applied once the choices they belong to exist.
                if (initParameter.Current != null)
                {
                    ConnectionType = initParameter.Current.Type;
                    Input = initParameter.Current.Input;
                    Output = initParameter.Current.Output;
                }
            }

            // Raised once more so the bound state updates even when no startup parameter was
            // passed and no setter ran.
            OnPropertyChanged("RequiredNotEmpty");
        }

        #endregion IInitializable

        #endregion Interfaces
    }
}
