/*
 * Base for every printable element: each instance carries a print state, a size, a location, a
 * parent and a collection of child components. Subclasses implement Render, which is called once
 * per page with the space left on that page. Render moves State from NotPrinted through
 * PrintingInProgress to Printed, and PrintedArea records how much height earlier pages already
 * used. ResetState must run before a new print pass so that all states and printed areas start
 * again from zero.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Print.Utills;

namespace Melrovex.Print.Components
{
    public abstract class AbstractPrintComponent: IPrintComponent, IDisposable
    {
        #region State
        
        private ComponentPrintState mState;
        public ComponentPrintState State { get { return mState; } protected set { mState = value; } }
        
        #endregion State

        #region Components
        
        private  readonly PrintComponentCollection mComponents;
        public PrintComponentCollection Components { get { return mComponents; } }
        #endregion Components

        #region Parent
        
        private IPrintComponent mParent;
        public IPrintComponent Parent {get {return mParent;} set { mParent = value;}}
        
        #endregion Parent
        
        #region Location
        
        private Point mLocation = new Point(0, 0);
        public Point Location { get {return mLocation;} set {mLocation = value;} }
        
        #endregion Location

        #region Area
        /// <summary>
        /// Height already printed on earlier pages; subclasses write it directly while they split a
        /// component across pages.
        /// </summary>
        protected Size mPrintedArea;
        public Size PrintedArea { get{ return mPrintedArea;} }
        
        private Size mSize = new Size(0, 0);
        public virtual Size Size { get { return mSize; } protected set{ mSize = value; } }
        #endregion Area

        #region Share
        
        /// <summary>
        /// When true, a component taller than the remaining page may be split across pages; when
        /// false, it moves whole to a later page. Defaults to true.
        /// </summary>
        private bool mIsShared = true;
        public bool IsShared { get {return mIsShared;} protected set {mIsShared = value;} }
        #endregion Share
        #region Constructors

        protected AbstractPrintComponent() : this(0,0) {}
        protected AbstractPrintComponent(int width, int height) : this(new Size(width, height)){}
        
        protected AbstractPrintComponent(Size size)
        {
            mComponents = new PrintComponentCollection(this);
            mSize = size;
        }
        #endregion Constructors

        #region Methods

        public abstract Size Render(Size size);
        
        /// <summary>
        /// Сбросить состояние
        /// </summary>
        public virtual void ResetState()
        {
            // Clears this component and, through each child's ResetState, the whole subtree, so a
            // second print pass starts again from the first row.
            mState = ComponentPrintState.NotPrinted;
            mPrintedArea = new Size(0,0);
            foreach(IPrintComponent comp in Components)
            {
                comp.ResetState();
            }
        }
        
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        
        protected virtual void Dispose(bool disposing)
        {
        }
        
        protected static Size MeasureText(string text, Font font)
        {
            // Measuring needs the page's Graphics, so text sizes can only be read while a page is
            // being printed; otherwise a plain Exception is thrown.
            if(!PrintContext.IsInitialized) throw new Exception();
            return PrintContext.GraphicsProxy.Graphics.MeasureString(text, font).ToSize();
        }
        #endregion Methods
    }
}
