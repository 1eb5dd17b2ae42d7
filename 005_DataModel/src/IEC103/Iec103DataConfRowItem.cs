/*
 * Common base for IEC 103 configuration rows: a fixed index string, user and device value sets, a
 * display index and an existence flag, with formatting and change detection left to subclasses.
 */
using DataModel.G5.IEC103;
using VelraBex.Infrastructure.Common.Extensions;

namespace DataModel.IEC103
{
    public abstract class Iec103DataConfRowItem
    {

        public int ParsedDisplayIndex { get; set; }
        public string UserDisplayIndex { get; private set; }
        public string Index { get; }
        public Iec103DataConfigValues UserValues { get; protected set; }
        public Iec103DataConfigValues DeviceValues { get; protected set; }
        public virtual int InternalLength { get { return 1; } }
        public abstract string ToDeviceString();
        /// <summary>
        /// Recomputed by HasChanges on every read; nothing is cached.
        /// </summary>
        public bool HasChanged { get { return HasChanges(); } }
        public bool IsExistingItem { get; private set; }
        public abstract bool HasChanges();

        protected Iec103DataConfRowItem(string userIndex, bool isExistingItem)
        {
            Index = userIndex;
            IsExistingItem = isExistingItem;
        }

        public virtual bool IsValid()
        {
            // Index must parse to a non-negative integer, and both value sets need non-negative
            // function and information numbers.
            return int.TryParse(Index, out int parsedIndex) && parsedIndex >= 0 && UserValues.FunctionNumber >= 0 && UserValues.InformationNumber >= 0
                                        && DeviceValues.FunctionNumber >= 0 && DeviceValues.InformationNumber >= 0;
        }

        public void SetValues(Iec103DataConfigValues values, bool userValues)
        {
            // Replaces the whole value object; the digital row's typed accessors return null if
            // the new object is not digital.
            if (userValues)
            {
                UserValues = values;
            }
            else
            {
                DeviceValues = values;
            }
        }

        public void SetDisplayIndex(int newDisplayIndex)
        {
            // Keeps the padded text and the integer display index in step.
            UserDisplayIndex = newDisplayIndex.ToLeftPadIndex();
            ParsedDisplayIndex = newDisplayIndex;
        }

        public void Remove()
        {
            IsExistingItem = false;
        }
    }
}
