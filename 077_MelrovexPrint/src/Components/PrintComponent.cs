/*
 * Drives the page-by-page state machine for leaf components that draw themselves in a single
 * OnPaint call. Render decides from State, the component's Size and the space left whether to
 * paint now, wait for the next page, or paint the remaining part shifted up by the height already
 * printed.
 */
using System.Drawing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public abstract class PrintComponent: AbstractPrintComponent
    {
        protected PrintComponent() {}
        protected PrintComponent(int width, int height) : base(width, height){}
        public override Size Render(Size size)
        {
            if(!PrintContext.IsInitialized)
                return Size.Empty;

            GraphicsProxy proxy = PrintContext.GraphicsProxy;
            
            if(State == ComponentPrintState.Printed)
                return Size.Empty;
            
            // A zero-sized component has nothing to draw and is marked done at once.
            if (Size.Width == 0 || Size.Height == 0)
            {
                State = ComponentPrintState.Printed;
                return Size.Empty;
            }

            // No room on this page: a component that has not started stays NotPrinted, so it is
            // retried on the next page.
            if(size.Height == 0 || size.Width == 0)
            {
                if(State != ComponentPrintState.PrintingInProgress)
                    State = ComponentPrintState.NotPrinted;
                return Size.Empty;
            }

            if(State == ComponentPrintState.NotPrinted)
        	{
            		if(Size.Height <= size.Height)
            		{
            			OnPaint(proxy);
            			{
                			State = ComponentPrintState.Printed;
                			return Size;
            			}
            		}
            		// Too tall for the page and not splittable: it is left for the next page, and
            		// Empty is returned so the caller sees that nothing was drawn.
            		if(!IsShared)
            		{
            			State = ComponentPrintState.NotPrinted;
            			return Size.Empty;
            		}
            		State = ComponentPrintState.PrintingInProgress;
            		// Example: a Size height of 300 on a page with 200 left records 200 as
            		// printed, paints everything and stays PrintingInProgress.
            		mPrintedArea = new Size(size.Width, size.Height);
            		OnPaint(proxy);
            		return Size;
            }
            // Continuing on a later page: in the example above, 300 - 200 = 100 rows remain, and
            // shifting the drawing up by 200 puts row 200 at the top of the new area.
            Size drawnedSize = new Size(Size.Width, Size.Height - PrintedArea.Height);
            if(drawnedSize.Height <= size.Height)
            {
            		proxy.AddTransformation(new Point(0, -PrintedArea.Height));
            		OnPaint(proxy);
            		proxy.RemoveLastTransformation();
            		State = ComponentPrintState.Printed;
            		return Size;
            }
            else
            {
            		proxy.AddTransformation(new Point(0, -PrintedArea.Height));
            		// Still more than fits: this page's height is added to the printed total, e.g.
            		// 200 + 200 = 400, and the component stays in progress.
            		mPrintedArea = new Size(0, size.Height + PrintedArea.Height);
            		OnPaint(proxy);
            		proxy.RemoveLastTransformation();
            		return Size;
            }
        }

        protected abstract void OnPaint(GraphicsProxy graphicsProxy);
    }
}
