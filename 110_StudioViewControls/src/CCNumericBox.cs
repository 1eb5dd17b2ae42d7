/*
 * A user control that shows a read-only current value, minimum, maximum and step size beside an
 * editable new value and a track bar, and keeps the new value and the track bar in step.
 * InitValues sets the display flags and base unit on all five value boxes, fills them, sets up the
 * track bar, and only then attaches the two change handlers, so writes made during setup cause no
 * syncing. Each text edit is checked against the range, format, unit and step alignment, and the
 * result is shown through the error provider. Valid edits move the track bar, and track bar moves
 * rewrite the text. Two guard flags stop each handler from echoing back into the other, and
 * ParentClosing lets a host refuse to close while the new value is invalid.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Library.Classes;

namespace Studio.View.Controls
{
	public class CCNumericBox : UserControl
	{
		private IContainer components;

		private CCTrackBar mTrackBar;

		private CCTextBoxValue mTextBoxNewValue;

		private CCTextBoxValue mTextBoxStepSize;

		private CCTextBoxValue mTextBoxMaximum;

		private CCTextBoxValue mTextBoxMinimum;

		private CCTextBoxValue mTextBoxCurrentValue;

		private Label mLabelNewValue;

		private Label mLabelStepSize;

		private Label mLabelMaximum;

		private Label mLabelCurrentValue;

		private Label mLabelMinimum;

		private ErrorProvider mErrorProvider;

		private TableLayoutPanel tableLayoutPanel1;

		/// <summary>
		/// When true, ValidateData adds a whole-number rule: if the minimum and the step are
		/// integers, the new value must be an integer too.
		/// </summary>
		private bool mValidateStep;

		/// <summary>
		/// Set only while textBoxNewValue_TextChanged pushes the value into the track bar, so
		/// trackBar_ValueChanged does not write the text back.
		/// </summary>
		private bool mTextBoxModifiesTrackBack;

		/// <summary>
		/// Set only while trackBar_ValueChanged writes the text. textBoxNewValue_TextChanged still
		/// validates during that time but does not move the track bar again.
		/// </summary>
		private bool mTrackBackModifiesTextBox;

		public string NewValue
		{
			get
			{
				return Conversions.ToDotFormat(mTextBoxNewValue.ValueDouble);
			}
		}

		public string Value
		{
			get
			{
				return mTextBoxNewValue.Text;
			}
			set
			{
				mTextBoxNewValue.Text = value;
			}
		}

		public double ValueDouble
		{
			get
			{
				return mTextBoxNewValue.ValueDouble;
			}
		}

		public double Multipler
		{
			get
			{
				return mTextBoxNewValue.Multipler;
			}
		}

		/// <summary>
		/// The setter fills both the current box and the new value box, so editing starts from the
		/// current value.
		/// </summary>
		private string CurrentValue
		{
			get
			{
				return mTextBoxCurrentValue.Value;
			}
			set
			{
				mTextBoxCurrentValue.Text = value;
				mTextBoxNewValue.Text = value;
			}
		}

		public bool NewValueBlocked
		{
			get
			{
				return mTextBoxNewValue.ReadOnly;
			}
			set
			{
				mTextBoxNewValue.ReadOnly = value;
			}
		}

		private string StepSize
		{
			get
			{
				return mTextBoxStepSize.Value;
			}
			set
			{
				mTextBoxStepSize.Text = value;
			}
		}

		public double StepSizeDouble
		{
			get
			{
				return mTextBoxStepSize.ValueDouble;
			}
		}

		private string Minimum
		{
			get
			{
				return mTextBoxMinimum.Value;
			}
			set
			{
				mTextBoxMinimum.Text = value;
			}
		}

		public double MinimumDouble
		{
			get
			{
				return mTextBoxMinimum.ValueDouble;
			}
		}

		/// <summary>
		/// With ShowFour on, the bound comes from the box's Value4D text scaled by its Multipler
		/// rather than from ValueDouble. The range check therefore compares against that form of
		/// the value.
		/// </summary>
		public double DisplayedMinimumDouble
		{
			get
			{
				if (mTextBoxMinimum.ShowFour)
				{
					return Conversions.ConvertToDouble(mTextBoxMinimum.Value4D) * mTextBoxMinimum.Multipler;
				}
				return MinimumDouble;
			}
		}

		private string Maximum
		{
			get
			{
				return mTextBoxMaximum.Value;
			}
			set
			{
				mTextBoxMaximum.Text = value;
			}
		}

		public double MaximumDouble
		{
			get
			{
				return mTextBoxMaximum.ValueDouble;
			}
		}

		public double DisplayedMaximumDouble
		{
			get
			{
				if (mTextBoxMaximum.ShowFour)
				{
					return Conversions.ConvertToDouble(mTextBoxMaximum.Value4D) * mTextBoxMaximum.Multipler;
				}
				return MaximumDouble;
			}
		}

		public bool MultipliersAllowed
		{
			set
			{
				mTextBoxCurrentValue.MultipliersAllowed = value;
				mTextBoxMinimum.MultipliersAllowed = value;
				mTextBoxMaximum.MultipliersAllowed = value;
				mTextBoxStepSize.MultipliersAllowed = value;
				mTextBoxNewValue.MultipliersAllowed = value;
			}
		}

		public bool TrackBar_Enabled
		{
			get
			{
				return mTrackBar.Enabled;
			}
			set
			{
				mTrackBar.Enabled = value;
			}
		}

		/// <summary>
		/// Text made only of whitespace also counts as empty.
		/// </summary>
		private bool EmptyTextBox
		{
			get
			{
				if (string.IsNullOrEmpty(mTextBoxNewValue.Text.Trim()))
				{
					return true;
				}
				return false;
			}
		}

		public CCNumericBox()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Keeps the unit already on the current value box and turns ShowFour off. Overloads that
		/// take a unit turn it on. The remaining defaults are showExp true, isUnitSymbol false and
		/// allowMultiplers false.
		/// </summary>
		public void InitValues(string curVal, string min, string max, string stepSize)
		{
			InitValues(curVal, min, max, stepSize, mTextBoxCurrentValue.GetUnit(), showFour: false);
		}

		public void InitValues(string curVal, string min, string max, string stepSize, string unit)
		{
			InitValues(curVal, min, max, stepSize, unit, showFour: true);
		}

		public void InitValues(string curVal, string min, string max, string stepSize, string unit, bool showFour)
		{
			InitValues(curVal, min, max, stepSize, unit, showFour, showExp: true, isUnitSymbol: false);
		}

		public void InitValues(string curVal, string min, string max, string stepSize, string unit, bool showFour, bool showExp)
		{
			InitValues(curVal, min, max, stepSize, unit, showFour, showExp, isUnitSymbol: false);
		}

		public void InitValues(string curVal, string min, string max, string stepSize, string unit, bool showFour, bool showExp, bool isUnitSymbol)
		{
			InitValues(curVal, min, max, stepSize, unit, showFour, showExp, isUnitSymbol, allowMultiplers: false);
		}

		/// <summary>
		/// The decimal separator, fonts, display flags, base unit and multiplier setting are all
		/// applied before any text is assigned. The handlers are attached only after the track bar
		/// is set up, so the writes above trigger no syncing, and one explicit Validate runs at the
		/// end.
		/// </summary>
		public void InitValues(string curVal, string min, string max, string stepSize, string unit, bool showFour, bool showExp, bool isUnitSymbol, bool allowMultiplers)
		{
			Conversions.DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
			SetSymbolUnit(isUnitSymbol);
			SetShowFour(showFour);
			SetShowExp(showExp);
			SetBaseUnits(unit.Trim());
			MultipliersAllowed = allowMultiplers;
			CurrentValue = curVal.Trim();
			Minimum = min.Trim();
			Maximum = max.Trim();
			StepSize = stepSize.Trim();
			SetTrackBarValues();
			mTrackBar.ValueChanged += trackBar_ValueChanged;
			mTextBoxNewValue.TextChanged += textBoxNewValue_TextChanged;
			mTextBoxNewValue.Validate();
		}

		public bool ValidateStep
		{
			get
			{
				return mValidateStep;
			}
			set
			{
				mValidateStep = value;
			}
		}

		public bool StepSizeVisible
		{
			set
			{
				mTextBoxStepSize.Visible = value;
				mLabelStepSize.Visible = value;
			}
		}

		public void SetSymbolUnit(bool isUnitSymbol)
		{
			if (isUnitSymbol)
			{
				mTextBoxMinimum.Font = UIHelper.ProturaFont;
				mTextBoxMaximum.Font = UIHelper.ProturaFont;
				mTextBoxStepSize.Font = UIHelper.ProturaFont;
				mTextBoxNewValue.Font = UIHelper.ProturaFont;
				mTextBoxCurrentValue.Font = UIHelper.ProturaFont;
			}
		}

		public void SetShowFour(bool show)
		{
			mTextBoxMinimum.ShowFour = show;
			mTextBoxMaximum.ShowFour = show;
			mTextBoxStepSize.ShowFour = show;
			mTextBoxNewValue.ShowFour = show;
			mTextBoxCurrentValue.ShowFour = show;
		}

		public void SetShowExp(bool show)
		{
			mTextBoxMinimum.ShowExp = show;
			mTextBoxMaximum.ShowExp = show;
			mTextBoxStepSize.ShowExp = show;
			mTextBoxNewValue.ShowExp = show;
			mTextBoxCurrentValue.ShowExp = show;
		}

		private void SetBaseUnits(string unit)
		{
			mTextBoxMinimum.BaseUnit = unit;
			mTextBoxMaximum.BaseUnit = unit;
			mTextBoxStepSize.BaseUnit = unit;
			mTextBoxNewValue.BaseUnit = unit;
			mTextBoxCurrentValue.BaseUnit = unit;
		}

		/// <summary>
		/// A nonzero result from SetValues copies the track bar's DValue into the new value box.
		/// During InitValues the TextChanged handler is not attached yet, so that copy is not
		/// validated back. Any exception disables the track bar instead of propagating.
		/// </summary>
		private void SetTrackBarValues()
		{
			try
			{
				if (mTrackBar.SetValues(mTextBoxMinimum.ValueDouble, mTextBoxMaximum.ValueDouble, mTextBoxStepSize.ValueDouble, mTextBoxCurrentValue.ValueDouble) != 0)
				{
					trackBar_ValueChanged(null, null);
				}
			}
			catch
			{
				mTrackBar.Enabled = false;
			}
		}

		/// <summary>
		/// Moves the track bar to the parsed new value without checking it.
		/// </summary>
		public void UpdateTrackBarValue()
		{
			mTrackBar.SetCurrentValue(ValueDouble);
		}

		/// <summary>
		/// Ignores step alignment. When the value is invalid, it shows the message on the new value
		/// box and returns false.
		/// </summary>
		public bool ParentClosing()
		{
			string text = ValidateData(checkStep: false);
			if (!string.IsNullOrEmpty(text))
			{
				mErrorProvider.SetError(mTextBoxNewValue, text);
				return false;
			}
			return true;
		}

		/// <summary>
		/// A null argument does nothing. Otherwise an invalid value cancels the close and shows the
		/// message.
		/// </summary>
		public void ParentClosing(FormClosingEventArgs e)
		{
			if (e != null)
			{
				string text = ValidateData(checkStep: false);
				if (!string.IsNullOrEmpty(text))
				{
					e.Cancel = true;
					mErrorProvider.SetError(mTextBoxNewValue, text);
				}
			}
		}

		/// <summary>
		/// Returns an empty string when the value is valid, otherwise a localized message. The
		/// checks run in this order: displayed range, format, unit change, empty text, the
		/// whole-number rule, then optional step alignment.
		/// </summary>
		private string ValidateData(bool checkStep)
		{
			if (ValueDouble < DisplayedMinimumDouble || ValueDouble > DisplayedMaximumDouble)
			{
				return LanguageResources.GetString("WrongValue");
			}
			if (mTextBoxNewValue.WrongFormat)
			{
				return LanguageResources.GetString("WrongValue");
			}
			if (mTextBoxNewValue.UnitChanged)
			{
				return LanguageResources.GetString("WrongValue");
			}
			if (EmptyTextBox)
			{
				return LanguageResources.GetString("WrongValue");
			}
			// Example: minimum 0, step 1 and value 2.5 give a truncation of 2, which is not 2.5,
			// so the value is rejected.
			if (mValidateStep && StepSizeDouble != 0.0 && Math.Truncate(MinimumDouble) == MinimumDouble && Math.Truncate(StepSizeDouble) == StepSizeDouble && Math.Truncate(ValueDouble) != ValueDouble)
			{
				return LanguageResources.GetString("WrongValue");
			}
			// The doubles are converted to decimal so the remainder is computed in decimal
			// arithmetic. A zero step or a non-positive multiplier makes
			// GetDifferenceFromCorrectValue throw, and its message becomes the error text.
			if (checkStep && StepSizeDouble != 0.0)
			{
				decimal minimum = (decimal)MinimumDouble;
				decimal step = (decimal)StepSizeDouble;
				decimal num = (decimal)ValueDouble;
				decimal multipler = (decimal)Multipler;
				decimal displayedMaximum = (decimal)DisplayedMaximumDouble;
				decimal num2 = default(decimal);
				try
				{
					num2 = GetDifferenceFromCorrectValue(minimum, displayedMaximum, step, multipler, num);
				}
				catch (ArgumentException ex)
				{
					return ex.Message;
				}
				if (num2 != 0.0m)
				{
					return $"{LanguageResources.GetString("TheValueOfThisCellIsNotAlignedonAStepSize")}. {LanguageResources.GetString("AlignmentForEachStepIsCalculatedFromTheMinimumValue")}.";
				}
			}
			return string.Empty;
		}

		/// <summary>
		/// Runs on every text change and sets the error, or clears it with an empty string. The
		/// track bar follows only valid text that the track bar itself did not write.
		/// </summary>
		private void textBoxNewValue_TextChanged(object sender, EventArgs e)
		{
			mTextBoxNewValue.Validate();
			string text = ValidateData(checkStep: true);
			mErrorProvider.SetError(mTextBoxNewValue, text);
			if (mTrackBackModifiesTextBox)
			{
				return;
			}
			if (string.IsNullOrEmpty(text))
			{
				mTextBoxModifiesTrackBack = true;
				UpdateTrackBarValue();
				mTextBoxModifiesTrackBack = false;
			}
		}

		/// <summary>
		/// Writing Value raises TextChanged, which revalidates but, because of the guard flag, does
		/// not push the value back into the track bar.
		/// </summary>
		private void trackBar_ValueChanged(object sender, EventArgs e)
		{
			if (!mTextBoxModifiesTrackBack)
			{
				double dValue = mTrackBar.DValue;
				mTrackBackModifiesTextBox = true;
				Value = Conversions.ToDotFormat(dValue);
				mTextBoxNewValue.Validate();
				mTrackBackModifiesTextBox = false;
			}
		}

		public decimal GetDifferenceFromCorrectValue(decimal minimum, decimal displayedMaximum, decimal step, decimal multipler, decimal value)
		{
			if (step == 0.0m)
			{
				throw new ArgumentException($"{LanguageResources.GetString("ValueOfStepMustNotBeEqualToZero")}.");
			}
			if (multipler <= 0.0m)
			{
				throw new ArgumentException($"{LanguageResources.GetString("ValueOfUnitMultiplierMustBeGreaterThenZero")}.");
			}
			decimal num = (value - minimum) % step;
			if (mTextBoxCurrentValue.ShowFour)
			{
				if (value == displayedMaximum)
				{
					return 0.0m;
				}
				decimal d = (value - minimum) / step;
				decimal num2 = value / multipler;
				d = Math.Round(d);
				decimal num3 = (minimum + step * d) / multipler;
				if (decimal.TryParse(Conversions.ToDotFormatCut3((double)num3), NumberStyles.Any, CultureInfo.InvariantCulture, out num3) && num3 == num2)
				{
					return 0.0m;
				}
			}
			return num;
		}

		private bool SingleStepMakesADifference(decimal step, decimal value)
		{
			return Conversions.ToDotFormatCut3((double)value) != Conversions.ToDotFormatCut3((double)(value + step));
		}

		/// <summary>
		/// Each label text is looked up by key in the given resource manager, and a colon is
		/// appended.
		/// </summary>
		public void ChangeLanguage(IResourceManager rm)
		{
			mLabelNewValue.Text = rm.GetString("&NewValue") + ":";
			mLabelStepSize.Text = rm.GetString("StepSize") + ":";
			mLabelMaximum.Text = rm.GetString("Maximum") + ":";
			mLabelCurrentValue.Text = rm.GetString("CurrentValue") + ":";
			mLabelMinimum.Text = rm.GetString("Minimum") + ":";
		}

		public void SetFocus()
		{
			mTextBoxNewValue.Focus();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout: a two-column table with the info rows 0 to 3, a fixed 5-pixel spacer in
		/// row 4, the new value in row 5, and the track bar in row 6 taking the remaining height.
		/// Of the five value boxes, only the new value box is left editable.
		/// </summary>
		private void InitializeComponent()
		{
            components = new System.ComponentModel.Container();
            mLabelNewValue = new Label();
            mLabelStepSize = new Label();
            mLabelMaximum = new Label();
            mLabelCurrentValue = new Label();
            mLabelMinimum = new Label();
            mErrorProvider = new ErrorProvider(components);
            tableLayoutPanel1 = new TableLayoutPanel();
            mTextBoxCurrentValue = new CCTextBoxValue();
            mTextBoxMinimum = new CCTextBoxValue();
            mTextBoxMaximum = new CCTextBoxValue();
            mTextBoxStepSize = new CCTextBoxValue();
            mTextBoxNewValue = new CCTextBoxValue();
            mTrackBar = new CCTrackBar();
            ((ISupportInitialize)mErrorProvider).BeginInit();
            tableLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)mTrackBar).BeginInit();
            base.SuspendLayout();
            mLabelNewValue.Anchor = AnchorStyles.Left;
            mLabelNewValue.AutoSize = true;
            mLabelNewValue.BackColor = SystemColors.Window;
            mLabelNewValue.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, 238);
            mLabelNewValue.Location = new Point(3, 119);
            mLabelNewValue.Margin = new Padding(3);
            mLabelNewValue.Name = "mLabelNewValue";
            mLabelNewValue.Padding = new Padding(3);
            mLabelNewValue.Size = new Size(73, 19);
            mLabelNewValue.TabIndex = 8;
            mLabelNewValue.Text = "&New Value:";
            mLabelStepSize.Anchor = AnchorStyles.Left;
            mLabelStepSize.AutoSize = true;
            mLabelStepSize.BackColor = SystemColors.Window;
            mLabelStepSize.Location = new Point(3, 88);
            mLabelStepSize.Margin = new Padding(3);
            mLabelStepSize.Name = "mLabelStepSize";
            mLabelStepSize.Padding = new Padding(3);
            mLabelStepSize.Size = new Size(61, 19);
            mLabelStepSize.TabIndex = 6;
            mLabelStepSize.Text = "Step Size:";
            mLabelMaximum.Anchor = AnchorStyles.Left;
            mLabelMaximum.AutoSize = true;
            mLabelMaximum.BackColor = SystemColors.Window;
            mLabelMaximum.Location = new Point(3, 63);
            mLabelMaximum.Margin = new Padding(3);
            mLabelMaximum.Name = "mLabelMaximum";
            mLabelMaximum.Padding = new Padding(3);
            mLabelMaximum.Size = new Size(61, 19);
            mLabelMaximum.TabIndex = 4;
            mLabelMaximum.Text = "Maximum:";
            mLabelCurrentValue.Anchor = AnchorStyles.Left;
            mLabelCurrentValue.AutoSize = true;
            mLabelCurrentValue.BackColor = SystemColors.Window;
            mLabelCurrentValue.Location = new Point(3, 13);
            mLabelCurrentValue.Margin = new Padding(3);
            mLabelCurrentValue.Name = "mLabelCurrentValue";
            mLabelCurrentValue.Padding = new Padding(3);
            mLabelCurrentValue.Size = new Size(83, 19);
            mLabelCurrentValue.TabIndex = 0;
            mLabelCurrentValue.Text = "Current Value:";
            mLabelMinimum.Anchor = AnchorStyles.Left;
            mLabelMinimum.AutoSize = true;
            mLabelMinimum.BackColor = SystemColors.Window;
            mLabelMinimum.Location = new Point(3, 38);
            mLabelMinimum.Margin = new Padding(3);
            mLabelMinimum.Name = "mLabelMinimum";
            mLabelMinimum.Padding = new Padding(3);
            mLabelMinimum.Size = new Size(57, 19);
            mLabelMinimum.TabIndex = 2;
            mLabelMinimum.Text = "Minimum:";
            mErrorProvider.ContainerControl = this;
            tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.ColumnCount = 2;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
            tableLayoutPanel1.Controls.Add(mLabelCurrentValue, 0, 0);
            tableLayoutPanel1.Controls.Add(mTextBoxCurrentValue, 1, 0);
            tableLayoutPanel1.Controls.Add(mLabelMinimum, 0, 1);
            tableLayoutPanel1.Controls.Add(mTextBoxMinimum, 1, 1);
            tableLayoutPanel1.Controls.Add(mLabelMaximum, 0, 2);
            tableLayoutPanel1.Controls.Add(mTextBoxMaximum, 1, 2);
            tableLayoutPanel1.Controls.Add(mLabelStepSize, 0, 3);
            tableLayoutPanel1.Controls.Add(mTextBoxStepSize, 1, 3);
            tableLayoutPanel1.Controls.Add(mLabelNewValue, 0, 5);
            tableLayoutPanel1.Controls.Add(mTextBoxNewValue, 1, 5);
            tableLayoutPanel1.Controls.Add(mTrackBar, 1, 6);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Margin = new Padding(0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.Padding = new Padding(0, 10, 0, 10);
            tableLayoutPanel1.RowCount = 7;
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 5f));
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            tableLayoutPanel1.Size = new Size(220, 200);
            tableLayoutPanel1.TabIndex = 11;
            mTextBoxCurrentValue.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mTextBoxCurrentValue.BackColor = SystemColors.Window;
            mTextBoxCurrentValue.BaseUnit = null;
            mTextBoxCurrentValue.BorderStyle = BorderStyle.None;
            mTextBoxCurrentValue.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            mTextBoxCurrentValue.Location = new Point(99, 15);
            mTextBoxCurrentValue.Margin = new Padding(10, 3, 20, 3);
            mTextBoxCurrentValue.MaxLength = 1000;
            mTextBoxCurrentValue.Name = "mTextBoxCurrentValue";
            mTextBoxCurrentValue.ReadOnly = true;
            mTextBoxCurrentValue.SettingType = Studio.Data.Driver.ISetting.tagDataType.DataTypeDouble;
            mTextBoxCurrentValue.ShowExp = true;
            mTextBoxCurrentValue.ShowFour = false;
            mTextBoxCurrentValue.Size = new Size(101, 14);
            mTextBoxCurrentValue.TabIndex = 1;
            mTextBoxCurrentValue.TabStop = false;
            mTextBoxCurrentValue.Unit = null;
            mTextBoxCurrentValue.Value = null;
            mTextBoxMinimum.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mTextBoxMinimum.BackColor = SystemColors.Window;
            mTextBoxMinimum.BaseUnit = null;
            mTextBoxMinimum.BorderStyle = BorderStyle.None;
            mTextBoxMinimum.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            mTextBoxMinimum.Location = new Point(99, 40);
            mTextBoxMinimum.Margin = new Padding(10, 3, 20, 3);
            mTextBoxMinimum.MaxLength = 1000;
            mTextBoxMinimum.Name = "mTextBoxMinimum";
            mTextBoxMinimum.ReadOnly = true;
            mTextBoxMinimum.SettingType = Studio.Data.Driver.ISetting.tagDataType.DataTypeDouble;
            mTextBoxMinimum.ShowExp = true;
            mTextBoxMinimum.ShowFour = false;
            mTextBoxMinimum.Size = new Size(101, 14);
            mTextBoxMinimum.TabIndex = 3;
            mTextBoxMinimum.TabStop = false;
            mTextBoxMinimum.Unit = null;
            mTextBoxMinimum.Value = null;
            mTextBoxMaximum.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mTextBoxMaximum.BackColor = SystemColors.Window;
            mTextBoxMaximum.BaseUnit = null;
            mTextBoxMaximum.BorderStyle = BorderStyle.None;
            mTextBoxMaximum.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            mTextBoxMaximum.Location = new Point(99, 65);
            mTextBoxMaximum.Margin = new Padding(10, 3, 20, 3);
            mTextBoxMaximum.MaxLength = 1000;
            mTextBoxMaximum.Name = "mTextBoxMaximum";
            mTextBoxMaximum.ReadOnly = true;
            mTextBoxMaximum.SettingType = Studio.Data.Driver.ISetting.tagDataType.DataTypeDouble;
            mTextBoxMaximum.ShowExp = true;
            mTextBoxMaximum.ShowFour = false;
            mTextBoxMaximum.Size = new Size(101, 14);
            mTextBoxMaximum.TabIndex = 5;
            mTextBoxMaximum.TabStop = false;
            mTextBoxMaximum.Unit = null;
            mTextBoxMaximum.Value = null;
            mTextBoxStepSize.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mTextBoxStepSize.BackColor = SystemColors.Window;
            mTextBoxStepSize.BaseUnit = null;
            mTextBoxStepSize.BorderStyle = BorderStyle.None;
            mTextBoxStepSize.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            mTextBoxStepSize.Location = new Point(99, 90);
            mTextBoxStepSize.Margin = new Padding(10, 3, 20, 3);
            mTextBoxStepSize.MaxLength = 1000;
            mTextBoxStepSize.Name = "mTextBoxStepSize";
            mTextBoxStepSize.ReadOnly = true;
            mTextBoxStepSize.SettingType = Studio.Data.Driver.ISetting.tagDataType.DataTypeDouble;
            mTextBoxStepSize.ShowExp = true;
            mTextBoxStepSize.ShowFour = false;
            mTextBoxStepSize.Size = new Size(101, 14);
            mTextBoxStepSize.TabIndex = 7;
            mTextBoxStepSize.TabStop = false;
            mTextBoxStepSize.Unit = null;
            mTextBoxStepSize.Value = null;
            mTextBoxNewValue.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mTextBoxNewValue.BaseUnit = null;
            mTextBoxNewValue.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            mTextBoxNewValue.Location = new Point(99, 118);
            mTextBoxNewValue.Margin = new Padding(10, 3, 20, 3);
            mTextBoxNewValue.MaxLength = 1000;
            mTextBoxNewValue.Name = "mTextBoxNewValue";
            mTextBoxNewValue.SettingType = Studio.Data.Driver.ISetting.tagDataType.DataTypeDouble;
            mTextBoxNewValue.ShowExp = true;
            mTextBoxNewValue.ShowFour = false;
            mTextBoxNewValue.Size = new Size(101, 21);
            mTextBoxNewValue.TabIndex = 9;
            mTextBoxNewValue.Unit = null;
            mTextBoxNewValue.Value = null;
            mTrackBar.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            mTrackBar.DValue = 0.0;
            mTrackBar.LargeChange = 3;
            mTrackBar.Location = new Point(92, 145);
            mTrackBar.Name = "mTrackBar";
            mTrackBar.Size = new Size(125, 42);
            mTrackBar.SmallChange = 2;
            mTrackBar.TabIndex = 10;
            mTrackBar.TickFrequency = 2;
            mTrackBar.Value = 5;
            AutoScaleDimensions = new SizeF(6f, 13f);
            AutoScaleMode = AutoScaleMode.Font;
            AutoSize = true;
            BackColor = SystemColors.Window;
            base.Controls.Add(tableLayoutPanel1);
            base.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 238);
            base.Name = "CCNumericBox";
            base.Size = new Size(220, 200);
            ((ISupportInitialize)mErrorProvider).EndInit();
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ((ISupportInitialize)mTrackBar).EndInit();
            base.ResumeLayout(false);
        }
	}
}
