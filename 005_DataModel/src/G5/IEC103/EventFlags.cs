namespace DataModel.G5.IEC103
{
    /// <summary>
    /// Event flags of a digital IEC 60870-5-103 point, written as three characters in the map
    /// rows: G (general interrogation), E (event), C (control), '-' where a flag is off; "---"
    /// is no flag. The Set methods return a new value.
    /// </summary>
    public struct EventFlags
    {
        private const char Off = '-';

        public EventFlags(bool generalInterrogationFlag, bool eventFlag, bool controlFlag)
        {
            GeneralInterrogationFlag = generalInterrogationFlag;
            EventFlag = eventFlag;
            ControlFlag = controlFlag;
        }

        public bool GeneralInterrogationFlag { get; }

        public bool EventFlag { get; }

        public bool ControlFlag { get; }

        public EventFlags SetGeneralInterrogationFlag(bool value) => new EventFlags(value, EventFlag, ControlFlag);

        public EventFlags SetEventFlag(bool value) => new EventFlags(GeneralInterrogationFlag, value, ControlFlag);

        public EventFlags SetControlFlag(bool value) => new EventFlags(GeneralInterrogationFlag, EventFlag, value);

        /// <summary>
        /// Any character other than '-' sets its flag.
        /// </summary>
        public static bool TryParse(string text, out EventFlags flags)
        {
            flags = default(EventFlags);
            if (text == null || text.Length != 3)
            {
                return false;
            }

            flags = new EventFlags(text[0] != Off, text[1] != Off, text[2] != Off);
            return true;
        }

        public override string ToString()
        {
            return new string(new[] { GeneralInterrogationFlag ? 'G' : Off, EventFlag ? 'E' : Off, ControlFlag ? 'C' : Off });
        }
    }
}
