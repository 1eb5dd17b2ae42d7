/*
 * Lays out child components at their Location offsets and lets handlers of its Print event draw
 * extra content, advancing over pages together with its children. Render passes the whole
 * available size to every unfinished child. The panel is marked PrintingInProgress while any child
 * is unfinished and Printed once all are. With StretchWidth the returned bound spans the full
 * available area; otherwise it keeps the panel's own width, clipped to the page height.
 */
using System;
using System.Drawing;
using Melrovex.Print.Document;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PrintablePanel: AbstractPrintComponent
    {
        private bool mStretchWidth = true;
        public bool StretchWidth { get {return mStretchWidth;} set{mStretchWidth = value;} }

        #region Events
        /// <summary>
        /// Возникает в момент печати содержимого подвала
        /// </summary>
        public event EventHandler<PanelPrintEventArgs> Print;
        #endregion Events

        #region Constructors

        public PrintablePanel(Size size): base(size)
        {
            
        }
        
        public PrintablePanel(int width, int height) : base(width, height)
        {
            IsShared = true;
        }
        
        public PrintablePanel(): this(100, 100)
        {
            
        }
        #endregion Constructors

        #region Methods
        public override Size Render(Size size)
        {
            bool isPrinted = true;
            
            // No space on this page: the panel resets to NotPrinted so it is tried again on the
            // next page.
            if(size.Width == 0 || size.Height == 0)
            {
                State = ComponentPrintState.NotPrinted;
                return Size.Empty;
            }
            
            // Nothing to draw, or the printed height already covers the whole panel.
            if(Size.Height == 0 || Size.Width == 0 || PrintedArea.Height >= Size.Height)
            {
                State = ComponentPrintState.Printed;
                return Size.Empty;
            }
            GraphicsProxy proxy = PrintContext.GraphicsProxy;
            Size bound;
            
            if(mStretchWidth)
            {
                bound = size;
            }
            else
            {
                // Example: a 150 by 300 panel on a page with 200 left returns 150 by 200.
                if(size.Height < Size.Height)
                {
                    bound = new Size(Size.Width, size.Height);
                }
                else
                {
                    bound = Size;
                }
            }
            foreach(IPrintComponent comp in Components)
            {
                // A child that has not started is placed at its Location; children that are
                // already finished are skipped.
                if(comp.State == ComponentPrintState.NotPrinted)
                {
                    proxy.AddTransformation(new Point(comp.Location.X, comp.Location.Y));
                    comp.Render(size);
                    if(comp.State == ComponentPrintState.NotPrinted
                       || comp.State == ComponentPrintState.PrintingInProgress)
                    {
                        State = ComponentPrintState.PrintingInProgress;
                        isPrinted = false;
                    }
                    proxy.RemoveLastTransformation();
                }
                else if(comp.State == ComponentPrintState.PrintingInProgress)
                {
                    // A child continued from an earlier page is moved down by the height it
                    // already printed, which cancels the upward shift PrintComponent.Render
                    // applies; Location is not added here.
                    proxy.AddTransformation(new Point(0, comp.PrintedArea.Height));
                    comp.Render(size);

                    if(comp.State == ComponentPrintState.NotPrinted
                       || comp.State == ComponentPrintState.PrintingInProgress)
                    {
                        isPrinted = false;
                    }
                    proxy.RemoveLastTransformation();
                }
            }

            
            
            if(Print != null)
            {
                proxy.AddTransformation(new Point(0, PrintedArea.Height));
                // When stretching, handlers get a bound of the available width and the panel's
                // full height; otherwise they get the panel's own size. The origin is moved down
                // by the panel's PrintedArea height.
                Print(this, new PanelPrintEventArgs(proxy, mStretchWidth ? new Size(size.Width, Size.Height) : Size));
                proxy.RemoveLastTransformation();
            }
            if(isPrinted)
            {
                State = ComponentPrintState.Printed;
            }
            // The bound is returned whether or not every child finished on this page.
            return bound;
        }
        #endregion Methods
    }
}
