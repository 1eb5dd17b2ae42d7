/*
 * Stacks child components one after another and prints them across pages. Size reports their
 * combined extent, and Render hands each child, in collection order, the space left on the current
 * page. Children already Printed are skipped. A child that runs out of room leaves this layout
 * PrintingInProgress, so a later Render call resumes from that child. The layout becomes Printed
 * only once the loop gets past every child without pausing.
 */
using System.Drawing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public enum PrintStackAlignment
    {
        Horizontal,
        Vertical
    }

    public class StackPrintLayout : AbstractPrintComponent
    {
        private PrintStackAlignment mAlignment = PrintStackAlignment.Vertical;

        public StackPrintLayout()
        {
            IsShared = true;
        }

        public PrintStackAlignment Alignment
        {
            get { return mAlignment; }
            set { mAlignment = value; }
        }

        public override Size Size
        {
            get
            {
                // Vertical stacking sums heights and keeps the widest child, e.g. children 50x20
                // and 80x30 give 80x50; horizontal swaps the roles and gives 130x30.
                if (Alignment == PrintStackAlignment.Vertical)
                {
                    int height = 0;
                    int maxWidth = 0;

                    foreach (var component in this.Components)
                    {
                        height += component.Size.Height;
                        if (maxWidth < component.Size.Width)
                            maxWidth = component.Size.Width;
                    }
                    return new Size(maxWidth, height);
                }
                else // this.Alignment == PrintStackAlignment.Horizontal
                {
                    int maxHeight = 0;
                    int width = 0;
                    foreach (var component in this.Components)
                    {
                        width += component.Size.Width;
                        if (maxHeight < component.Size.Height)
                            maxHeight = component.Size.Height;
                    }
                    return new Size(width, maxHeight);
                }
            }
        }

        public override Size Render(Size size)
        {
            // With no usable space, it reports nothing drawn and stays in progress so that the
            // parent can retry on a fresh page.
            if (size.Height <= 0 || size.Width <= 0)
            {
                this.State = ComponentPrintState.PrintingInProgress;
                return Size.Empty;
            }

            if (Alignment == PrintStackAlignment.Vertical)
                return PrintVertical(size);
            else
                return PrintHorizontal(size);
        }

        private Size PrintHorizontal(Size size)
        {
            State = ComponentPrintState.Printed;
            return Size.Empty;
        }

        private Size PrintVertical(Size size)
        {
            // Height counts only what is drawn in this call, so it is measured against this page's
            // space; children finished on earlier pages add to the printed area but not here.
            int height = 0;
            foreach (var component in this.Components)
            {
                // If The component was printed - just use it's printed are.
                if (component.State == ComponentPrintState.Printed)
                    mPrintedArea.Height = mPrintedArea.Height + component.Size.Height;
                else
                {
                    // If got to the end of the page
                    if (height >= size.Height)
                    {
                        // printing is still in progress.
                        State = ComponentPrintState.PrintingInProgress;
                        return new Size((int)PrintContext.GraphicsProxy.Graphics.VisibleClipBounds.Width, height);
                    }

                    // You need to print the component
                    if (component.State == ComponentPrintState.NotPrinted || component.State == ComponentPrintState.PrintingInProgress)
                    {
                        // The child gets only the height still free, e.g. a page of 100 with 40
                        // used leaves 60.
                        var pArea = component.Render(new Size(size.Width, size.Height - height));
                        // Render returned empty while the component is not yet printed.
                        if (pArea == Size.Empty && (component.State == ComponentPrintState.PrintingInProgress || component.State == ComponentPrintState.NotPrinted))
                        {
                            State = ComponentPrintState.PrintingInProgress;
                            return pArea;
                        }

                        // Check that It's not the end of print, and it's done.
                        if (!(pArea == Size.Empty && component.State == ComponentPrintState.Printed))
                        {
                            height = height + pArea.Height;
                            mPrintedArea.Height = mPrintedArea.Height + pArea.Height;

                            // Render returned a value therefore there is more work to do.
                            if (component.State == ComponentPrintState.PrintingInProgress || component.State == ComponentPrintState.NotPrinted)
                            {
                                State = ComponentPrintState.PrintingInProgress;
                                return new Size(component.Size.Width, height);
                            }
                        }
                    }
                }
            }

            // This is reached only when the loop ends without pausing, after every child has been
            // passed over as Printed or rendered to completion.
            State = ComponentPrintState.Printed;
            return new Size((int)PrintContext.GraphicsProxy.Graphics.VisibleClipBounds.Width, height);
        }
    }
}
