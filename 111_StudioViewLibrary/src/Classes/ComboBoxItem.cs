/*
 * Pairs display text with a typed value, both set only by the constructor, so a list control can
 * show the text while callers read the value back.
 */
namespace Studio.View.Library.Classes
{
    public class ComboBoxItem<T>
    {
        #region Constructors

        public ComboBoxItem(string text, T item)
        {
            Text = text;
            Item = item;
        }

        #endregion

        #region Properties

        public string Text { get; private set; }
        public T Item { get; private set; }

        #endregion

        #region ObjectOverrides

        /// <summary>
        /// List controls display an item's ToString, so this is what the user sees.
        /// </summary>
        public override string ToString()
        {
            return Text;
        }

        #endregion
    }
}
