using Studio.View.Module.Document.MenuTextDocument.Model;

namespace Studio.View.Module.IEC103.Documents.MenuText.Model
{
    /// <summary>
    /// IEC103 Menu Text Item extension of <see cref="MenuTextDocumentItem"/>.
    /// </summary>
    public class IEC103MenuTextDocumentItem : MenuTextDocumentItem
    {
        /// <summary>
        /// Set only by the constructor; items of groups other than Addresses get an empty string.
        /// </summary>
        private readonly string address;

        /// <summary>
        /// Menu text item group to which the item belongs.
        /// </summary>
        public IEC103MenuTextDocumentItemGroup Group { get; set; }

        /// <summary>
        /// The item address.
        /// </summary>
        public string Address { get { return address; } }

        /// <summary>
        /// IEC103 Menu Text Item constructor.
        /// </summary>
        /// <param name="index">The item index.</param>
        /// <param name="address">The item address.</param>
        /// <param name="name">The item name.</param>
        /// <param name="value">The item value.</param>
        /// <remarks>
        /// The item group is set to <see cref="IEC103MenuTextDocumentItemGroup.None"/>.
        /// </remarks>
        public IEC103MenuTextDocumentItem(int index, string address, string name, string value)
            : this(index, address, name, value, default(int), default(char), IEC103MenuTextDocumentItemGroup.None)
        {}

        /// <summary>
        /// IEC103 Menu Text Item constructor.
        /// </summary>
        /// <param name="index">The item index.</param>
        /// <param name="address">The item address.</param>
        /// <param name="name">The item name.</param>
        /// <param name="value">The item value.</param>
        /// <param name="group">The item group.</param>
        public IEC103MenuTextDocumentItem(int index, string address, string name, string value, IEC103MenuTextDocumentItemGroup group)
            : this(index, address, name, value, default(int), default(char), group)
        {}

        /// <summary>
        /// IEC103 Menu Text Item constructor.
        /// </summary>
        /// <param name="index">The item index.</param>
        /// <param name="address">The item address.</param>
        /// <param name="name">The item name.</param>
        /// <param name="value">The item value.</param>
        /// <param name="group">The item group.</param>
        /// <param name="maxLength">The maximum value length.</param>
        public IEC103MenuTextDocumentItem(int index, string address, string name, string value, IEC103MenuTextDocumentItemGroup group, int maxLength)
            : this(index, address, name, value, maxLength, default(char), group)
        {}

        /// <summary>
        /// IEC103 Menu Text Item constructor.
        /// </summary>
        /// <param name="index">The item index.</param>
        /// <param name="address">The item address.</param>
        /// <param name="name">The item name.</param>
        /// <param name="value">The item value.</param>
        /// <param name="maxLength">The maximum value length.</param>
        /// <param name="forbiddenCharacter">The character that is not allowed in the item value.</param>
        /// <param name="group">The item group.</param>
        public IEC103MenuTextDocumentItem(int index, string address, string name, string value, int maxLength, char forbiddenCharacter, IEC103MenuTextDocumentItemGroup group)
            : base(index, name, value, maxLength, forbiddenCharacter)
        {
            this.address = address;
            Group = group;
        }
    }
}
