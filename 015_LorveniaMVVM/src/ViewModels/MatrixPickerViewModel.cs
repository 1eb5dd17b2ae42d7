using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Input;
using Lorvenia.Data.Models;
using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Commands;
using Lorvenia.MVVM.Interface.Base;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.ViewModels.Startup;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// Picks a matrix to map among the input and P3/P5 matrices not mapped yet; OK returns it.
    /// </summary>
    public class MatrixPickerViewModel : WindowBehaviour, IMatrixPickerViewModel, IInitializable
    {
        public MatrixPickerViewModel()
        {
            OkCommand = new DelegateCommand<IClosable>(Ok);
        }

        public ObservableCollection<NamedModel> Matrices { get; } = new ObservableCollection<NamedModel>();

        public NamedModel SelectedMatrix { get; set; }

        public ICommand OkCommand { get; }

        public bool Canceled { get; private set; } = true;

        public NamedModel ReturnValue { get; private set; }

        public void Initialize(params object[] parameters)
        {
            MatrixPickerStartup startup = parameters.OfType<MatrixPickerStartup>().FirstOrDefault();
            if (startup != null)
            {
                foreach (NamedModel matrix in (startup.InputMatrices ?? Enumerable.Empty<NamedModel>()).Concat(startup.P5Matrices ?? Enumerable.Empty<NamedModel>())
                    .Where(x => startup.BusyMatrices == null || !startup.BusyMatrices.Contains(x.Name)))
                {
                    Matrices.Add(matrix);
                }
            }
        }

        private void Ok(IClosable window)
        {
            if (SelectedMatrix == null)
            {
                return;
            }
            ReturnValue = SelectedMatrix;
            Canceled = false;
            Close(window);
        }
    }
}
