using Lorvenia.SettingConverter.Consts;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    /// <summary>
    /// Defines a channel in a block modulation matrix.
    /// </summary>
    public class VampsetBlockMatrixChannel : IVampsetItem
    {
        /// <summary>
        /// The index of the channel.
        /// </summary>
        public int Number { get; }

        /// <summary>
        /// The type of the channel.
        /// </summary>
        public int Type { get; }

        /// <summary>
        /// The channel can be defined.
        /// </summary>
        public bool Valid { get; }

        /// <summary>
        /// The channel can be modulated.
        /// </summary>
        public bool Blockable { get; }

        /// <summary>
        /// The channel is modulated.
        /// </summary>
        public bool Enabled { get; }

        /// <summary>
        /// The name of the channel.
        /// </summary>
        public string Label { get; }

        /// <summary>
        /// The translated name of the channel.
        /// </summary>
        public string TranslatedLabel { get; set; }

        /// <summary>
        /// The description of the channel.
        /// </summary>
        public string Description { get; }

        /// <summary>
        /// The translated description of the channel.
        /// </summary>
        public string TranslatedDescription { get; set; }

        /// <summary>
        /// The channel is in use.
        /// </summary>
        public bool InUse { get; set; }

        /// <summary>
        /// The index of the parameter used for the state of the channel. 
        /// </summary>
        public int ValueIndex { get; set; }

        /// <summary>
        /// The bit in the parameter corresponding to the channel.
        /// </summary>
        public int ValueBit { get; set; }

        /// <summary>
        /// Checks whether the description of the channel is valid
        /// </summary>
        public bool ValidDescription
        {
            get
            {
                // A single dash is treated as a placeholder, the same as an empty description.
                return !string.IsNullOrEmpty(Description) && string.CompareOrdinal(Description, "-") != 0;
            }
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="number">The index of the channel.</param>
        /// <param name="type">The type of the channel.</param>
        /// <param name="flags">The flags of the channel.</param>
        /// <param name="label">The name of the channel.</param>
        /// <param name="description">The description of the channel.</param>
        public VampsetBlockMatrixChannel(int number, int type, int flags, string label, string description)
        {
            Number = number;
            Type = type;
            // Each state is one bit of flags; a flag value of 0 makes the channel invalid, not
            // blockable and not enabled.
            Valid = (flags & VampsetConsts.ChannelValidStage) != 0;
            Blockable = (flags & VampsetConsts.ChannelBlockableStage) != 0;
            Enabled = (flags & VampsetConsts.ChannelEnabledStage) != 0;
            Label = label;
            Description = description;
            // Translated texts start as the raw texts, so lookups work before any translation is
            // applied.
            TranslatedLabel = label;
            TranslatedDescription = description;
            InUse = false;
            // -1 marks the channel as not yet mapped to a parameter value or bit.
            ValueIndex = -1;
            ValueBit = -1;
        }
    }
}
