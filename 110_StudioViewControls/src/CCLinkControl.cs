/*
 * A clickable, focusable link tile that paints a title, an optional description and an optional
 * icon, and raises SelectLink on a click or on Return or Space. Mouse movement and button state
 * set MouseOver and MouseActive, which invalidate the control. While it has focus, OnPaint draws a
 * semi-transparent push-button background in the hot or normal style, then lays out the text and
 * icon. The tooltip appears on hover, or through the parent's MouseMove once
 * EnableToolTipForDisabledControl has been called. Dispose detaches that handler and releases both
 * fonts.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.VisualStyles;
using System.Drawing.Imaging;

namespace Studio.View.Controls
{

	public class CCLinkControl : Control
	{
		public event EventHandler SelectLink;

		/// <summary>
		/// Hot and normal push-button renderers, created lazily by Renderer.
		/// </summary>
		VisualStyleRenderer mRendererA;
		VisualStyleRenderer mRendererN;
		ToolTip mToolTip;
		bool mDrawIcon = true;
		bool mDrawDescription = true;
		/// <summary>
		/// Records whether the parent-driven tooltip is showing, so OnParentMouseMove calls Show
		/// once on entering Bounds instead of on every move.
		/// </summary>
		bool mIsPasswordLinkControlToolTipDisplayed;

		#region "properties"
		[Bindable(true)]
		[Category("Appearance")]
		public string Title { get; set; }
		[Bindable(true)]
		[Category("Appearance")]
		public string Description { get; set; }
		[Bindable(true)]
		[Category("Appearance")]
		public Image Icon { get; set; }
		System.Drawing.Font mFontTitle;
		[Category("Style")]
		public System.Drawing.Font TitleFont
		{
			get { return mFontTitle; }
			set
			{
				// The setter disposes the previous font, so the control owns any font assigned
				// here, and Dispose releases the current one by assigning null.
				if (mFontTitle != null)
					mFontTitle.Dispose();
				mFontTitle = value;
			}
		}

		System.Drawing.Font mFontDescription;
		[Category("Style")]
		public System.Drawing.Font DescriptionFont
		{
			get { return mFontDescription; }
			set
			{
				if (mFontDescription != null)
					mFontDescription.Dispose();

				mFontDescription = value;
			}
		}
		bool mMouseOver;
		bool MouseOver
		{
			get { return mMouseOver; }
			set
			{
				if (mMouseOver != value)
				{
					mMouseOver = value;
					Invalidate();
				}
			}
		}
		bool mMouseClick;
		bool MouseActive
		{
			// True only while a button is held and the pointer is still over the control, so
			// dragging out after mouse down draws the normal state again.
			get { return mMouseClick && MouseOver; }
			set
			{
				if (mMouseClick != value)
				{
					mMouseClick = value;
					Invalidate();
				}
			}
		}

		bool DrawIcon
		{
			get
			{
				// A null Icon, like an empty Description below, is never drawn whatever the flag
				// says.
				return Icon != null && mDrawIcon;
			}
			set
			{
				mDrawIcon = value;
			}
		}

		bool DrawDescription
		{
			get
			{
				return !string.IsNullOrEmpty(Description) && mDrawDescription;
			}
			set
			{
				mDrawDescription = value;
			}
		}
		string mToolTipText;
		public string ToolTip
		{
			get
			{
				return mToolTipText;
			}
			set
			{
				mToolTipText = value;
			}
		}
		#endregion

		#region "construct; dispose"
		public CCLinkControl()
		{
			InitializeComponent();
			Initialize();
          
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				TitleFont = null;
				DescriptionFont = null;
				// Detaches the parent MouseMove handler; this does nothing when Parent is null.
				RemoveToolTipFromDisabledControl();
			}
			base.Dispose(disposing);
		}
		#endregion

		void InitializeComponent()
		{
			SuspendLayout();
			Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)238);
			Name = "LinkControl";
			Padding = new Padding(3);
			Size = new System.Drawing.Size(249, 78);
			ResumeLayout(false);
		}

 		void Initialize()
		{
			Title = "Title";
			TitleFont = new System.Drawing.Font("Verdana", 14f);
			Description = "Description";
			DescriptionFont = new Font("Tahoma", 8f);
			// UserPaint with AllPaintingInWmPaint and OptimizedDoubleBuffer routes all drawing
			// through a buffered OnPaint; SupportsTransparentBackColor allows the Transparent
			// BackColor set next.
			SetStyle(
                 ControlStyles.UserPaint
                 | ControlStyles.FixedHeight
                 | ControlStyles.SupportsTransparentBackColor
                 | ControlStyles.AllPaintingInWmPaint
                 | ControlStyles.OptimizedDoubleBuffer,
                 true);
			BackColor = System.Drawing.Color.Transparent;
			TabStop = true;
			mToolTip = new ToolTip();
			mToolTip.AutoPopDelay = 5000;
			mToolTip.InitialDelay = 1000;
			mToolTip.ReshowDelay = 500;
			mToolTip.ShowAlways = true;

			mIsPasswordLinkControlToolTipDisplayed = false;
		}

		public Color TitleColor
		{
			get
			{
				if (!Enabled)
					return System.Drawing.Color.Gray;
				else
					return System.Drawing.Color.FromArgb(43, 98, 151);
			}
		}
		public static System.Drawing.Color DescriptionColor
		{
			get
			{
				return System.Drawing.Color.FromArgb(129, 129, 121);
			}
		}
		protected VisualStyleRenderer Renderer
		{
			get
			{
				// Returns null when visual styles are unsupported or the element is undefined, and
				// OnPaint then falls back to ControlPaint.DrawButton.
				if (VisualStyleRenderer.IsSupported)
				{
					if (mRendererA == null)
					{
						if (VisualStyleRenderer.IsElementDefined(VisualStyleElement.Button.PushButton.Hot))
							mRendererA = new VisualStyleRenderer(VisualStyleElement.Button.PushButton.Hot);
					}
					if (mRendererN == null)
					{
						if (VisualStyleRenderer.IsElementDefined(VisualStyleElement.Button.PushButton.Normal))
							mRendererN = new VisualStyleRenderer(VisualStyleElement.Button.PushButton.Normal);
					}
					if (!MouseActive)
						return mRendererN;
					else
						return mRendererA;
				}
				return null;
			}
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			if (Focused)
			{
				// Set the Matrix.
				ColorMatrix focusedColor = new ColorMatrix();
				// Matrix33 scales alpha, so the button background is drawn at 77% opacity.
				focusedColor.Matrix33 = 0.77f;
				// The background is rendered off-screen one pixel smaller than the client area
				// (248x77 for a 249x78 control) and then blended onto the screen through the
				// colour matrix.
				using (Bitmap sourceBitmap = new Bitmap(ClientSize.Width - 1, ClientSize.Height - 1))
				{
					Rectangle rect = new Rectangle(0, 0, ClientSize.Width - 1, ClientSize.Height - 1);
					using (Graphics bitmapGraphics = Graphics.FromImage(sourceBitmap))
					{
						if (Renderer == null)
							ControlPaint.DrawButton(bitmapGraphics, rect, ButtonState.Flat);
						else
							Renderer.DrawBackground(bitmapGraphics, rect);

					}
					using (ImageAttributes imageAttributes = new ImageAttributes())
					{
						imageAttributes.SetColorMatrix(focusedColor);
						e.Graphics.DrawImage(sourceBitmap, rect,
							  0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, imageAttributes);
					}
				}
			}

			Size measurediconS = TextRenderer.MeasureText(e.Graphics, Title, TitleFont);
			Size measuredDescriptionS = TextRenderer.MeasureText(e.Graphics, Description, DescriptionFont);

			int titleX = Padding.Left;
			// Title and description are centred as one block: with a client height of 78, a title
			// 23 high and a description 13 high, titleY is (78-23-13)/2 = 21.
			int titleY = (ClientSize.Height - measurediconS.Height - measuredDescriptionS.Height) / 2;

			if (DrawIcon)
				titleX += Icon.Width; //so we can leave room for the icon

			Rectangle titleR = new Rectangle(titleX, titleY, measurediconS.Width, measurediconS.Height);
			// Clipping to the client area lets WordEllipsis shorten long text instead of drawing
			// past the edge.
			titleR.Intersect(ClientRectangle);
			TextRenderer.DrawText(e.Graphics, Title, TitleFont, titleR, TitleColor, TextFormatFlags.VerticalCenter | TextFormatFlags.WordEllipsis);

			if (DrawDescription)
			{
				// The description starts directly under the title, at the same x offset as the
				// title.
				Rectangle descR = new Rectangle(titleX, titleY + measurediconS.Height, measuredDescriptionS.Width, measuredDescriptionS.Height);
				descR.Intersect(ClientRectangle);
				TextRenderer.DrawText(e.Graphics, Description, DescriptionFont, descR, DescriptionColor, TextFormatFlags.WordEllipsis);
			}

			if (DrawIcon)
			{
				// The icon's bottom is aligned with the title's bottom: with titleY 21, a title
				// height of 23 and a 32-pixel icon, it is drawn at y = 12, unscaled.
				Rectangle iconR = new Rectangle(Padding.Left, titleY + measurediconS.Height - Icon.Height, Icon.Width, Icon.Height);
				e.Graphics.DrawImage(Icon, iconR, 0, 0, Icon.Width, Icon.Height, GraphicsUnit.Pixel);
			}
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			MouseOver = true;
			// Hovering also takes focus, which makes OnGotFocus repaint with the focused
			// background.
			Focus();
			if (!string.IsNullOrEmpty(mToolTipText))
				mToolTip.Show(mToolTipText, this);
			base.OnMouseMove(e);
		}
		protected override void OnMouseLeave(EventArgs e)
		{
			MouseOver = false;
			base.OnMouseLeave(e);
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			Focus();
			MouseActive = true;
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			Focus();
			MouseActive = false;
		}
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			Invalidate();
		}
		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			Invalidate();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);

			Keys key = e.KeyCode;

			switch (key)
			{
				// Return and Space select the link the same way a click does; TabStop makes the
				// control reachable by keyboard.
				case Keys.Return:
				case Keys.Space:
					{
						SelectLinkLocal();
						break;
					}
				default:
					break;
			}
		}
		protected override void OnMouseClick(MouseEventArgs e)
		{
			base.OnMouseClick(e);
			SelectLinkLocal();
		}
		void SelectLinkLocal()
		{
			// The control takes focus before subscribers are notified.
			Select();
			if (SelectLink != null)
				SelectLink(this, EventArgs.Empty);
		}
		public void EnableToolTipForDisabledControl()
		{
			// Must be called once the control has a parent; before that it returns without
			// subscribing.
			if (Parent == null)
				return;

			Parent.MouseMove += OnParentMouseMove;
		}

		public void RemoveToolTipFromDisabledControl()
		{
			if (Parent == null)
				return;

			Parent.MouseMove -= OnParentMouseMove;
		}
		
		void OnParentMouseMove(object sender, MouseEventArgs e)
		{
        
			// Bounds is in parent coordinates, the same space as e.Location from the parent's
			// MouseMove, so the test compares like with like.
			if (Bounds.Contains(e.Location))
			{
				if (!mIsPasswordLinkControlToolTipDisplayed)
				{
					mToolTip.Show(mToolTipText, Parent, e.Location);
					mIsPasswordLinkControlToolTipDisplayed = true;
				}
			}
			else
			{
				// Leaving the bounds hides the tooltip and clears the flag so the next entry shows
				// it again.
				mToolTip.Hide(Parent);
				mIsPasswordLinkControlToolTipDisplayed = false;
			}
		}
	}
}
