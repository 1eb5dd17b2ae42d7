/*
 * Draws an animated background in which a horizontal gradient band fades from white to light gray
 * at the right edge and slowly widens and narrows. A 20 ms timer, started and stopped through
 * Start and Stop, calls PrepareImage to step the band width. PrepareImage then rebuilds an
 * off-screen BufferedGraphics, and OnPaintBackground copies that buffer to the screen. A resize
 * rebuilds the buffer as well. Creating, painting and disposing the buffer all happen under one
 * lock.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Panel.Startup.Panels.VS2010
{
	public class GradientPanel : System.Windows.Forms.Panel
	{
		/// <summary>
		/// Guards mBuffer, which PrepareImage replaces, OnPaintBackground reads and DestroyBuffer
		/// disposes.
		/// </summary>
		private object BufferLock = new object();
		private System.ComponentModel.IContainer components;

		#region Overrides

		protected override void OnSizeChanged( EventArgs e )
		{
			try
			{
				// The buffer is tied to the client size, so it is rebuilt at once; the finally
				// block still repaints and raises the event if this throws.
				PrepareImage();
			}
			finally
			{
				this.Invalidate();
					
				base.OnSizeChanged( e );
			}
		} // OnSizeChanged

		protected override void OnPaintBackground( PaintEventArgs e )
		{   // user - paint don't call base
			// With no drawable area there is no buffer to copy, so the default background is
			// painted.
			if (this.ClientRectangle.IsEmpty || this.ClientRectangle.Height == 0 || this.ClientRectangle.Width == 0)
			{
				base.OnPaintBackground( e );
				return;
			}

			lock (BufferLock)
			{
				if ( mBuffer == null )
				{    // don't call base.OnPaintBackground(e);
                    // Shown until the first PrepareImage has produced a buffer.
                    e.Graphics.FillRectangle( System.Drawing.Brushes.YellowGreen, this.ClientRectangle );
					return;
				}

				mBuffer.Render( e.Graphics );
			}
		} // OnPaintBackground

		protected override void Dispose( bool disposing )
		{
			try
			{
				if (disposing)
				{
					if ( components != null )
					{	
						// Disposing the container also disposes the animation timer, which was
						// created inside it.
						components.Dispose();
						components = null;
					}

					DestroyBuffer();
				}
			}
			finally
			{
				base.Dispose( disposing );
			}
		} // Dispose

		#endregion

		#region InitializeComponent

		/// <summary>
		/// UserPaint with AllPaintingInWmPaint routes the background through OnPaintBackground
		/// during WM_PAINT, and OptimizedDoubleBuffer avoids flicker on each 20 ms repaint.
		/// </summary>
		private void InitializeComponent()
		{
			this.SetStyle( ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true );

			this.components = new System.ComponentModel.Container();

			this.mAnimiationTmer = new System.Windows.Forms.Timer( this.components );

			this.SuspendLayout();

			// mAnimiationTmer
			this.mAnimiationTmer.Interval = 20;
            this.mAnimiationTmer.Tick += new EventHandler( this.OnTick );

			this.ResumeLayout( false );

		} // InitializeComponent

		#endregion

		#region Constructor

		public GradientPanel()
		{
			InitializeComponent();
		} // GradientPanel

		#endregion

		#region Public Method

			// method Start
			public void Start()
			{
				if ( mAnimiationTmer != null )
				{
					mAnimiationTmer.Start();
				}
			} // Start

			// method Stop
			public void Stop()
			{
				if ( mAnimiationTmer != null )
				{
					mAnimiationTmer.Stop();
				}
			} // Stop

		#endregion

		#region Private Member

        private void OnTick( object sender, EventArgs e )
        {
            try
            {
                // Exceptions are swallowed so that a failed frame does not stop the timer.
                PrepareImage();
                this.Invalidate( false );
            }
            catch ( Exception )
            {
            }
        } // OnTick


		private void PrepareImage()
		{
			// Animation
			if ( mGradCurWidth >= mGradWidth * 1.5)
			{
				mDirection = -1;
			}
			if ( mGradCurWidth <= mGradWidth * 0.5 )
			{
				mDirection = 1;
			}

			mGradCurWidth += mDirection;

			// The band is anchored to the right edge: at a client width of 800 and a band width of
			// 200, it spans x 600 to 800.
			mPosition = this.ClientSize.Width - mGradCurWidth;

			// The buffer is disposed on every call and reallocated, sized to the current client
			// area, whenever that area has a height.
			DestroyBuffer();

			if ( this.ClientSize.Height == 0 )
			{
				return;
			}

			// new buffer Graphics
			using ( Graphics graphics = this.CreateGraphics() )
			{					
				BufferedGraphicsContext bufferedGraphicsContext = BufferedGraphicsManager.Current;

				lock (BufferLock)
				{
					mBuffer = bufferedGraphicsContext.Allocate( graphics, this.ClientRectangle );

					mBuffer.Graphics.Clear( mBackColor );

					Rectangle gradientBounds = new Rectangle( mPosition, 0, mGradCurWidth, this.ClientSize.Height );
					// The clip starts one pixel to the right of the gradient, so the gradient's
					// first column is not drawn.
					Rectangle clipBounds	 = new Rectangle( mPosition + 1, 0, mGradCurWidth, this.ClientSize.Height );

					// An angle of 0 runs the gradient left to right, from the background colour
					// into mGradColor.
					using ( System.Drawing.Drawing2D.LinearGradientBrush brush = new System.Drawing.Drawing2D.LinearGradientBrush( gradientBounds, mBackColor, mGradColor, 0f ) )
					{
						mBuffer.Graphics.SetClip( clipBounds );
						mBuffer.Graphics.FillRectangle( brush, gradientBounds );
						mBuffer.Graphics.ResetClip();						
					} // using brush
				} // lock
			} // using graphics
		} // PrepareImage

		private void DestroyBuffer()
		{
			lock ( BufferLock )
			{
				if ( mBuffer != null )
				{
					mBuffer.Dispose();
					mBuffer = null;
				}
			}
		} // DestroyBuffer
		private System.Drawing.BufferedGraphics mBuffer;
	
		/// <summary>
		/// Left x of the band, recalculated on each PrepareImage.
		/// </summary>
		private int mPosition;

		#endregion
	
		#region Private Property

		private System.Drawing.Color mBackColor = System.Drawing.Color.White;
		private System.Drawing.Color mBackSupColor = System.Drawing.Color.WhiteSmoke;
		private System.Drawing.Color mGradColor = System.Drawing.Color.LightGray;

		/// <summary>
		/// Base band width; the animation limits are derived from it.
		/// </summary>
		private int mGradWidth = 300;
		private int mGradCurWidth = 200;
		private int mDirection = 1;

        private System.Windows.Forms.Timer mAnimiationTmer;

	    #endregion
	}
}
