namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// One option of a parameter's range with its translated text.
    /// </summary>
    public class ExtendedOptionItem
    {
        public ExtendedOptionItem(string value, string displayText)
        {
            Value = value;
            DisplayText = displayText;
        }

        public string Value { get; }

        public string DisplayText { get; }

        public override string ToString() => DisplayText;
    }
}
