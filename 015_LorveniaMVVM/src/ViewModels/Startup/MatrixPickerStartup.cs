using System.Collections.Generic;
using Lorvenia.Data.Models;

namespace Lorvenia.MVVM.ViewModels.Startup
{
    /// <summary>
    /// What the matrix picker offers: the input and P3/P5 matrices, and those already mapped.
    /// </summary>
    public class MatrixPickerStartup
    {
        public IList<NamedModel> InputMatrices { get; set; }

        public IList<NamedModel> P5Matrices { get; set; }

        public List<string> BusyMatrices { get; set; }
    }
}
