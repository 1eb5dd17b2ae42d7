namespace Studio.View.Module.Document.MenuTextDocument.Model
{
    /// <summary>
    /// An abstract data item in menu text document
    /// </summary>
    public class MenuTextDocumentItem
    {
        #region Private Fields
        /// <summary>
        /// The name key of language string resource
        /// </summary>
        private readonly string name;

        /// <summary>
        /// The item order index
        /// </summary>
        private readonly int index;
        #endregion Private Fields

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the MenuTextDocumentItem class
        /// </summary>
        /// <param name="index">The item order index</param>
        /// <param name="name">The item name</param>
        /// <param name="value">The item value</param>
        public MenuTextDocumentItem(int index, string name, string value) : this(index, name, value, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the MenuTextDocumentItem class
        /// </summary>
        /// <param name="index">The item order index</param>
        /// <param name="name">The item name</param>
        /// <param name="value">The item value</param>
        /// <param name="maxLength">The item max length</param>
        public MenuTextDocumentItem(int index, string name, string value, int maxLength) : this(index, name, value, maxLength, '\0')
        {
        }

        /// <summary>
        /// Initializes a new instance of the MenuTextDocumentItem class
        /// </summary>
        /// <param name="index">The item order index</param>
        /// <param name="name">The item name</param>
        /// <param name="value">The item value</param>
        /// <param name="maxLength">The item max length</param>
        /// <param name="forbiddenChar">The item forbidden character</param>
        public MenuTextDocumentItem(int index, string name, string value, int maxLength, char forbiddenChar)
        {
            // New items start unmodified and may be empty; a max length of zero and a null
            // forbidden character come from the shorter constructors.
            this.index = index;
            this.name = name;
            this.IsModified = false;
            this.Value = value;
            this.MaxLength = maxLength;
            this.ForbiddenCharacter = forbiddenChar;
            this.AllowEmptyValue = true;
        }

        #endregion Constructors

        #region Public Properties
        /// <summary>
        /// Gets the order index of the item
        /// </summary>
        public int Index
        {
            get
            {
                return this.index;
            }
        }

        /// <summary>
        /// Gets the name key of the item
        /// </summary>
        public string Name
        {
            get
            {
                return this.name;
            }
        }

        /// <summary>
        /// Gets or sets a flag to indicate modified or not
        /// </summary>
        public bool IsModified { get; set; } 

        /// <summary>
        /// Gets or sets the current display value
        /// </summary>
        public string Value
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the max length of the value
        /// </summary>
        public int MaxLength
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the forbidden character
        /// </summary>
        public char ForbiddenCharacter
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether allows value to be empty or not
        /// </summary>
        public bool AllowEmptyValue
        {
            get;
            set;
        }
        #endregion Public Properties
    }
}
