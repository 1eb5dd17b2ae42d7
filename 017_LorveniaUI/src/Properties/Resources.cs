namespace Lorvenia.UI.Properties
{
    /// <summary>
    /// The user-interface texts of the program (Resources.resx).
    /// </summary>
    internal class Resources
    {
        internal static global::System.Resources.ResourceManager ResourceManager { get; } =
            new global::System.Resources.ResourceManager("Lorvenia.UI.Properties.Resources", typeof(Resources).Assembly);

        internal static string CurrentCommit => ResourceManager.GetString(nameof(CurrentCommit));

        internal static string LabelEdit => ResourceManager.GetString(nameof(LabelEdit));

        internal static string LabelRemoveCondition => ResourceManager.GetString(nameof(LabelRemoveCondition));
    }
}
