/*
 * Prints a tree of printable nodes page by page: each node's content is rendered to the right of
 * its icon, children are indented by TREE_SPACE, and dotted connector lines run from a parent down
 * to each child's row. Printing resumes across calls because each content component keeps its own
 * print state. PrintTree skips what is already printed and stops with PrintingInProgress as soon
 * as a content or child does not fit. PrintableTLVElement derives its state from its content and
 * children, and ResetState walks the whole tree so the same tree can be printed again.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Melrovex.Print.Components;
using Melrovex.Print.Utills;

using Studio.Data.Model;

using System.Windows.Forms;

namespace Studio.View.Module.General.TLV.Printing
{
    public class PrintableTLVControl : AbstractPrintComponent
    {
        // Fields
        readonly PrintableTLVElement mRoot = new PrintableTLVElement();

        // The Tree Shapes
        private static readonly Pen MainPen = new Pen(Brushes.Black);
        /// <summary>
        /// Horizontal indent of each child level, applied through the transformation before the
        /// child is printed.
        /// </summary>
        private const int TREE_SPACE = 20;
        /// <summary>
        /// Vertical offset from a child's top to where its horizontal connector is drawn and where
        /// vertical lines end.
        /// </summary>
        private const int MARGIN = 7;

        // The Icons
        private static readonly ImageList EmptyImageList = new ImageList();

        /// <summary>
        /// MainPen and EmptyImageList are static, so every new control sets the shared dotted dash
        /// style again.
        /// </summary>
        public PrintableTLVControl()
        {
            EmptyImageList.ImageSize = new Size(16, 16);
            MainPen.DashStyle = DashStyle.Dot;
        }

        public PrintableTLVElementCollection Nodes
        {
            get { return mRoot.Nodes; }
        }

        public PrintableTLVElement Root
        {
            get { return mRoot; }
        }

        private ComponentPrintState Print(PrintableTLVElement rootNode, Size size, out int printedHeight)
        {
            return PrintTree(rootNode, size, out printedHeight);

        }

        /// <summary>
        /// printedHeight is the height used by this node on the current page, measured from the
        /// node's own origin. NotPrinted means nothing of the node fit; PrintingInProgress means
        /// part fit and a later call continues from the stored states.
        /// </summary>
        private ComponentPrintState PrintTree(PrintableTLVElement rootNode, Size size, out int printedHeight)
        {
            printedHeight = 0;
            
            // With no room left, nothing is drawn and the node reports in progress so the caller
            // stops and retries on the next page.
            if (size.Height == 0 || size.Width == 0)
                return ComponentPrintState.PrintingInProgress;

            int localPrintedHeight;

            // Print Node Content
            if (rootNode.Content != null)
            {
                if (rootNode.Content.State ==  ComponentPrintState.NotPrinted || rootNode.Content.State == ComponentPrintState.PrintingInProgress)
                {
                    // lastState tells whether this call is the first to print the content, which
                    // decides whether the icon is drawn.
                    ComponentPrintState lastState = rootNode.Content.State;
                    // Move several point down cause we want to see a little bit tabulated the content under each icon
                    PrintContext.GraphicsProxy.AddTransformation(new Point(IconHelper.Instance.DefaultImageSize.Width + 3, 0));
                    Size printSize = rootNode.Content.Render(new Size(size.Width, size.Height ));
                    PrintContext.GraphicsProxy.RemoveLastTransformation();

                    // Content that finished with an empty size still reserves one icon height for
                    // its row; the icon is not drawn in this branch.
                    if (printSize == Size.Empty && rootNode.Content.State == ComponentPrintState.Printed)
                    {
                        printedHeight = IconHelper.Instance.DefaultImageSize.Height;
                    }
                    else
                    {
                        try
                        {
                            // The icon is drawn only on the page where the content starts, so
                            // content split over pages shows it once; a failure while drawing it
                            // is ignored.
                            if (lastState == ComponentPrintState.NotPrinted && rootNode.Content.State != ComponentPrintState.NotPrinted)
                            {
                                Image elementImage = IconHelper.Instance.GetImage(rootNode.ImageIndex);
                                PrintContext.GraphicsProxy.Graphics.DrawImage(elementImage, new Point(0, 0));
                            }
                        } 
                        catch (Exception)
                        {
                        }
                        
                        // Content that could not start here returns NotPrinted with height 0, so
                        // the caller moves the whole node to the next page.
                        if (rootNode.Content.State == ComponentPrintState.NotPrinted)
                            return ComponentPrintState.NotPrinted;

                        printedHeight = printSize.Height;
                    }

                    // Children wait until the node's own content has finished.
                    if (rootNode.Content.State == ComponentPrintState.PrintingInProgress)
                        return ComponentPrintState.PrintingInProgress;
                }
            }
            
            // Print Node Children
            localPrintedHeight = 0;

            foreach (PrintableTLVElement child in rootNode.Nodes)
            {
                // Children finished on earlier pages are skipped, and the first unfinished one
                // resumes.
                if (child.State != ComponentPrintState.Printed)
                {
                    bool vWasPrinted = false;
                    //Draw vertical line to the top of icon if the top content is not printed 
                    if (child.Content != null && child.Content.State == ComponentPrintState.NotPrinted)
                    {
                        PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen,
                                                         new Point(0, printedHeight - localPrintedHeight),
                                                         new Point(0, printedHeight + MARGIN));
                        vWasPrinted = true;
                    }

                    // The child is printed in a frame shifted TREE_SPACE right and down to the
                    // current height, with the remaining page height as its size.
                    PrintContext.GraphicsProxy.AddTransformation(new Point(TREE_SPACE, printedHeight));
                    ComponentPrintState lastState = Print(child, new Size(size.Width - TREE_SPACE, size.Height - printedHeight),
                                                          out localPrintedHeight);
                    PrintContext.GraphicsProxy.RemoveLastTransformation();
                    // The horizontal connector from the line toward the child's icon is drawn only
                    // if the child actually started on this page.
                    if(lastState != ComponentPrintState.NotPrinted && vWasPrinted)
                    {
                        PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen,
                                                         new Point(0, printedHeight + MARGIN),
                                                         new Point(17, printedHeight + MARGIN));
                    }
                    printedHeight += localPrintedHeight;

                    // A child that did not finish or could not start ends this page. The vertical
                    // line is extended down past it, and the remaining siblings wait for the next
                    // call.
                    if (lastState != ComponentPrintState.Printed)
                    {
                        PrintContext.GraphicsProxy.Graphics.DrawLine(MainPen,
                                                                     new Point(0, printedHeight - localPrintedHeight),
                                                                     new Point(0, printedHeight + MARGIN));
                        return ComponentPrintState.PrintingInProgress;
                    }
                }
            }

            return ComponentPrintState.Printed;
        }

        /// <summary>
        /// Returns the full visible clip width and the height printed on this page; State records
        /// whether another page is needed.
        /// </summary>
        public override Size Render(Size size)
        {
            int lastRenderHeight;
            State = Print(Root, size, out lastRenderHeight);            
            return new Size((int)PrintContext.GraphicsProxy.Graphics.VisibleClipBounds.Width, lastRenderHeight);
        }


        /// <summary>
        /// Resets the root's content and every descendant's content. base.ResetState runs in
        /// finally, so the control's own state is reset even if a component throws.
        /// </summary>
        public override void ResetState()
        {
            try
            {
                if (Root.Content != null)
                    Root.Content.ResetState();
                Root.Nodes.ResetState();
            }
            finally
            {
                base.ResetState();
            }
        }
    }

    /// <summary>
    /// Node of the printable tree, with optional content, an icon index for IconHelper (-1 by
    /// default), a parent link and child nodes.
    /// </summary>
    public class PrintableTLVElement
    {
        private IPrintComponent mContent;
        private PrintableTLVElement mParent;
        private readonly PrintableTLVElementCollection mNodes = new PrintableTLVElementCollection();
        private int mImageIndex = -1;
        private bool mIsSelected = true;

        public PrintableTLVElement(IPrintComponent content)
        {
            mContent = content;
        }

        public PrintableTLVElement()
        {
        }

        public PrintableTLVElementCollection Nodes
        {
            get { return mNodes; }
        }

        public int ImageIndex
        {
            get { return mImageIndex; }
            set { mImageIndex = value; }
        }

        public IPrintComponent Content
        {
            get { return mContent; }
            set { mContent = value; }
        }


        public PrintableTLVElement Parent
        {
            get { return mParent; }
            set { mParent = value; }
        }

        public bool IsSelected
        {
            get { return mIsSelected; }
            // Setting true also selects every ancestor; setting false changes only this node.
            set
            {
                if (value && Parent != null) 
                    Parent.IsSelected = true;
                mIsSelected = value;
            }
        }

        /// <summary>
        /// Only Printed or NotPrinted is returned. A node whose content or any descendant is still
        /// in progress counts as NotPrinted, which is why PrintTree tests for anything other than
        /// Printed.
        /// </summary>
        public ComponentPrintState State
        {
            get
            {
                if (mContent != null && mContent.State != ComponentPrintState.Printed)
                    return ComponentPrintState.NotPrinted;
                foreach (PrintableTLVElement child in mNodes)
                {
                    if (child.State == ComponentPrintState.NotPrinted)
                        return ComponentPrintState.NotPrinted;
                }
                return ComponentPrintState.Printed;
            }
        }        

        /// <summary>
        /// Sets only the parent link; the new node is not added to the parent's Nodes.
        /// </summary>
        public PrintableTLVElement(PrintableTLVElement parent)
        {
            mParent = parent;
        }
    }
}
