/*
 * Carries the page's drawing proxy and the area a panel hands to its Print handlers, so handlers
 * draw through the translations the panel set up.
 */
using System;
using System.Drawing;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public class PanelPrintEventArgs: EventArgs
    {
        private GraphicsProxy mGraphicsProxy;
        public GraphicsProxy GraphicsProxy { get {return mGraphicsProxy;} }
        
        private Size mBound;
        public Size Bound { get {return mBound;} }
        
        public PanelPrintEventArgs(GraphicsProxy proxy, Size bound)
        {
            mGraphicsProxy = proxy;
            mBound = bound;
        }
    }
}
