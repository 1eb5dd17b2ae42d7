namespace Melrovex.Registry
{
    /// <summary>
    /// Expected String Value
    /// </summary>
    public class ExpectedStringRegistryValue : RegistryValue
    {
        private string mExpectedValue;

        /// <summary>
        /// Creates a new instance of the ExpectedStringRegistryValue class.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <param name="expectedValue"></param>
        public ExpectedStringRegistryValue(string keyName, string valueName, string expectedValue)
            : base(keyName, valueName)
        {
            // A null expected value is stored as empty, so Matches then succeeds only when the
            // registry value is missing, null or empty.
            this.mExpectedValue = expectedValue == null ? string.Empty : expectedValue;
        }

        /// <summary>
        /// Creates a new instance of the ExpectedStringRegistryValue class.
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="valueName"></param>
        /// <param name="defaultValue"></param>
        /// <param name="expectedValue"></param>
        public ExpectedStringRegistryValue(string keyName, string valueName, object defaultValue, string expectedValue)
            : base(keyName, valueName, defaultValue)
        {
            this.mExpectedValue = expectedValue == null ? string.Empty : expectedValue;
        }

        /// <summary>
        /// Gets the expeced value for the registry.
        /// </summary>
        public string ExpectedValue
        {
            get
            {
                return this.mExpectedValue;
            }
        }

        /// <summary>
        /// Tests to see if the current value and expected value match.
        /// </summary>
        /// <returns></returns>
        public bool Matches()
        {
            // The comparison ignores case using the current culture, so results can differ between
            // machines with different culture settings; a missing value reads as empty through
            // ValueAsString.
            return this.ExpectedValue.Equals(this.ValueAsString, System.StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
