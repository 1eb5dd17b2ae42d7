using System.Linq;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Tools;
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Basic class for input/output modulation matrix in a result calculation file from a Vampset file.
    /// </summary>
    public abstract class VampsetMatrix : Matrix
    {

        /// <summary>
        /// The inputs of the matrix.
        /// </summary>
        public IReadOnlyList<VampsetMatrixInput> Inputs => inputs;

        /// <summary>
        /// The inputs of the matrix.
        /// </summary>
        protected readonly List<VampsetMatrixInput> inputs = new List<VampsetMatrixInput>();

        /// <summary>
        /// The maximum length in characters of a description to use it as an output channel name.
        /// </summary>
        public static readonly int MAX_DESCR_LENGTH = 6;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="id">ID of the matrix.</param>
        /// <param name="name">Name of the matrix.</param>
        protected VampsetMatrix(IItemId id, string name) : base(id, name) { }


        /// <summary>
        /// Clears all information.
        /// </summary>
        public override void Clear()
        {
            base.Clear();
            inputs.Clear();
        }

        /// <summary>
        /// Adds a new input to the matrix.
        /// </summary>
        /// <param name="input">The input to add.</param>
        public void AddInput(VampsetMatrixInput input)
        {
            inputs.Add(input);
        }


        /// <summary>
        /// Adds a connection in the matrix.
        /// </summary>
        /// <param name="input">The name of the input.</param>
        /// <param name="output">The name of the output.</param>
        /// <param name="type">The type of the connection.</param>
        public abstract IErrorCollection AddConnection(string input, string output, MatrixConnectionType type);

        /// <summary>
        /// Returns the names of the inputs.
        /// </summary>
        /// <returns>Returns an enumeration of the names.</returns>
        public override IEnumerable<string> GetInputs()
        {
            // TranslatedDescription must not be null for any input, because Trim would throw.
            return inputs.Select(x => x.Setting.TranslatedDescription.Trim());
        }

        /// <summary>
        /// Returns the name of an output.
        /// </summary>
        /// <param name="label">The Vampset label of the parameter.</param>
        /// <param name="description">The Vampset description of the parameter.</param>
        /// <returns>Returns the name of the output.</returns>
        public static string GetOutputName(string label, string description)
        {
            string name = string.Empty;
            // A description of at most MAX_DESCR_LENGTH characters is short enough to serve as the
            // name; a longer or missing one falls back to the label. For example, "Trip" (4
            // characters) is used as is, while a 10-character description gives way to the label.
            if (description == null || description.Length > MAX_DESCR_LENGTH)
            {
                if (label == null)
                {
                    // With no label, the description is returned even when it is long, and the
                    // result is null when both are null.
                    name = description;
                }
                else
                {
                    // Tabs become spaces before trimming so a label made only of whitespace counts
                    // as empty and the description is used instead.
                    string n = label.Replace('\t', ' ');
                    n = n.Trim();
                    if (string.IsNullOrEmpty(n))
                    {
                        name = description;
                    }
                    else
                    {
                        name = n;
                    }
                }
            }
            else
            {
                name = description;
            }

            return name;
        }
    }
}
