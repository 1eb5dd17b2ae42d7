using System.Collections.Generic;
using System.Linq;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    /// <summary>
    /// The parameter as a node of the device database tree: groups and menus are parameters with
    /// children; literal rows (titles, text lines, rule markers) carry no value.
    /// </summary>
    public partial class Parameter
    {
        public Parameter Parent { get; set; }

        public List<Parameter> ChildItems { get; } = new List<Parameter>();

        /// <summary>
        /// The communication-side object this parameter stands for (a database item or menu).
        /// </summary>
        public object CommObject { get; set; }

        /// <summary>
        /// A literal is a row without a value of its own.
        /// </summary>
        public bool IsLiteral { get; set; }

        /// <summary>
        /// Kind code of a literal row.
        /// </summary>
        public int LiteralValue { get; set; }

        /// <summary>
        /// The parameter a flag literal refers to (for example the text of a table title).
        /// </summary>
        public Parameter VepsetFlagRef { get; set; }

        /// <summary>
        /// Groups that show this parameter.
        /// </summary>
        public List<PGroup> ConnectedPGroups { get; } = new List<PGroup>();

        public List<ExtendedOptionItem> RangeOptionsExt => GetRangeOptionsExt(0);

        public void AddChild(Parameter child)
        {
            child.Parent = this;
            ChildItems.Add(child);
        }

        /// <summary>
        /// Copies the values as user values, without range checks, up to this parameter's length.
        /// </summary>
        public void CopyUserValueArray(string[] values)
        {
            for (int i = 0; i < values.Length && i < Length; i++)
            {
                SilentSetUserValue(i, values[i]);
                OnUserValueChanged?.Invoke(this, i, values[i]);
            }
        }

        public void CopyDeviceValueArray(string[] values)
        {
            SetDeviceValueArray(values, true, true);
        }

        /// <summary>
        /// Sets the device values; with updateUserValue the user values follow them.
        /// </summary>
        public void SetDeviceValueArray(string[] values, bool updateUserValue, bool notify)
        {
            if (values == null)
            {
                return;
            }

            for (int i = 0; i < values.Length && i < Length; i++)
            {
                if (updateUserValue)
                {
                    SilentSetUserValue(i, deviceValues[i]);
                }

                SetDeviceValue(i, values[i], notify);
            }
        }

        /// <summary>
        /// Takes the source's user value at index when it is valid here; true when it was taken.
        /// </summary>
        public bool ConvertUserValue(Parameter source, int index)
        {
            var value = source.GetUserValue(index);
            if (value == null || index >= Length || !IsValidValue(index, value))
            {
                return false;
            }

            if (GetUserValue(index) != value)
            {
                SilentSetUserValue(index, value);
                OnUserValueChanged?.Invoke(this, index, value);
            }

            return true;
        }

        /// <summary>
        /// Takes the source's user values at the indices the status lets copy.
        /// </summary>
        public bool ConvertUserValueArray(Parameter source, ParameterCopyStatus copyStatus)
        {
            bool converted = false;
            foreach (int index in CopyIndices(source, copyStatus))
            {
                converted |= ConvertUserValue(source, index);
            }

            return converted;
        }

        /// <summary>
        /// Makes the source's user values this parameter's device values at the indices the status
        /// lets copy (the values as they now are on the target).
        /// </summary>
        public bool ConvertDeviceValueArray(Parameter source, ParameterCopyStatus copyStatus)
        {
            bool converted = false;
            foreach (int index in CopyIndices(source, copyStatus))
            {
                var value = source.GetUserValue(index);
                if (value != null && index < Length)
                {
                    SetDeviceValue(index, value, false);
                    converted = true;
                }
            }

            return converted;
        }

        /// <summary>
        /// Makes the user values the device values at the indices the status lets copy (the
        /// values as they are after a conversion); true when any changed.
        /// </summary>
        public bool ConvertDeviceValueArray(ParameterCopyStatus copyStatus)
        {
            bool converted = false;
            foreach (int index in CopyIndices(this, copyStatus))
            {
                if (ValueDiffers(index))
                {
                    SetDeviceValue(index, GetUserValue(index), false);
                    converted = true;
                }
            }

            return converted;
        }

        /// <summary>
        /// True when any of the values differs from this parameter's user values.
        /// </summary>
        public bool HasChanges(string[] values)
        {
            return values.Where((v, i) => v != GetUserValue(i)).Any();
        }

        private IEnumerable<int> CopyIndices(Parameter source, ParameterCopyStatus copyStatus)
        {
            var all = Enumerable.Range(0, System.Math.Min(source.Length, Length));
            return copyStatus == null || copyStatus.Statuses.Count == 0 ? all : copyStatus.CanCopyIndices().Where(i => i < Length && i < source.Length);
        }
    }
}
