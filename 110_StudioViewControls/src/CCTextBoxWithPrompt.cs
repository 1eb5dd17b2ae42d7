using System;
using Melrovex.Controls;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Controls
{
	/// <summary>
	/// Text box that overlays a child Label as a hint while Text is empty; the label is hidden once
	/// the box holds text.
	/// </summary>
	public class CCTextBoxWithPrompt : ExtTextBox
	{
		private string mPromptText;
		private Label mPromptLabel;
		private Font mPromptTextFont;
		private Color mPromptTextColor;

		private IContainer components;

		public string PromptText
		{
			get
			{
				return mPromptText;
			}
			set
			{
				if (mPromptText != value)
				{
					mPromptText = value;
					UpdatePromptLabel();
				}
			}
		}

		[Category("Apperance")]
		[Description("Prompt text font")]
		public Font PromptTextFont
		{
			get
			{
				return mPromptTextFont;
			}
			set
			{
				// The previous font is disposed before being replaced, so a Font passed in here is
				// owned by this control from then on.
				if (mPromptTextFont == value)
				{
					return;
				}

				if (mPromptTextFont != null)
				{
					if (value == null)
					{
						mPromptLabel.ResetFont();
					}
					mPromptTextFont.Dispose();
				}

				mPromptTextFont = value;

				UpdatePromptLabel();
			}
		}

		[Category("Apperance")]
		[Description("Prompt text color")]
		public Color PromptTextColor
		{
			get { return mPromptTextColor; }
			set
			{
				mPromptTextColor = value;
				UpdatePromptLabel();
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="CCTextBoxWithPrompt"/> class.
		/// </summary>
		public CCTextBoxWithPrompt()
		{
			InitializeComponent();

			mPromptLabel = new Label();
			Controls.Add(mPromptLabel);
			mPromptLabel.AutoSize = true;
			mPromptLabel.Left = 3;
			mPromptLabel.Top = 1;
			mPromptLabel.Visible = false;
			mPromptLabel.BackColor = Color.Transparent;

			// Clicking or tabbing onto the hint label hands focus straight back to the text box,
			// so the hint never keeps focus.
			mPromptLabel.GotFocus += PromptLabelGotFocus;
			mPromptLabel.MouseDown += PromptLabelMouseDown;

			// The hint starts visible; OnCreateControl re-evaluates it once any initial Text is
			// known.
			SwitchToEditMode( false );
		}

		private void UpdatePromptLabel()
		{
			mPromptLabel.Text = mPromptText;
			// A null font leaves the label on whatever font it already has.
			if (mPromptTextFont != null)
			{
				mPromptLabel.Font = mPromptTextFont;
			}

			mPromptLabel.ForeColor = mPromptTextColor;
		}

		private void PromptLabelMouseDown(object sender, MouseEventArgs e)
		{
			Focus();
		}

		private void PromptLabelGotFocus(object sender, EventArgs e)
		{
			Focus();
		}

		/// <summary>
		/// Passing true hides the hint and false shows it.
		/// </summary>
		protected void SwitchToEditMode( bool bEditMode )
		{
			mPromptLabel.Visible = !bEditMode;
		}

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus(e);
			// Text being null or empty means the hint shows again.
			SwitchToEditMode( !string.IsNullOrEmpty( Text ) );
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			SwitchToEditMode( !string.IsNullOrEmpty( Text ) );
		}
		
		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			SwitchToEditMode( !string.IsNullOrEmpty( Text ) );
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
