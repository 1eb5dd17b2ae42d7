/*
 * Text box node control that colours each row's text by whether its item is modified, then leaves
 * the drawing to the base class.
 */
using System.Drawing;
using Melrovex.TLV.Tree.NodeControls;
using Studio.View.Module.Document.MenuTextDocument.Model;

namespace Studio.View.Module.Document.MenuTextDocument.Controls
{
    /// <summary>
    /// An implemetation of NodeTextBoxControl
    /// </summary>
    public class MenuTextNodeTextBox : NodeTextBox
    {
        #region Constructors
        public MenuTextNodeTextBox()
        {
        }
        #endregion

        #region Override Methods
        /// <summary>
        /// Handles full custom draw
        /// </summary>
        /// <param name="args">The draw event parameters</param>
        protected override void OnDrawText(DrawEventArgs args)
        {
            // Rows whose tag is not a MenuTextDocumentItem, including rows with a null tag, keep
            // the colour already in args.
            var item = args.Node.Tag as MenuTextDocumentItem;
            if (item != null)
            {
                args.TextColor = item.IsModified ? Color.Red : Color.Black;
            }

            // This runs after the colour is set, so the base drawing uses it.
            base.OnDrawText(args);
        } 
        #endregion Override Methods
    }
}
