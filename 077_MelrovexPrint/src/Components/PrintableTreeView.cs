/*
 * Prints a tree of nodes as an indented outline with optional icons and dotted connector lines,
 * continuing across pages. Render walks the tree depth first from the root. Each node's content is
 * drawn 3 units right of an icon column, and children are indented by TREE_SPACE and placed below
 * the height printed so far. When a node does not fit, the walk draws the connector down to it and
 * returns PrintingInProgress, so the next page resumes at the first node whose State is not
 * Printed. ResetState clears the content states for a new pass.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintableTreeView : AbstractPrintComponent
    {
        #region Constants
        /// <summary>
        /// Horizontal indent of each child level; it is also subtracted from the width passed to
        /// the child.
        /// </summary>
        private const int TREE_SPACE = 20;
        /// <summary>
        /// Vertical offset below a node's top at which its horizontal connector is drawn.
        /// </summary>
        private const int MARGIN = 7;
        #endregion Constants

        #region Properties

        private ImageList mImageList;
        /// <summary>
        /// Without an assigned list, the shared empty 16 by 16 list is used; it keeps the icon
        /// column 16 wide, and any image lookup in it fails quietly.
        /// </summary>
        public ImageList ImageList { get { if(mImageList == null) return EmptyImageList; return mImageList; } set { mImageList = value; } }

        /// <summary>
        /// Получает коллекции элементов дерева
        /// </summary>
        public PrintableTreeNodeCollection Nodes{get {return mRoot.Nodes;}}
        private readonly PrintableTreeNode mRoot = new PrintableTreeNode();
        /// <summary>
        /// Получает корневой элемент
        /// </summary>

        public PrintableTreeNode Root { get { return mRoot; } }
        #endregion Properties

        #region Constructors

        public PrintableTreeView()
        {
            // Both objects are static, so every tree view shares this image size and dotted pen
            // style.
            EmptyImageList.ImageSize = new Size(16, 16);
            MainPen.DashStyle = DashStyle.Dot;
        }

        #endregion Constructors

        public override Size Render(Size size)
        {
            // осматриваем я все дерево и рисуем узелки.
            int printedHeight;
            State = Print(Root, size, out printedHeight);
            // The width is the page's visible clip width; the height is what the walk printed on
            // this page.
            return new Size((int)PrintContext.GraphicsProxy.Graphics.VisibleClipBounds.Width, printedHeight);
        }

        #region Methods

        private ComponentPrintState Print(PrintableTreeNode rootNode, Size size, out int printedHeight)
        {
            return PrintTree(rootNode, size, out printedHeight);
        }
        
        private ComponentPrintState PrintTree(PrintableTreeNode rootNode, Size size, out int printedHeight)
        {
            //высота всего что уже напечатали
            printedHeight = 0;
            //если нет размеров страницы, то печатать нечего
            if(size.Height == 0 || size.Width == 0)
            {
                // No space on this page: the walk reports in progress so printing continues on a
                // later page.
                return ComponentPrintState.PrintingInProgress;
            }
            int lastAddedHeight;
            
            //если в рутовом узле есть что-то для печати
            if(rootNode.Content != null && (rootNode.Content.State == ComponentPrintState.NotPrinted ||
                                            rootNode.Content.State == ComponentPrintState.PrintingInProgress))
            {
                    ComponentPrintState state = rootNode.Content.State;
                    // Leaves room for the icon: with the default 16-wide list, content starts at x
                    // = 19.
                    PrintContext.GraphicsProxy.AddTransformation(new Point(ImageList.ImageSize.Width + 3, 0));
                    //отрисовываем этот узел и сохраняем его высоту
                    Size resultSize = rootNode.Content.Render(new Size(size.Width, size.Height));
                    PrintContext.GraphicsProxy.RemoveLastTransformation();
                    //если мы ничего не нарисовали, то просто ставим высоту элемента в вывод
                    if((resultSize == Size.Empty) && (rootNode.Content.State == ComponentPrintState.Printed))
                    {
                        printedHeight = ImageList.ImageSize.Height;
                    }
                    //иначе печатаем сам узелок
                    else
                    {
                        //однако рисуется он вразнобой, так как еще не известна высота всего дерева :/
                        try
                        {
                            // The icon is drawn only on the page where the content starts
                            // printing, that is, when it was NotPrinted before Render and is not
                            // afterwards; a failing lookup or draw is ignored.
                            if(state == ComponentPrintState.NotPrinted && rootNode.Content.State != ComponentPrintState.NotPrinted)
                            {
                                Image image = ImageList.Images[rootNode.ImageIndex];
                                PrintContext.GraphicsProxy.Graphics.DrawImage(image, new Point(0,0));
                            }
                        }
                        catch(Exception){}

						// The content did not fit at all, so the parent must stop and retry this
						// node on the next page.
						if(rootNode.Content.State == ComponentPrintState.NotPrinted)
						{
							return ComponentPrintState.NotPrinted;
						}

						printedHeight = resultSize.Height;
                    }
                    //если не смогли отрисоваться - высвечиваемся
                    if(rootNode.Content.State == ComponentPrintState.PrintingInProgress)
                    {
                        return ComponentPrintState.PrintingInProgress;
                    }
            }

			 // Height added by the previous child; the vertical connector starts at that child's
			 // top, so the dotted line runs from sibling to sibling.
			 lastAddedHeight = 0;
                 foreach(PrintableTreeNode node in rootNode.Nodes)
                {
                    //если мы не напечатали весь узел
                    if(node.State != ComponentPrintState.Printed)
                    {
                        
                        bool UseLineCap = false;
                        //если есть что-либо для печати, то рисуем маленькую линию
                        if(node.Content != null && node.Content.State == ComponentPrintState.NotPrinted)
                        {
                            // Example: with printedHeight 40 and a previous child of height 20,
                            // the line runs from 20 down to 47.
                            PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen, new Point(0, printedHeight - lastAddedHeight), new Point(0, printedHeight + MARGIN));
                            UseLineCap = true;    
                        }
                        //делаем сдвиг относительно детей и рисуем их
                        
                        PrintContext.GraphicsProxy.AddTransformation(new Point(TREE_SPACE, printedHeight));
                        // The child gets what remains of the page: 500 by 300 with 40 printed and
                        // TREE_SPACE 20 gives 480 by 260.
                        ComponentPrintState nodeState = Print(node, new Size(size.Width - TREE_SPACE, size.Height - printedHeight), out lastAddedHeight);
                        PrintContext.GraphicsProxy.RemoveLastTransformation();

						//далее мы определяем была ли печать дочерних элементов и если была, то дорисовываем дерево далее
                        if(nodeState != ComponentPrintState.NotPrinted && UseLineCap)
                        {
                            // The 17-unit horizontal branch is drawn only when the child actually
                            // printed something this time.
                            PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen, new Point(0, printedHeight + MARGIN), new Point(17, printedHeight + MARGIN));
                        }
                        printedHeight += lastAddedHeight;
						
                        // An unfinished child ends this page's walk; the remaining siblings are
                        // skipped and retried with it on the next page.
                        if(nodeState != ComponentPrintState.Printed)
                        {
							PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen, new Point(0, printedHeight - lastAddedHeight), new Point(0, printedHeight + MARGIN));
							return ComponentPrintState.PrintingInProgress;
                        }
                    }
                }
				return ComponentPrintState.Printed;
        }

        public override void ResetState()
        {
            try
            {
                // Node contents are reset first; base.ResetState runs in finally and clears the
                // view's own state even if one of them throws.
                if(Root.Content != null)
                {
                    Root.Content.ResetState();
                }
                Root.Nodes.ResetState();
            }
            finally
            {
                base.ResetState();    
            }
        }
        #endregion Methods

        private static readonly Pen MainPen = new Pen(Brushes.Black);
        private static readonly ImageList EmptyImageList = new ImageList();
    }
}
