namespace Lorvenia.SettingConverter.SettingFiles
{
    using System.Collections.Generic;

    #region VampsetFileGroup Class

    /// <summary>
    ///     Represent a group from a VAMPSET file.
    /// </summary>
    public class VampsetFileGroup : SettingItem
    {
        #region Fields

        /// <summary>
        ///     The description property scalar value.
        /// </summary>
        private SettingScalarProperty description;

        #endregion

        #region Properties

        /// <summary>
        ///     Gets a string representing the indent of the group name.
        /// </summary>
        /// <value>The group name indent.</value>
        public string NameIndent { get; }

        /// <summary>
        ///     Gets the type.
        /// </summary>
        /// <value>The type.</value>
        public VampsetFileGroupType Type { get; }

        /// <summary>
        ///     Gets the child groups of this group.
        /// </summary>
        /// <value>The child groups of this groups.</value>
        public List<VampsetFileGroup> Groups { get; }

        /// <summary>
        ///     Gets the parameters of this group.
        /// </summary>
        /// <value>The parameters of this group.</value>
        public List<VampsetFileParameter> Parameters { get; }

        /// <summary>
        ///     Gets the list of the properties.
        /// </summary>
        /// <value>The properties.</value>
        public List<SettingScalarProperty> Properties { get; }

        /// <summary>
        ///     Gets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        {
            get
            {
                // With no "Desc" property added yet, the description reads as empty and setting it
                // is silently ignored.
                if (description == null)
                {
                    return string.Empty;
                }
                else
                {
                    return description.GetValue();
                }
            }

            set
            {
                if (description != null)
                {
                    description.SetValue(value);
                }
            }
        }

        /// <summary>
        ///     Gets or sets the translated description for this item.
        /// </summary>
        /// <value>The translated description.</value>
        public string TranslatedDescription { get; set; }

        /// <summary>
        ///     Gets or sets the folder for the file.
        /// </summary>
        /// <value>The folder.</value>
        public VampsetFileGroupFolder Folder { get; private set; }

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="VampsetFileGroup"/> class.
        /// </summary>
        /// <param name="name">The name of the group.</param>
        /// <param name="nameIndent">The indent of the group name.</param>
        /// <param name="type">The type of the group.</param>
        public VampsetFileGroup(string name, string nameIndent, VampsetFileGroupType type)
            : base(name)
        {
            NameIndent = nameIndent;
            Type = type;
            // Sysmode is the default until a "Folder" property is added, and also the fallback for
            // undefined folder numbers.
            Folder = VampsetFileGroupFolder.Sysmode;
            Groups = new List<VampsetFileGroup>();
            Parameters = new List<VampsetFileParameter>();
            Properties = new List<SettingScalarProperty>();
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Adds a new property into the setting.
        /// </summary>
        /// <param name="property">The property.</param>
        /// <returns><c>true</c> if succeeded; otherwise <c>false</c>.</returns>
        public bool AddProperty(SettingScalarProperty property)
        {
            bool success = true;

            // Every property is kept, including "Desc" and "Folder", so GetProperty still finds
            // them after their side effects below.
            Properties.Add(property);

            switch (property.Name)
            {
                case "Desc":
                    description = property;
                    // The description seeds both the translated description and the display name,
                    // which also rebuilds FullDisplayName if it is non-empty.
                    TranslatedDescription = Description;
                    DisplayName = Description;
                    break;

                case "Folder":
                    ProcessFolderProperty(property);
                    break;
            }

            return success;
        }

        /// <summary>
        ///     Retrieves a property according to its name.
        /// </summary>
        /// <param name="propertyName">Name of the property.</param>
        /// <returns>The property corresponding to the specified <paramref name="propertyName"/> if find; otherwise <c>null</c>.</returns>
        public SettingProperty GetProperty(string propertyName)
        {
            // Matching ignores case; with duplicate names the first added property wins.
            return Properties.Find(x => string.Compare(x.Name, propertyName, System.StringComparison.OrdinalIgnoreCase) == 0);
        }

        /// <summary>
        ///     Processes the folder property.
        /// </summary>
        /// <param name="property">The property.</param>
        private void ProcessFolderProperty(SettingProperty property)
        {
            if (property is SettingScalarProperty folderScalar)
            {
                int folderValue = folderScalar.GetIntValue();
                // Integers that are not members of VampsetFileGroupFolder fall back to Sysmode
                // rather than being cast into an undefined enum value.
                Folder = System.Enum.IsDefined(typeof(VampsetFileGroupFolder), folderValue) ? (VampsetFileGroupFolder)folderValue : VampsetFileGroupFolder.Sysmode;
            }
        }

        #endregion
    }

    #endregion
}
