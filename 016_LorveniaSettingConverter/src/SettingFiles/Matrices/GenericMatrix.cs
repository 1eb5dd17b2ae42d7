/*
 * Holds a matrix whose inputs, outputs and their categories are defined entirely by the caller,
 * and records connections between them. Calls must come in order: categories before the items that
 * reference them, and items before the connections that link them. Each Add method returns false,
 * without adding, when its id is already used or a referenced id is missing. Items marked
 * non-convertible are kept for connection lookups but hidden from Inputs, Outputs, GetInputs and
 * GetOutputs. Clear empties all five collections and leaves the matrix marked as existing, as
 * after construction.
 */
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class GenericMatrix : Matrix
    {
        /// <summary>
        /// The four SortedLists are keyed by id, so their Values enumerate in ascending id order
        /// whatever the insertion order.
        /// </summary>
        private readonly SortedList<int, GenericMatrixItemsCategory> inputsCategories = new SortedList<int, GenericMatrixItemsCategory>();
        private readonly SortedList<int, GenericMatrixItem> inputs = new SortedList<int, GenericMatrixItem>();
        private readonly SortedList<int, GenericMatrixItemsCategory> outputsCategories = new SortedList<int, GenericMatrixItemsCategory>();
        private readonly SortedList<int, GenericMatrixItem> outputs = new SortedList<int, GenericMatrixItem>();
        /// <summary>
        /// Keyed by the (input id, output id) pair, so at most one connection exists per pair.
        /// </summary>
        private readonly Dictionary<(int, int), GenericMatrixConnection> connections = new Dictionary<(int, int), GenericMatrixConnection>();

        public IEnumerable<GenericMatrixItemsCategory> InputsCategories => this.inputsCategories.Values;

        /// <summary>
        /// Non-convertible inputs are filtered out here but stay in the list, so AddConnection can
        /// still link them.
        /// </summary>
        public IEnumerable<GenericMatrixItem> Inputs => this.inputs.Values.Where(x => x.Convertible);

        public IEnumerable<GenericMatrixItemsCategory> OutputsCategories => this.outputsCategories.Values;

        public IEnumerable<GenericMatrixItem> Outputs => this.outputs.Values.Where(x => x.Convertible);

        public IReadOnlyDictionary<(int, int), GenericMatrixConnection> Connections => this.connections;

        public GenericMatrix(IItemId id, string name)
            : base(id, name)
        {
            this.Exists = true; // On GENERIC, the component always exists!
        }

        #region Matrix

        public override void Clear()
        {
            base.Clear();
            // Set again after base.Clear so the flag ends up true whatever state base.Clear leaves
            // it in.
            this.Exists = true; // On GENERIC, the component always exists!
            this.inputsCategories.Clear();
            this.inputs.Clear();
            this.outputsCategories.Clear();
            this.outputs.Clear();
            this.connections.Clear();
        }

        public bool AddInputsCategory(int id, string name)
        {
            bool valid = !this.inputsCategories.ContainsKey(id);
            if (valid)
            {
                this.inputsCategories.Add(id, new GenericMatrixItemsCategory(id, name));
            }
            return valid;
        }

        public bool AddInput(int id, int categoryId, string name, bool convertible)
        {
            // An input needs its category to exist already; for example AddInput(5, 2, ...) fails
            // until AddInputsCategory(2, ...) has been called.
            bool valid = !this.inputs.ContainsKey(id) && this.inputsCategories.ContainsKey(categoryId);
            if (valid)
            {
                this.inputs.Add(id, new GenericMatrixItem(id, categoryId, name, convertible));
            }
            return valid;
        }

        public bool AddOutputsCategory(int id, string name)
        {
            bool valid = !this.outputsCategories.ContainsKey(id);
            if (valid)
            {
                this.outputsCategories.Add(id, new GenericMatrixItemsCategory(id, name));
            }
            return valid;
        }

        public bool AddOutput(int id, int categoryId, string name, bool convertible)
        {
            bool valid = !this.outputs.ContainsKey(id) && this.outputsCategories.ContainsKey(categoryId);
            if (valid)
            {
                this.outputs.Add(id, new GenericMatrixItem(id, categoryId, name, convertible));
            }
            return valid;
        }

        public override bool CheckInput(MatrixConnection connection)
        {
            // Every connection is accepted for both inputs and outputs; the only validity checks
            // are AddConnection's id lookups.
            return true;
        }

        public override bool CheckOutput(MatrixConnection connection)
        {
            return true;
        }

        public bool AddConnection(int inputId, int outputId, MatrixConnectionType type, Setting setting)
        {
            // The non-short-circuit & runs both lookups, so both out variables are assigned before
            // use; the lookups also find non-convertible items.
            bool valid = this.inputs.TryGetValue(inputId, out GenericMatrixItem input) & this.outputs.TryGetValue(outputId, out GenericMatrixItem output);
            if (valid)
            {
                GenericMatrixConnection item = new GenericMatrixConnection(input, output, type, setting);
                // A repeated (inputId, outputId) pair makes Dictionary.Add throw ArgumentException
                // rather than return false.
                this.connections.Add((inputId, outputId), item);
            }
            return valid;
        }

        public override IEnumerable<string> GetInputs()
        {
            return this.Inputs.Select(x => x.Name);
        }

        public override IEnumerable<string> GetOutputs()
        {
            return this.Outputs.Select(x => x.Name);
        }

        public override IEnumerable<MatrixConnectionType> GetConnectionTypes()
        {
            // Only these two states are offered, and a new list is built on every call.
            return new List<MatrixConnectionType>() { MatrixConnectionType.NotConnected, MatrixConnectionType.Connected };
        }
        #endregion Matrix
    }
}
