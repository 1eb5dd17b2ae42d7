/*
 * Wraps a Graphics and keeps stacks of translations and clip regions, so nested components can
 * shift the origin or clip, draw in local coordinates and then undo exactly their own change.
 * Every AddTransformation must be paired with a RemoveLastTransformation, in reverse order.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Melrovex.Print.Utills
{
    public class GraphicsProxy: IDisposable
    {
        #region Properties
        private Graphics mGraphics;
        public Graphics Graphics { get { return mGraphics;} }
        #endregion Properties

        #region Fields
        private Stack<Point> transformationStack = new Stack<Point>();
        private Stack<Region> regionStack = new Stack<Region>();

        #endregion Fields

        #region Constructors

        public GraphicsProxy(Graphics graphics)
        {
            mGraphics = graphics;
        }
        
        #endregion Constructors

        #region Methods
        public void AddTransformation(Point point)
        {
            // Translations add up: Add(10, 5) then Add(3, 0) puts the origin at (13, 5), and
            // removing the last returns it to (10, 5).
            mGraphics.TranslateTransform(point.X, point.Y);
            transformationStack.Push(point);
        }
        
        public void RemoveLastTransformation()
        {
            // Removing with an empty stack does nothing, so an unmatched call leaves the transform
            // as it is.
            if (transformationStack.Count <= 0) return;
            Point point = transformationStack.Pop();
            mGraphics.TranslateTransform(-point.X, -point.Y);
        }
        
        public void ClearTransformation()
        {
            transformationStack.Clear();
            mGraphics.ResetTransform();
        }
        
        public void SetClip(Rectangle rectangle)
        {
            Region region = new Region(rectangle);
            regionStack.Push(region);
            mGraphics.Clip = region;
        }
        
        public void RemoveLastClip()
        {
            // Must follow a SetClip, because Pop on an empty stack throws; the previous region is
            // restored, or clipping is cleared when none remains.
            if (regionStack.Pop() == null) return;
            if (regionStack.Count > 0)
                mGraphics.Clip = regionStack.Peek();
            else
                mGraphics.ResetClip();
        }
        
        public void ResetClip()
        {
            regionStack.Clear();
            mGraphics.ResetClip();
        }
        
        public void DrawPixelImage(Image image, RectangleF rectangle)
        {
            // Source and destination are the same rectangle, so the matching pixel area of the
            // image is copied to the same place.
            mGraphics.DrawImage(image, rectangle, rectangle, GraphicsUnit.Pixel);
        }
        
        #endregion Methods

        #region IDispose
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Disposes the wrapped Graphics, so call this only for a proxy that owns it.
            if(disposing && mGraphics != null)
            {
                mGraphics.Dispose();
                mGraphics = null;
            }
        }
        #endregion IDispose
    }
}
