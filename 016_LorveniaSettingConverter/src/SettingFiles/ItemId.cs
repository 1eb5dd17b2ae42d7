namespace Lorvenia.SettingConverter.SettingFiles
{
    using System;
    using System.Text.RegularExpressions;
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Interface.SettingFiles;

    /// <summary>
    ///     Represents an identifier for a group, a parameter or a matrix inside a setting file.
    /// </summary>
    public class ItemId : IItemId
    {
        /// <summary>
        ///     Gets the item source.
        /// </summary>
        /// <value>The item source.</value>
        public SettingFileType ItemSource { get; set; }


        /// <summary>
        ///     Gets the item full name.
        ///     <para>
        ///         For a group, it's the full group name.
        ///         <example>
        ///             Example:
        ///             /BO sysmode Char Cur/BO sysmode 1 Char 1
        ///         </example>
        ///     </para>
        ///     <para>
        ///         For a parameter, it's the full group name and the parameter name.
        ///         <example>
        ///             Example:
        ///             /BO sysmode Char Cur/BO sysmode 1 Char 1/Inrush Int T
        ///         </example>
        ///     </para>
        ///     <para>
        ///         For a matrix, it's the unique name of the matrix.
        ///         <example>
        ///             Example:
        ///             M_MN_ALARM1_EN
        ///         </example>
        ///     </para>
        /// </summary>
        /// <value>The item full name.</value>
        public string ItemFullName { get; }

        /// <summary>
        ///     Gets the item name.
        ///     <para>
        ///         For a group, it's the full group name.
        ///         <example>
        ///             Example:
        ///             /BO sysmode Char Cur/BO sysmode 1 Char 1
        ///         </example>
        ///     </para>
        ///     <para>
        ///         For a parameter, it's the parameter name.
        ///         <example>
        ///             Example:
        ///             Inrush Int T
        ///         </example>
        ///     </para>
        ///     <para>
        ///         For a matrix, it's the unique name of the matrix.
        ///         <example>
        ///             Example:
        ///             M_MN_ALARM1_EN
        ///         </example>
        ///     </para>
        /// </summary>
        /// <value>The item name.</value>
        public string ItemName { get; }

        /// <summary>
        ///     Gets the item property.
        /// </summary>
        /// <value>The item property.</value>
        /// <remarks>
        ///     Valid for groups or parameters items.
        /// </remarks>
        public string ItemProperty { get; }

        /// <summary>
        ///     The setting identifier -> group, parameter
        /// </summary>
        private static Regex SettingIdRegex = new Regex(@"^([^/]+)((?:/[^/]+)*(/[^/]+))/@(.+)$", RegexOptions.Compiled);

        /// <summary>
        ///     The matrix identifier -> matrix
        /// </summary>
        private static Regex MatrixIdRegex = new Regex(@"^([^/]+)(.+)$", RegexOptions.Compiled);

        /// <summary>
        ///     Initializes a new instance of the <see cref="ItemId"/> class.
        /// </summary>
        /// <param name="itemSource">The item source.</param>
        /// <param name="itemFullName">The item full name.</param>
        /// <param name="itemName">The item name.</param>
        /// <param name="itemProperty">The item property.</param>
        public ItemId(SettingFileType itemSource, string itemFullName, string itemName, string itemProperty)
        {
            ItemSource = itemSource;
            ItemFullName = itemFullName;
            ItemName = itemName;
            ItemProperty = itemProperty;
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="ItemId"/> class.
        /// </summary>
        /// <param name="itemSource">The item source.</param>
        /// <param name="itemFullName">The item full name.</param>
        /// <param name="itemName">The item name.</param>
        public ItemId(SettingFileType itemSource, string itemFullName, string itemName)
            : this(itemSource, itemFullName, itemName, string.Empty)
        {
        }

        /// <summary>
        ///     Initializes a new instance of the <see cref="ItemId"/> class.
        /// </summary>
        /// <param name="itemSource">The item source.</param>
        /// <param name="itemFullName">The item full name.</param>
        public ItemId(SettingFileType itemSource, string itemFullName)
            : this(itemSource, itemFullName, itemFullName, string.Empty)
        {
        }

        /// <summary>
        ///     Parses a setting identifier.
        /// </summary>
        /// <param name="identifier">The setting identifier.</param>
        /// <returns>The <see cref="ItemId"/> object corresponding to the setting identifier.</returns>
        public static IItemId ParseSettingIdentifier(string identifier)
        {
            IItemId itemId = null;

            // Shape is source, then one or more "/segment" parts, then "/@property". Example:
            // "vampset/A/B/Inrush Int T/@Value" gives source "vampset", full name "/A/B/Inrush Int
            // T", name "/Inrush Int T", property "Value".
            Match matchId = SettingIdRegex.Match(identifier);
            if (matchId.Success)
            {
                string source = matchId.Groups[1].Value;
                string fullName = matchId.Groups[2].Value;
                string name = matchId.Groups[3].Value;
                string property = matchId.Groups[4].Value;

                SettingFileType type = default(SettingFileType);
                if (!string.IsNullOrEmpty(source))
                {
                    // An unknown source leaves type at its default value, which is treated as
                    // invalid below; parsing ignores case.
                    Enum.TryParse<SettingFileType>(source, true, out type);
                }

                switch (type)
                {
                    case default(SettingFileType):
                    {
                        // Not valid
                        break;
                    }

                    case SettingFileType.Matrix:
                    {
                        // Matrices are identified by full name alone, so the name is the full name
                        // rather than the last segment.
                        itemId = new ItemId(type, fullName, fullName, property);
                        break;
                    }

                    default:
                    {
                        itemId = new ItemId(type, fullName, name, property);
                        break;
                    }
                }
            }

            return itemId;
        }

        /// <summary>
        ///     Parses a matrix identifier.
        /// </summary>
        /// <param name="identifier">The setting identifier.</param>
        /// <returns>The <see cref="ItemId"/> object corresponding to the setting identifier.</returns>
        public static IItemId ParseMatrixIdentifier(string identifier)
        {
            IItemId itemId = null;

            // The first run of non-slash characters is the source and the rest, at least one
            // character, is the full name; the name is also used as the item name and no property
            // is set.
            Match matchId = MatrixIdRegex.Match(identifier);
            if (matchId.Success)
            {
                string source = matchId.Groups[1].Value;
                string fullName = matchId.Groups[2].Value;

                SettingFileType type = default(SettingFileType);
                if (!string.IsNullOrEmpty(source))
                {
                    Enum.TryParse<SettingFileType>(source, true, out type);
                }

                // An unrecognised source gives null rather than an identifier with the default
                // source.
                if (type != default(SettingFileType))
                {
                    itemId = new ItemId(type, fullName);
                }
            }

            return itemId;
        }

        /// <summary>
        ///     Determines whether the specified <see cref="IItemId" /> is equals to the current one.
        /// </summary>
        /// <param name="other">The identifier to be compared with.</param>
        /// <returns><c>true</c> if the two identifiers are equals; otherwise, <c>false</c>.</returns>
        public bool Equals(IItemId other)
        {
            // Names and properties are compared ordinally and case-sensitively, unlike the
            // case-insensitive source parsing.
            return other != null
                   && ItemSource == other.ItemSource
                   && ItemFullName == other.ItemFullName
                   && ItemName == other.ItemName
                   && ItemProperty == other.ItemProperty;
        }

        /// <summary>
        ///     Determines whether the specified <see cref="IItemId" /> is compatible with the current one.
        /// </summary>
        /// <param name="other">The other item identifier to be compared with.</param>
        /// <returns><c>true</c> if the two identifiers are compatible; otherwise, <c>false</c>.</returns>
        /// <remarks>
        ///     Compatible means same source, same full name, same name and, only if one or both property is not empty,
        ///     same property.
        /// </remarks>
        public bool IsCompatible(IItemId other)
        {
            // An empty property on either side acts as a wildcard, so "x/@Value" is compatible
            // with "x" but not with "x/@Min".
            return other != null
                   && ItemSource == other.ItemSource
                   && ItemFullName == other.ItemFullName
                   && ItemName == other.ItemName
                   && (string.IsNullOrEmpty(ItemProperty) || string.IsNullOrEmpty(other.ItemProperty) || ItemProperty == other.ItemProperty);
        }

        /// <summary>
        ///     Returns a <see cref="string" /> that represents this instance.
        /// </summary>
        /// <returns>
        ///     A <see cref="string" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            if (!string.IsNullOrEmpty(ItemProperty))
            {
                // Lower-cased source followed by the full name, which already starts with "/",
                // gives the same form that ParseSettingIdentifier reads back.
                return string.Format(Globals.InternalFormatProvider, "{0}{1}/@{2}", ItemSource.ToString().ToLowerInvariant(), ItemFullName, ItemProperty);
            }
            else
            {
                return string.Format(Globals.InternalFormatProvider, "{0}{1}", ItemSource.ToString().ToLowerInvariant(), ItemFullName);
            }
        }
    }
}
