using System.Collections.Generic;
using Lorvenia.SettingConverter.SettingFiles.Matrices;

namespace Lorvenia.MVVM.ViewModels.Startup
{
    /// <summary>
    /// What the matrix connection dialog opens with: the inputs, outputs and connection types to
    /// choose from, and the connection being edited.
    /// </summary>
    public class MatrixConnectionStartup
    {
        public IEnumerable<string> Inputs { get; set; }

        public IEnumerable<string> Outputs { get; set; }

        public IEnumerable<MatrixConnectionType> ConnectionTypes { get; set; }

        public MatrixConnection Current { get; set; }
    }
}
