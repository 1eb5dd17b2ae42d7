/*
 * Holds one entry of a printable tree: an optional component to print, an image index, child nodes
 * and a link to the parent. The print state is computed on demand from the content and all
 * descendants, so it only ever reports NotPrinted or Printed. The tree view uses it to skip
 * finished branches.
 */
using System.Windows.Forms;

namespace Melrovex.Print.Components
{
    /// <summary>
    /// Элемент оборажения данных
    /// </summary>
    public class PrintableTreeNode
    {
        #region Properties

        private readonly PrintableTreeNodeCollection mNodes = new PrintableTreeNodeCollection();
        public PrintableTreeNodeCollection Nodes { get {return mNodes;} }
        
        /// <summary>
        /// -1 means no image; the tree view's lookup of that index fails and is caught there, so no
        /// icon is drawn.
        /// </summary>
        private int mImageIndex = -1;
        public int ImageIndex { get { return mImageIndex; } set { mImageIndex = value; } }

        private IPrintComponent mContent;
        /// <summary>
        /// Получает или задает объект для печати
        /// </summary>
        public IPrintComponent Content { get {return mContent;} set {mContent = value;} }
        
        private PrintableTreeNode mParent;
        /// <summary>
        /// Получает или задает родительский для данного узел
        /// </summary>
        public PrintableTreeNode Parent { get {return mParent;} set {mParent = value;} }

        private bool mIsSelected = true;
        public bool IsSelected
        {
            get { return mIsSelected; }
            set
            {
                // Selecting a node selects every ancestor through the Parent chain, e.g. selecting
                // a grandchild also selects its parent and grandparent; deselecting changes only
                // this node.
                if (value && Parent != null)
                    Parent.IsSelected = true;
                mIsSelected = value;
            }
        }
        #endregion Properties

        #region Constructors

        public PrintableTreeNode(IPrintComponent content)
        {
            mContent = content;
        }

        public PrintableTreeNode()
            : base()
        {
            
        }
        #endregion Constructors

        #region Methods

        /// <summary>
        /// A node counts as printed once its content is printed and no descendant is still
        /// NotPrinted.
        /// </summary>
        public ComponentPrintState State
        {
            get
            {
                // Content in progress counts as NotPrinted, so the node stays pending until its
                // content is fully printed.
                if(mContent != null && mContent.State != ComponentPrintState.Printed)
					{
						return ComponentPrintState.NotPrinted;
					}
					foreach(PrintableTreeNode node in mNodes)
					{
						if(node.State == ComponentPrintState.NotPrinted)
						{
							return ComponentPrintState.NotPrinted;
						}
					}
					return ComponentPrintState.Printed;
            }
        }
        #endregion Methods

        /// <summary>
        /// Only this constructor and the Parent setter link a node to its parent; adding the node
        /// to a collection does not.
        /// </summary>
        public PrintableTreeNode(PrintableTreeNode parent)
        {
            mParent = parent;
        }
    }
}
