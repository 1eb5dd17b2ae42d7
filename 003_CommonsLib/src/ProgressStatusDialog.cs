/*
 * Shows a small modal window with a spinning progress circle and a status text while a
 * cAsyncCommand runs, and closes it when the command reports that it has finished. Create builds
 * the dialog on the main form's UI thread. Start hooks the command's events and then shows the
 * dialog modally, so the caller blocks until the dialog closes. OnShown starts the command once
 * the window is up, and a timer fades the window in. Command callbacks and the abort-button
 * property go through Invoke before they touch controls, because they may be called from other
 * threads.
 */
using gProgressCircle;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace CommonsLib
{
  /// <summary>Form showing a progress circle and a text.</summary>
  /// <remarks>The command is executed asynchronously when the form is shown.
  /// The form closes itself when the command has finished.
  /// </remarks>
  public class ProgressStatusDialog : Form
  {
    private Form owner = null;
    private cAsyncCommand command = null;

#pragma warning disable S1450 // Private fields only used as local variables in methods should become local variables
    #region Components inserted by the designer
    private IContainer components;
    #endregion Components inserted by the designer

#pragma warning restore S1450 // Private fields only used as local variables in methods should become local variables

    // abort event for subscribers
    public delegate void AbortEventHandler();
    public event AbortEventHandler Abort = null;

    #region Constructors

    /// <summary>
    /// Initialisiert eine neue Instanz der <see cref="ProgressStatusDialog" /> Klasse.
    /// </summary>
    /// <param name="owner">The owner form.</param>
    /// <param name="message">The message.</param>
    /// <param name="command">The command.</param>
    private ProgressStatusDialog(Form owner, string message, cAsyncCommand command)
      : base()
    {
      InitializeComponent();
      this.owner = owner;
      this.command = command;
      this.lblStatus.Text = message;

      // Paints a vertical gradient the size of the form into a bitmap once and uses it as the
      // background. The form's size is read after InitializeComponent, so it already reflects the
      // designer's ClientSize.
      Bitmap bmp = new Bitmap(this.Size.Width, this.Size.Height, PixelFormat.Format32bppArgb);
      Graphics g = Graphics.FromImage(bmp);
      RectangleF rFill = new RectangleF(0, 0, this.Size.Width, this.Size.Height);
      LinearGradientBrush br = new LinearGradientBrush(rFill, ProfessionalColors.RaftingContainerGradientEnd,
        Color.White, LinearGradientMode.Vertical);
      g.FillRectangle(br, rFill);
      BackgroundImage = bmp;
      g.Dispose();

      // Replaces the designer's circle settings with a thin ring (radii 11 and 12, 48 spokes) and
      // starts the animation.
      this.gpcStatus.Style = gProgressCircle.gProgressCircle.StylePresets.CIRCULAR_2;
      this.gpcStatus.InnerCircleRadius = 11;
      this.gpcStatus.OuterCircleRadius = 12;
      this.gpcStatus.SpokeThickness = 2;
      this.gpcStatus.Spokes = 48;
      this.gpcStatus.Active = true;
      // Opacity 0 overrides the designer's 0.85 so the window starts invisible. ShowTimer_Tick
      // then raises it to 1.0, not back to 0.85.
      this.Opacity = 0;

      // Shown is raised by base.OnShown in the override below, after ExecuteAsync has been called,
      // and it starts the fade-in timer.
      this.Shown += new EventHandler(ProgressStatusDialog_Shown);
      this.FormClosing += new FormClosingEventHandler(ProgressStatusDialog_FormClosing);

    }

    private delegate ProgressStatusDialog CreateDelegate(string message, cAsyncCommand command);
    public static ProgressStatusDialog Create(string message, cAsyncCommand command)
    {
      // When a main form exists and the caller is on another thread, Create calls itself again on
      // the main form's thread, so the dialog's controls belong to the UI thread. If MainForm is
      // null, the dialog has no owner and is built on the calling thread.
      Form MyParent = WindowManager.MainForm;
      if (MyParent != null)
      {
        if (MyParent.InvokeRequired)
        {
          CreateDelegate createDelegate = new CreateDelegate(Create);
          return (ProgressStatusDialog)MyParent.Invoke(createDelegate, new object[] { message, command});
        }
      }

      return new ProgressStatusDialog(MyParent, message, command);
    }

    public delegate void StartDelegate();
    public void Start()
    {
      // Start re-enters itself on the owner's thread. owner.Invoke returns only when the modal
      // dialog has closed.
      if ((this.owner != null) && (this.owner.InvokeRequired))
      {
        StartDelegate SD= new StartDelegate(this.Start);
        owner.Invoke(SD);
        return;
      }
      // These handlers must be attached before ShowDialog. ShowDialog blocks, and OnShown starts
      // the command during it, so handlers attached afterwards would miss the command's events.
      this.command.OnCommandFinished += new cAsyncCommand.CommandFinishedHandler(this.Command_OnCommandFinished);
      this.command.OnCommandStatusChanged += new cAsyncCommand.CommandStatusChangedHandler(this.Command_OnCommandStatusChanged);

      if (this.owner == null)
      {
        this.ShowDialog();
      }
      else
      {
        this.ShowDialog(this.owner);
      }
    }


    private delegate void OnCommandFinished(bool result);
    private void Command_OnCommandFinished(bool result)
    {
      // The command may report completion from a worker thread, so the call is marshalled to the
      // dialog's thread first.
      if (this.InvokeRequired)
      {
        OnCommandFinished d = new OnCommandFinished(this.Command_OnCommandFinished);
        this.Invoke(d, new object[] { result });
        return;
      }

      // Removing a handler with a new delegate instance works because delegate removal matches on
      // target and method. Close then ends the modal loop, and ShowDialog in Start returns.
      this.command.OnCommandFinished -= new cAsyncCommand.CommandFinishedHandler(this.Command_OnCommandFinished);
      this.command.OnCommandStatusChanged -= new cAsyncCommand.CommandStatusChangedHandler(this.Command_OnCommandStatusChanged);

      this.Close();
    }

    private delegate void OnCommandStatusChanged(string status);
    private void Command_OnCommandStatusChanged(string status)
    {
      if (this.InvokeRequired)
      {
        OnCommandStatusChanged d = new OnCommandStatusChanged(this.Command_OnCommandStatusChanged);
        this.Invoke(d, new object[] { status });
        return;
      }

      // Refresh repaints the label at once, instead of waiting for the next paint message.
      lblStatus.Text = status;
      lblStatus.Refresh();
    }

    protected override void OnShown(EventArgs e)
    {

      // In the designer no command is run. The finally block makes sure base.OnShown still raises
      // Shown, and so starts the fade, even if ExecuteAsync throws.
      if (this.DesignMode)
      {
        base.OnShown(e);
        return;
      }
      try
      {
        this.command.ExecuteAsync();
      }
      finally
      {
        base.OnShown(e);
      }
    }

    /// <summary>
    /// Shows or hides the abort button, which the designer makes hidden by default. Both accessors
    /// are safe to call from any thread.
    /// </summary>
    public bool ShowAbort
    {
      get { return GetAbort(); }
      set { SetAbort(value);  }
    }
    #endregion properties

    #region EventProcessing

    private void AbortButton_Click(object sender, EventArgs e)
    {
      // Only shows the "...Aborting..." text. The dialog stays open until the command reports that
      // it has finished.
      lblAbort.Visible = true;
      // tell subcribers to abort process
      if (Abort != null)
      {
        Abort();
      }
    }



    /// <summary>
    /// Überschreibt das Form-Ereignis.
    /// </summary>
    /// <param name="sender">Absender.</param>
    /// <param name="e">Parameter.</param>
    private void ProgressStatusDialog_FormClosing(object sender, FormClosingEventArgs e)
    {
      // Hides the window at once while it closes.
      this.Opacity = 0;
    }

    private void ProgressStatusDialog_Shown(object sender, EventArgs e)
    {
      this.formTimer.Enabled = true;
    }

    private void ShowTimer_Tick(object sender, EventArgs e)
    {
      // increment opacity to make an animation of formular showing
      this.Opacity += 0.1;
      // Adding 0.1 every 30 ms reaches full opacity after about ten ticks, roughly 0.3 s, and then
      // the timer stops.
      if (this.Opacity >= 1.0)
        this.formTimer.Enabled = false;
    }

    /// <summary>
    /// Auschaltbarkeit des Abort-Buttons sicherstellen.
    /// </summary>
    /// <param name="State"> Zustand der standardmäßig auf Maskiert steht </param>
    private delegate void dBoolFct(bool Bool);
    private void SetAbort(bool State)
    {
      if (this.InvokeRequired == true)
      {
        dBoolFct foo;
        foo = new dBoolFct(SetAbort);
        this.Invoke(foo, new object[] { State });
      }
      else
      {
        this.abortButton.Visible = State;
      }
    }

    /// <summary>
    /// Abfrage des Zustands des Buttons.
    /// </summary>
    /// <returns> Zustand des Buttons</returns>
    private delegate bool dBoolReturnFct();
    private bool GetAbort()
    {
      if (this.InvokeRequired == true)
      {
        dBoolReturnFct foo;
        foo = new dBoolReturnFct(GetAbort);
        // Invoke returns the boxed bool from the UI thread, and Convert.ToBoolean turns it back
        // into a bool.
        return (System.Convert.ToBoolean(this.Invoke(foo)));
      }
      else
      {
        return abortButton.Visible;
      }
    }
    #endregion EventProcessing

    #region Windows-Form-Designer support methods

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
      // The components container owns formTimer, because the timer was created with it, so
      // disposing the container also stops and releases the timer.
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    [DebuggerStepThrough()]
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Function is called only once to init ui components. Designer generated stuff.")]
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.lblStatus = new System.Windows.Forms.Label();
      this.gpcStatus = new gProgressCircle.gProgressCircle();
      this.abortButton = new System.Windows.Forms.Button();
      this.lblAbort = new System.Windows.Forms.Label();
      this.formTimer = new System.Windows.Forms.Timer(this.components);
      this.SuspendLayout();
      // 
      // lblStatus
      // 
      this.lblStatus.AutoSize = true;
      this.lblStatus.BackColor = System.Drawing.Color.Transparent;
      this.lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblStatus.Location = new System.Drawing.Point(51, 26);
      this.lblStatus.Name = "lblStatus";
      this.lblStatus.Size = new System.Drawing.Size(72, 13);
      this.lblStatus.TabIndex = 1;
      this.lblStatus.Text = "Please wait";
      // 
      // gpcStatus
      // 
      this.gpcStatus.Active = false;
      this.gpcStatus.BackColor = System.Drawing.Color.Transparent;
      this.gpcStatus.Color = System.Drawing.Color.SpringGreen;
      this.gpcStatus.InnerCircleRadius = 5;
      this.gpcStatus.Location = new System.Drawing.Point(3, 0);
      this.gpcStatus.Name = "gpcStatus";
      this.gpcStatus.OuterCircleRadius = 11;
      this.gpcStatus.RotationSpeed = 25;
      this.gpcStatus.Size = new System.Drawing.Size(41, 68);
      this.gpcStatus.Spokes = 12;
      this.gpcStatus.SpokeThickness = 2;
      this.gpcStatus.Style = gProgressCircle.gProgressCircle.StylePresets.CIRCULAR_1;
      this.gpcStatus.TabIndex = 0;
      // 
      // abortButton
      // 
      this.abortButton.BackColor = System.Drawing.Color.Transparent;
      this.abortButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Orange;
      this.abortButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.AntiqueWhite;
      this.abortButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
      this.abortButton.Location = new System.Drawing.Point(223, 43);
      this.abortButton.Name = "abortButton";
      this.abortButton.Size = new System.Drawing.Size(75, 23);
      this.abortButton.TabIndex = 2;
      this.abortButton.Text = "Abort";
      this.abortButton.UseVisualStyleBackColor = false;
      this.abortButton.Visible = false;
      this.abortButton.Click += new System.EventHandler(this.AbortButton_Click);
      // 
      // lblAbort
      // 
      this.lblAbort.AutoSize = true;
      this.lblAbort.BackColor = System.Drawing.Color.Transparent;
      this.lblAbort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.lblAbort.Location = new System.Drawing.Point(106, 43);
      this.lblAbort.Name = "lblAbort";
      this.lblAbort.Size = new System.Drawing.Size(78, 13);
      this.lblAbort.TabIndex = 3;
      this.lblAbort.Text = "...Aborting...";
      this.lblAbort.Visible = false;
      // 
      // formTimer
      // 
      this.formTimer.Interval = 30;
      this.formTimer.Tick += new System.EventHandler(this.ShowTimer_Tick);
      // 
      // frmProgressStatus
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(299, 67);
      this.ControlBox = false;
      this.Controls.Add(this.lblAbort);
      this.Controls.Add(this.abortButton);
      this.Controls.Add(this.lblStatus);
      this.Controls.Add(this.gpcStatus);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
      this.Name = "frmProgressStatus";
      this.Opacity = 0.85D;
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    internal gProgressCircle.gProgressCircle gpcStatus;
    internal System.Windows.Forms.Label lblStatus;
    internal System.Windows.Forms.Button abortButton;
    internal System.Windows.Forms.Label lblAbort;
    internal System.Windows.Forms.Timer formTimer;

    #endregion Windows-Form-Designer support methods

  } // Class
} // Namespace
