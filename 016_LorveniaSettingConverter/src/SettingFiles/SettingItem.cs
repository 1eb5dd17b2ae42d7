namespace Lorvenia.SettingConverter.SettingFiles
{
    using Lorvenia.SettingConverter.Consts;

    #region SettingItem Class

    /// <summary>
    ///     Represent a generic setting item like group or parameter.
    /// </summary>
    public class SettingItem : ISettingItem
    {
        #region Fields

        /// <summary>
        ///     The display name property value.
        /// </summary>
        protected string displayName;

        /// <summary>
        ///     The base display name property value.
        /// </summary>
        protected string baseDisplayName;

        #endregion

        #region Properties

        /// <summary>
        ///     Gets or sets the number of line declared the group in the file.
        /// </summary>
        /// <value>The number of line of the group.</value>
        public int Line { get; set; }

        /// <summary>
        ///     Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        ///     Gets or sets the display name.
        /// </summary>
        /// <value>The display name.</value>
        public string DisplayName
        {
            get
            {
                return displayName;
            }

            set
            {
                displayName = value;
                // An empty or null value skips the rebuild, so FullDisplayName keeps whatever it
                // held before; the constructor relies on this only because it sets DisplayName
                // first.
                if (!string.IsNullOrEmpty(displayName))
                {
                    CreateFullDisplayName();
                }
            }
        }

        /// <summary>
        ///     Gets the display name hash.
        ///     This property isn't the MD5 hash, it's the display name, in English, without space and in upper case.
        /// </summary>
        /// <value>The display name hash</value>
        public string DisplayNameHash { get; protected set; }

        /// <summary>
        ///     Gets or sets the base display name.
        /// </summary>
        /// <value>The base display name.</value>
        public string BaseDisplayName
        {
            get
            {
                return baseDisplayName;
            }

            set
            {
                baseDisplayName = value;
                // Clearing the base name to empty does not rebuild FullDisplayName, so a
                // previously joined "Base -> Name" stays until DisplayName is set again to a
                // non-empty value.
                if (!string.IsNullOrEmpty(baseDisplayName))
                {
                    CreateFullDisplayName();
                }
            }
        }

        /// <summary>
        ///     Gets the base display name hash.
        ///     This property isn't the MD5 hash, it's the base display name, in English, without space and in upper case.
        /// </summary>
        /// <value>The base display name hash</value>
        public string BaseDisplayNameHash { get; protected set; }

        /// <summary>
        ///     Gets or sets the full name of the display.
        /// </summary>
        /// <value>The full name of the display.</value>
        public string FullDisplayName { get; protected set; }

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="SettingItem"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        public SettingItem(string name)
        {
            // Order matters: DisplayName is assigned before BaseDisplayName so FullDisplayName is
            // built from the name alone; the empty base then leaves it untouched.
            Name = name;
            DisplayName = name;
            BaseDisplayName = string.Empty;
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Creates the full display name from the base display name and the display name.
        /// </summary>
        private void CreateFullDisplayName()
        {
            // Example: base "Protection" and display "Phase" give "Protection -> Phase"; an empty
            // or null base gives just "Phase".
            FullDisplayName = !string.IsNullOrEmpty(baseDisplayName) ? baseDisplayName + " -> " + displayName : displayName;
        }

        /// <summary>
        ///     Creates the hashes.
        ///     This property isn't the MD5 hash, it's the display name, in English, without space and in upper case.
        /// </summary>
        public void CreateHashes()
        {
            // Hashes are not kept in step with the names; callers must call this again after
            // changing DisplayName or BaseDisplayName. Example: "Inrush Int T" becomes
            // "INRUSHINTT". A null name yields an empty hash rather than null.
            DisplayNameHash = DisplayName?.Replace(Globals.Space, null)?.Replace(Globals.NoBreakSpace, null)?.ToUpperInvariant() ?? string.Empty;
            BaseDisplayNameHash = BaseDisplayName?.Replace(Globals.Space, null)?.Replace(Globals.NoBreakSpace, null)?.ToUpperInvariant() ?? string.Empty;
        }

        #endregion
    }

    #endregion
}
