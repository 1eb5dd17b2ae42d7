/*
 * Shows a modal page setup form that edits paper size, paper source, orientation and four margins
 * for a PrinterSettings and PageSettings pair. The caller constructs it, calls Initialize to
 * supply the settings and fill the controls, then reads the edited objects after the dialog closes
 * with OK. The constructor picks metric or inch display units from the user's default locale
 * through kernel32 calls, and margins are shown, checked and written back according to that
 * choice. Key presses filter margin input. Each text change re-validates a margin against its
 * opposite margin and the selected paper dimension, and the shared error flags decide whether OK
 * is enabled and whether an OK click applies anything.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Logger;
using Studio.Infrastructure;


namespace Studio.View.Module.Print
{
    /// <summary>
    /// Margin text is in millimeters when IsMetric is true and in inches otherwise, while
    /// PageSettings.Margins and PaperSize dimensions are integers in hundredths of an inch; the
    /// Get*Value helpers below convert between them, each with its own factors.
    /// </summary>
    public class CustomPageSetupDialog : Form
    {
        #region Extern Dlls

        /// <summary>
        /// Retrieves the current default user locale identifier, from kernel32.dll.
        /// This value is maintained for compatibility with 32-bit applications written before
        /// the introduction of national language support.Therefore, an application should generally
        /// use the GetSystemDefaultLangID function to get the system LCID.
        /// </summary>
        /// <returns>The return value is the LCID of the locale.</returns>
        [DllImport("kernel32.dll")]
        private static extern int GetUserDefaultLCID();

        /// <summary>
        /// Retrieves the current default user locale name, from kernel32.dll.
        /// </summary>
        /// <param name="lpLocaleName">The locale name.</param>
        /// <param name="cchLocaleName">Length of the locale name.</param>
        /// <returns>The returned value is zero if the function fails or non-zero if successful.</returns>
        [DllImport("kernel32.dll")]
        private static extern int GetUserDefaultLocaleName(
            [Out] IntPtr lpLocaleName,
            int cchLocaleName);

        #endregion


        #region Members

        // Paper settings
        private int mPaperHeight;
        /// <summary>
        /// Selected paper width and height in hundredths of an inch, copied from a PaperSize by
        /// UpdatePaperSize; both stay 0 until then, so any validation before that flags every
        /// margin as too large.
        /// </summary>
        private int mPaperWidth;
        /// <summary>
        /// Per-margin error flags, written only through ValidateMargin's out parameter;
        /// EnableOkButton and OnOkButtonClick read them, and each text-change handler re-checks the
        /// opposite margin only when that margin's flag is set.
        /// </summary>
        private bool mLeftMarginError;
        private bool mRightMarginError;
        private bool mTopMarginError;
        private bool mBottomMarginError;

        #endregion

        #region Constants

        // Constants used to compute the size of a page displayed on the screen.
        private const double PaperSizeScale = 2.54;    // centimeters per inch
        /// <summary>
        /// Inches per centimeter, the reciprocal of PaperSizeScale; GetMarginsInchValue multiplies
        /// millimeters by 10 and by this factor to get hundredths of an inch.
        /// </summary>
        private const double ConvertionFactor = 0.3937007874015748;

        // Constants
        private const int MillimetersConvertion = 10;
        /// <summary>
        /// Scale between margin text and the stored integer margins: metric text is multiplied by
        /// MillimetersConvertion and inch text by InchConvertion, so 1.25 inches becomes 125.
        /// </summary>
        private const int InchConvertion = 100;
        /// <summary>
        /// Buffer size in characters for GetUserDefaultLocaleName; the allocation multiplies it by
        /// sizeof(char) because each UTF-16 character takes two bytes.
        /// </summary>
        private const int LOCALE_NAME_MAX_LENGTH = 85;

        #endregion

        #region Properties

        /// <summary>
        /// The four margin values hold the last text that passed ValidateMargin, in display units
        /// and made non-negative; a failed validation leaves the previous value in place, and
        /// OnOkButtonClick writes these values, not the raw text, into PageSettings.
        /// </summary>
        private double RightMarginValue { get; set; }

        private double LeftMarginValue { get; set; }

        private double TopMarginValue { get; set; }

        private double BottomMarginValue { get; set; }

        /// <summary>
        /// Both are set by Initialize; the printer button may replace PrinterSettings with the one
        /// the print dialog returns, while PageSettings keeps the object Initialize chose.
        /// </summary>
        public PrinterSettings PrinterSettings { get; private set; }
        public PageSettings PageSettings { get; private set; }
        public PrintDocument PrintDocument { get; private set; }
        /// <summary>
        /// Decided once in the constructor; it fixes the margin unit for display, the keyboard
        /// decimal limits, validation and the values written on OK.
        /// </summary>
        public bool IsMetric { get; private set; }

        #endregion


        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="CustomPageSetupDialog"/> class.
        /// </summary>
        public CustomPageSetupDialog()
        {
            // The controls must exist before UpadeteContextMenu touches the margin text boxes.
            InitializeComponent();
            IsMetric = CheckIsUserDefaultLocaleMetric();
            UpadeteContextMenu();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Determines whether is UI locale metric or not.
        /// </summary>
        /// <returns>
        /// <c>true</c>, if is UI locale metric otherwise <c>false</c>.
        /// </returns>
        private bool CheckIsUserDefaultLocaleMetric()
        {
            // Metric is the result whenever the region lookup throws ArgumentException.
            bool isMetric = true;

            try
            {
                RegionInfo region;

                // Major version 10 or later reads the locale name; earlier versions build the
                // region from the numeric LCID.
                if (System.Environment.OSVersion.Version.Major >= 10)
                {
                    region = GetUserRegionInfoOrDefault();
                }
                else
                {
                    region = new RegionInfo(GetUserDefaultLCID());
                }

                isMetric = region.IsMetric;
            }
            catch (ArgumentException argEx)
            {
                // The exception is logged and the metric default is returned.
                EventLogger.Instance.WriteException(argEx);
            }

            return isMetric;
        }

        /// <summary>
        /// Gets the user-defined culture region information. If invalid culture
        /// has been supplied it will use the equivalent specific culture.
        /// </summary>
        /// <returns>The region info.</returns>
        private RegionInfo GetUserRegionInfoOrDefault()
        {
            string regionName = string.Empty;
            IntPtr ptr = IntPtr.Zero;
            RegionInfo region = null;

            // Marshal the interop string to the pointer
            ptr = Marshal.AllocHGlobal(LOCALE_NAME_MAX_LENGTH * sizeof(char));

            // Interop function call, returns the locale name
            if (GetUserDefaultLocaleName(ptr, LOCALE_NAME_MAX_LENGTH) > 0)
            {
                // Pointer is converted to a string
                regionName = Marshal.PtrToStringUni(ptr);

                // RegionInfo rejects some names, such as neutral culture names;
                // CreateSpecificCulture maps the name to a specific culture whose name RegionInfo
                // accepts, and the substitution is logged as a warning.
                try
                {
                    // Inits RegionInfo class
                    region = new RegionInfo(regionName);
                }
                catch (ArgumentException)
                {
                    // Gets culture info
                    CultureInfo culture = CultureInfo.CreateSpecificCulture(regionName);

                    // Inits RegionInfo class with the specific culture name
                    region = new RegionInfo(culture.Name);

                    // Logs a message indicating the name replacement
                    EventLogger.Instance.WriteWarning(
                        string.Format(LanguageResources.GetString("MetricImperialMeasurementSystem"),
                        regionName, culture.Name));
                }
            }

            // Frees the memory previously allocated in unmanaged context
            if (ptr != IntPtr.Zero)
            {
                Marshal.FreeHGlobal(ptr);
            }

            // Null when GetUserDefaultLocaleName returns 0.
            return region;
        }

        /// <summary>
        /// Initialize the custom page setup dialog.
        /// </summary>
        /// <param name="printerSettings">The printer settings.</param>
        /// <param name="pageSettings">The page settings.</param>
        /// <param name="doc">The document.</param>
        public void Initialize(PrinterSettings printerSettings, PageSettings pageSettings, PrintDocument doc)
        {
            // Must run before the form is shown: until then PageSettings and PrinterSettings are
            // null and UpdateControls leaves the controls as designed.
            PrinterSettings = printerSettings;
            PageSettings = pageSettings == null ? printerSettings.DefaultPageSettings : pageSettings;
            PrintDocument = doc;
            UpdateControls();
        }

        protected override void OnShown(EventArgs e)
        {
            // Localizing happens when the form is first displayed; any failure is swallowed so the
            // dialog still appears with the designer's texts.
            try
            {
                ChangeLanguage(LanguageResources.Manager);
            }
            catch (Exception)
            {
                // Do nothing
            }
            finally
            {
                base.OnShown(e);
            }
        }

        /// <summary>
        /// On OK button click event.
        /// </summary>
        private void OnOkButtonClick(object sender, EventArgs e)
        {
            // Returning without setting DialogResult leaves the dialog open while any margin is
            // flagged, since the OK button itself carries no DialogResult.
            if (mLeftMarginError || mRightMarginError ||
                mTopMarginError || mBottomMarginError)
            {
                return;
            }

            // Combo indexes match positions in PrinterSettings.PaperSources and PaperSizes because
            // the fill methods add items in collection order.
            if (mPaperSourceComboBox.SelectedIndex >= 0)
            {
                PrinterSettings.DefaultPageSettings.PaperSource = PrinterSettings.PaperSources[mPaperSourceComboBox.SelectedIndex];
                PageSettings.PaperSource = PrinterSettings.PaperSources[mPaperSourceComboBox.SelectedIndex];
            }

            if (mPaperSizeComboBox.SelectedIndex >= 0)
            {
                PrinterSettings.DefaultPageSettings.PaperSize = PrinterSettings.PaperSizes[mPaperSizeComboBox.SelectedIndex];
                PageSettings.PaperSize = PrinterSettings.PaperSizes[mPaperSizeComboBox.SelectedIndex];
            }

            // If any margin converts outside the Int32 range, GetMarginsIntValue rethrows the
            // OverflowException and all four margins are replaced with the printer defaults,
            // including ones already assigned.
            try
            {
                PageSettings.Margins.Left = GetMarginsIntValue(LeftMarginValue);
                PageSettings.Margins.Right = GetMarginsIntValue(RightMarginValue);
                PageSettings.Margins.Top = GetMarginsIntValue(TopMarginValue);
                PageSettings.Margins.Bottom = GetMarginsIntValue(BottomMarginValue);
            }
            catch (OverflowException)
            {
                PageSettings.Margins.Left = PrinterSettings.DefaultPageSettings.Margins.Left;
                PageSettings.Margins.Right = PrinterSettings.DefaultPageSettings.Margins.Right;
                PageSettings.Margins.Top = PrinterSettings.DefaultPageSettings.Margins.Top;
                PageSettings.Margins.Bottom = PrinterSettings.DefaultPageSettings.Margins.Bottom;
            }

            // Orientation is read from the radio buttons only here; toggling them does not re-run
            // margin validation.
            PageSettings.Landscape = mHorizontalOrientationRadioButton.Checked;

            // Setting DialogResult closes the modal dialog.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// On cancel button click event.
        /// </summary>
        private void OnCancelButtonClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// On printer button click event.
        /// </summary>
        private void OnPrinterButtonClick(object sender, EventArgs e)
        {
            // The using block disposes the print dialog; page range, selection, current page and
            // print-to-file options are hidden.
            using (PrintDialog dialog = new PrintDialog())
            {
                dialog.ShowNetwork = true;
                dialog.AllowSomePages = false;
                dialog.AllowPrintToFile = false;
                dialog.AllowCurrentPage = false;
                dialog.AllowSelection = false;
                dialog.Document = PrintDocument;

                // The active form from the application controller owns the print dialog.
                Form activeForm = ServicesManager.Get<IApplicationController>().GetActiveForm();

                if (dialog.ShowDialog(activeForm) == DialogResult.OK)
                {
                    // Only PrinterSettings is replaced; UpdateControls then rewrites the margin
                    // boxes from PageSettings, discarding margin text not yet confirmed with OK,
                    // and refills both combos from the new printer.
                    PrinterSettings = dialog.PrinterSettings;
                    UpdateControls();
                }
            }
        }

        /// <summary>
        /// On margin text box key press event.
        /// </summary>
        private void OnMarginTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            ProcessTextBoxKeyPress(sender as TextBox, e);
        }

        /// <summary>
        /// On left margin text box text changed event.
        /// </summary>
        private void OnLeftMarginTextBoxTextChanged(object sender, EventArgs e)
        {
            // Left is validated first; right is re-checked only if it was flagged, since lowering
            // the left value can bring the pair back under the paper width and clear the right
            // box's error.
            ValidateLeftMargin();

            if (mRightMarginError)
            {
                ValidateRightMargin();
            }

            EnableOkButton();
        }

        /// <summary>
        /// On right margin text box text changed event.
        /// </summary>
        private void OnRightMarginTextBoxTextChanged(object sender, EventArgs e)
        {
            ValidateRightMargin();

            if (mLeftMarginError)
            {
                ValidateLeftMargin();
            }

            EnableOkButton();
        }

        /// <summary>
        /// On top margin text box text changed event.
        /// </summary>
        private void OnTopMarginTextBoxTextChanged(object sender, EventArgs e)
        {
            // Same pattern as the left and right handlers, measured against the paper height.
            ValidateTopMargin();

            if (mBottomMarginError)
            {
                ValidateBottomMargin();
            }

            EnableOkButton();
        }

        /// <summary>
        /// On bottom margin text box text changed event.
        /// </summary>
        private void OnBottomMarginTextBoxTextChanged(object sender, EventArgs e)
        {
            ValidateBottomMargin();

            if (mTopMarginError)
            {
                ValidateTopMargin();
            }

            EnableOkButton();
        }

        /// <summary>
        /// On paper size selected index changed event.
        /// </summary>
        private void OnPaperSizeSelectedIndexChanged(object sender, EventArgs e)
        {
            UpdatePaperSize();
        }

        /// <summary>
        /// Processes the text box text changed.
        /// </summary>
        /// <param name="textBox">The text box.</param>
        /// <param name="diff">The diff.</param>
        /// <returns>
        /// <c>true</c> if the remaining space is positive; otherwise, <c>false</c>.
        /// </returns>
        private bool ProcessTextBoxTextChanged(TextBox textBox, int diff)
        {
            // The error is cleared first so that a margin that has become valid loses its old
            // message.
            mMarginsErrorProvider.SetError(textBox, string.Empty);

            // A remaining space of exactly zero still counts as too large: on paper 850 wide,
            // margins of 100 and 750 leave 0 and are rejected.
            if (diff > 0)
            {
                return true;
            }

            string errorMessage = LanguageResources.GetString("MarginIsTooLarge");
            mMarginsErrorProvider.SetError(textBox, errorMessage);

            return false;
        }

        /// <summary>
        /// Processes the text box key press.
        /// </summary>
        /// <param name="textBox">A text box.</param>
        /// <param name="e">A <see cref="KeyPressEventArgs"/> instance that contains the event data.</param>
        private void ProcessTextBoxKeyPress(TextBox textBox, KeyPressEventArgs e)
        {
            // Splitting on the typed separator yields two or more parts only if the text already
            // contains it, so a second decimal separator is refused. Each check below can only set
            // Handled, never clear it, so any one rejection wins.
            if (IsSeparator(e.KeyChar) && textBox.Text.Split(e.KeyChar).Length >= 2)
            {
                e.Handled = true;
            }

            // With no selection, a digit is refused once the fractional part is full: one decimal
            // in metric mode, two in inch mode. The count ignores the caret, so with 12.5 in
            // metric mode no digit is accepted anywhere until text is selected or deleted.
            if (Char.IsDigit(e.KeyChar) && textBox.SelectionLength == 0)
            {
                char[] separator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray();
                var texts = textBox.Text.Split(separator);

                if (IsMetric && texts.Length > 1 && texts[1].Length >= 1)
                {
                    e.Handled = true;
                }
                else if (!IsMetric && texts.Length > 1 && texts[1].Length >= 2)
                {
                    e.Handled = true;
                }
            }

            // Character 22 is the control code produced by Ctrl+V; the clipboard text is checked
            // here, and setting Handled blocks the paste.
            if (Char.IsControl(e.KeyChar) && e.KeyChar == 22)
            {
                string pasteText = Clipboard.GetText();

                double number = 0;

                try
                {
                    // Empty clipboard text leaves number at 0 and is allowed; text that fails to
                    // parse in the current culture, or parses as negative, is refused.
                    if (!String.IsNullOrEmpty(pasteText))
                    {
                        number = Double.Parse(pasteText);
                    }

                    if (number < 0)
                    {
                        e.Handled = true;
                    }
                }
                catch (Exception)
                {
                    e.Handled = true;
                }

                // Double.Parse accepts commas as group separators in cultures where the comma is
                // not decimal, so 1,5 would parse as 15 and pass the checks above; this refuses
                // any comma unless it is the decimal separator.
                if (pasteText.Contains(",") && !IsSeparator(','))
                {
                    e.Handled = true;
                }
            }

            // Any other printable character, including a minus sign, is refused; control
            // characters such as Backspace pass through.
            if (!Char.IsDigit(e.KeyChar) && !Char.IsControl(e.KeyChar) && !IsSeparator(e.KeyChar))
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Updates the paper size.
        /// </summary>
        private void UpdatePaperSize()
        {
            // Before Initialize, or after it with no printer, nothing is validated.
            if (PrinterSettings == null)
            {
                return;
            }

            // The printer's default size is used when the combo has no valid selection, e.g. index
            // -1 after an empty list.
            PaperSize selectedPaperSize = PrinterSettings.DefaultPageSettings.PaperSize;

            if (mPaperSizeComboBox.SelectedIndex >= 0 &&
                mPaperSizeComboBox.SelectedIndex < PrinterSettings.PaperSizes.Count)
            {
                selectedPaperSize = PrinterSettings.PaperSizes[mPaperSizeComboBox.SelectedIndex];
            }

            // Both values are in hundredths of an inch and are taken as listed, whatever
            // orientation is chosen.
            mPaperHeight = selectedPaperSize.Height;
            mPaperWidth = selectedPaperSize.Width;

            // All four margins are re-validated because a new size can make previously valid pairs
            // too large, or clear earlier errors.
            ValidateLeftMargin();
            ValidateRightMargin();
            ValidateTopMargin();
            ValidateBottomMargin();

            EnableOkButton();
        }

        /// <summary>
        /// Validates a margin against the opposite margin and the paper size.
        /// </summary>
        /// <param name="marginA">Margin to validate.</param>
        /// <param name="marginB">Opposite margin.</param>
        /// <param name="marginError">if set to <c>true</c> [margin error].</param>
        /// <param name="size">Width or height of the printer format.</param>
        /// <param name="defaultValue">Default value for margin.</param>
        /// <returns>
        /// The margin value, or the default value if the margin is invalid.
        /// </returns>
        private double ValidateMargin(TextBox marginA, TextBox marginB, out bool marginError, int size, double defaultValue)
        {
            // Unparsable text counts as 0, and negative text counts as its absolute value.
            double aValue = GetTextBoxValue(marginA);
            double bValue = GetTextBoxValue(marginB);

            // Remaining space is the paper dimension minus both margins in hundredths of an inch.
            // Metric A4 width 827 with 20 mm on each side: 20 * 10 * 0.3937 = 78.74, rounded to
            // 79, so 827 - 79 - 79 = 669 and the margin is valid.
            marginError = !ProcessTextBoxTextChanged(marginA, (size - GetMarginsInchValue(aValue) - GetMarginsInchValue(bValue)));

            // On error the caller's previous value is returned, so the backing property keeps its
            // last valid value.
            return (marginError ? defaultValue : aValue);
        }

        /// <summary>
        /// Validates the left margin.
        /// </summary>
        private void ValidateLeftMargin()
        {
            // Left and right are measured against the paper width, top and bottom against the
            // height.
            LeftMarginValue = ValidateMargin(mLeftMarginTextBox, mRightMarginTextBox,
                out mLeftMarginError, mPaperWidth, LeftMarginValue);
        }

        /// <summary>
        /// Validates the right margin.
        /// </summary>
        private void ValidateRightMargin()
        {
            RightMarginValue = ValidateMargin(mRightMarginTextBox, mLeftMarginTextBox,
                out mRightMarginError, mPaperWidth, RightMarginValue);
        }

        /// <summary>
        /// Validates the top margin.
        /// </summary>
        private void ValidateTopMargin()
        {
            TopMarginValue = ValidateMargin(mTopMarginTextBox, mBottomMarginTextBox,
                out mTopMarginError, mPaperHeight, TopMarginValue);
        }

        /// <summary>
        /// Validates the bottom margin.
        /// </summary>
        private void ValidateBottomMargin()
        {
            BottomMarginValue = ValidateMargin(mBottomMarginTextBox, mTopMarginTextBox,
                out mBottomMarginError, mPaperHeight, BottomMarginValue);
        }

        /// <summary>
        /// Enables the ok button.
        /// </summary>
        private void EnableOkButton()
        {
            if (mBottomMarginError || mTopMarginError || mRightMarginError || mLeftMarginError)
            {
                mOkButton.Enabled = false;
            }
            else
                mOkButton.Enabled = true;
        }

        /// <summary>
        /// Gets the margins value in hundredths of an inch.
        /// </summary>
        /// <param name="margin">margin.</param>
        /// <returns>
        /// The margin in hundredths of an inch.
        /// </returns>
        private int GetMarginsInchValue(double margin)
        {
            try
            {
                // Convert.ToInt32 rounds to the nearest integer, with halves going to even; a
                // product beyond the Int32 range returns Int32.MaxValue instead of throwing.
                return IsMetric ? Convert.ToInt32(margin * MillimetersConvertion * ConvertionFactor) : Convert.ToInt32(margin * InchConvertion);
            }
            catch (OverflowException)
            {
                return Int32.MaxValue;
            }
        }

        /// <summary>
        /// Gets the margins int value.
        /// </summary>
        /// <param name="margin">margin.</param>
        /// <returns>
        /// The margin as an integer value.
        /// </returns>
        private int GetMarginsIntValue(double margin)
        {
            try
            {
                // Unlike GetMarginsInchValue, metric text is multiplied by 10 without the inch
                // factor, so 12.5 gives 125 and 0.75 inches gives 75; overflow propagates to
                // OnOkButtonClick, which falls back to the default margins.
                return IsMetric ? Convert.ToInt32(margin * MillimetersConvertion) : Convert.ToInt32(margin * InchConvertion);
            }
            catch (OverflowException)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the margins string value.
        /// </summary>
        /// <param name="margin">margin.</param>
        /// <returns>
        /// The margin as text.
        /// </returns>
        private string GetMarginsStringValue(int margin)
        {
            // Inverse of GetMarginsIntValue: a stored 125 shows as 12.5 in metric mode and 1.25 in
            // inch mode, formatted with the current culture's decimal separator.
            double marginStep = IsMetric ? MillimetersConvertion : InchConvertion;

            return (margin / marginStep).ToString();
        }

        /// <summary>
        /// Upades the context menu.
        /// </summary>
        private void UpadeteContextMenu()
        {
            // An empty ContextMenu replaces each margin box's built-in edit menu, so no mouse
            // paste is offered and pasting goes through Ctrl+V, which ProcessTextBoxKeyPress
            // checks.
            mLeftMarginTextBox.ContextMenu = new ContextMenu();
            mRightMarginTextBox.ContextMenu = new ContextMenu();
            mTopMarginTextBox.ContextMenu = new ContextMenu();
            mBottomMarginTextBox.ContextMenu = new ContextMenu();
        }

        /// <summary>
        /// Updates the controls.
        /// </summary>
        private void UpdateControls()
        {
            if (PageSettings == null)
            {
                return;
            }

            if (PageSettings.Landscape)
            {
                mHorizontalOrientationRadioButton.Checked = true;
            }
            else
            {
                mVerticalOrientationRadioButton.Checked = true;
            }

            // Each Text assignment raises TextChanged and validation; on the first call
            // mPaperWidth and mPaperHeight are still 0, so these margins stay flagged until
            // UpdatePaperSize at the end re-validates them against a real size.
            mLeftMarginTextBox.Text = GetMarginsStringValue(PageSettings.Margins.Left);
            mRightMarginTextBox.Text = GetMarginsStringValue(PageSettings.Margins.Right);
            mTopMarginTextBox.Text = GetMarginsStringValue(PageSettings.Margins.Top);
            mBottomMarginTextBox.Text = GetMarginsStringValue(PageSettings.Margins.Bottom);

            // Without a printer, the margins stay filled but the printer name and both combos are
            // left as they were.
            if (PrinterSettings == null)
            {
                return;
            }

            mPrinterLabel.Text = PrinterSettings.PrinterName;

            // Filling the size combo raises SelectedIndexChanged only when the index changes, so
            // UpdatePaperSize is also called directly to make sure a final validation runs.
            UpdateControlsPaperSource();
            UpdateControlsPaperSize();
            UpdatePaperSize();
        }

        /// <summary>
        /// Updates the controls paper size.
        /// </summary>
        private void UpdateControlsPaperSize()
        {
            // The item order mirrors PrinterSettings.PaperSizes, so an index selects the same
            // PaperSize in OnOkButtonClick and UpdatePaperSize.
            mPaperSizeComboBox.Items.Clear();

            if (PrinterSettings.PaperSizes == null)
            {
                return;
            }

            int selectedIndex = 0;
            // The entry whose RawKind equals the printer default's RawKind is preselected; if
            // several match, the last one wins, and if none match, the first entry is chosen.
            int currentIndex = PrinterSettings.DefaultPageSettings.PaperSize.RawKind;

            foreach (PaperSize size in PrinterSettings.PaperSizes)
            {
                int index = mPaperSizeComboBox.Items.Add(size.PaperName);

                if (size.RawKind == currentIndex)
                {
                    selectedIndex = index;
                }
            }

            // A single choice leaves the combo disabled; an empty list gets SelectedIndex -1.
            mPaperSizeComboBox.Enabled = PrinterSettings.PaperSizes.Count > 1;
            mPaperSizeComboBox.SelectedIndex = (PrinterSettings.PaperSizes.Count > 0 ? selectedIndex : -1);
        }

        /// <summary>
        /// Updates the controls paper source.
        /// </summary>
        private void UpdateControlsPaperSource()
        {
            // Same selection rules as the paper size list, matched on the default page's
            // PaperSource.RawKind.
            mPaperSourceComboBox.Items.Clear();

            if (PrinterSettings.PaperSources == null)
            {
                return;
            }

            int selectedIndex = 0;
            int currentIndex = PrinterSettings.DefaultPageSettings.PaperSource.RawKind;

            foreach (PaperSource source in PrinterSettings.PaperSources)
            {
                int index = mPaperSourceComboBox.Items.Add(source.SourceName);

                if (source.RawKind == currentIndex)
                {
                    selectedIndex = index;
                }
            }

            mPaperSourceComboBox.Enabled = PrinterSettings.PaperSources.Count > 1;
            mPaperSourceComboBox.SelectedIndex = (PrinterSettings.PaperSources.Count > 0 ? selectedIndex : -1);
        }

        /// <summary>
        /// Gets the text box value.
        /// </summary>
        /// <param name="textBox">The text box.</param>
        /// <returns>The absolute numeric value of the text box.</returns>
        private double GetTextBoxValue(TextBox textBox)
        {
            // Empty text returns 0; a parse failure also returns 0 and puts the WrongValue message
            // on the box.
            double value = 0;

            try
            {
                string text = textBox.Text;

                if (!String.IsNullOrEmpty(text))
                {
                    value = Double.Parse(text);
                }

                if (value < 0)
                {
                    value *= -1;
                }
            }
            catch (Exception)
            {
                mMarginsErrorProvider.SetError(textBox, LanguageResources.GetString("WrongValue"));
            }

            return value;
        }

        /// <summary>
        /// Changes the language.
        /// </summary>
        /// <param name="manager">A manager.</param>
        private void ChangeLanguage(ILanguageSetsManager manager)
        {
            // With no language manager, the designer texts stay.
            if (manager == null)
            {
                return;
            }

            Text = manager.GetString("PageSetup");

            mPaperGroupBox.Text = manager.GetString("Paper");
            mSizeLabel.Text = manager.GetString("Size");
            mSourceLabel.Text = manager.GetString("Source");

            mOrientationGroupBox.Text = manager.GetString("Orientation");
            mVerticalOrientationRadioButton.Text = manager.GetString("Vertical");
            mHorizontalOrientationRadioButton.Text = manager.GetString("Horizontal");

            // The margins caption appends, in parentheses, the unit chosen by IsMetric.
            mMarginsGroupBox.Text = string.Format("{0} ({1})", manager.GetString("Margins"),
                (IsMetric ? manager.GetString("Millimeters") : manager.GetString("Inch")));

            mLeftMarginLabel.Text = manager.GetString("LeftMargin");
            mRightMarginLabel.Text = manager.GetString("RightMargin");
            mTopMarginLabel.Text = manager.GetString("TopMargin");
            mBottomMarginLabel.Text = manager.GetString("BottomMargin");

            mOkButton.Text = manager.GetString("OK");
            mCancelButton.Text = manager.GetString("Cancel");
            mPrinterButton.Text = manager.GetString("Printer");
        }

        /// <summary>
        /// Determines whether separator is the specified c.
        /// </summary>
        /// <param name="c">The character to be checked.</param>
        /// <returns>
        /// <c>true</c> if it's a separator; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsSeparator(char c)
        {
            // The decimal separator is a string, so any of its characters counts; for a culture
            // using ',' only ',' passes.
            return Array.Exists(CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToCharArray(),
                                element => element == c);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components holds the ErrorProvider created in InitializeComponent, so disposing it
            // releases that provider.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Designer Generated Members

        private TableLayoutPanel mGeneralTableLayoutPanel;
        private System.ComponentModel.IContainer components;
        private GroupBox mPaperGroupBox;
        private GroupBox mMarginsGroupBox;
        private GroupBox mOrientationGroupBox;
        private TableLayoutPanel mPaperTableLayoutPanel;
        private TableLayoutPanel mMarginsTableLayoutPanel;
        private TableLayoutPanel mOrientationTableLayoutPanel;
        private Label mSizeLabel;
        private Label mSourceLabel;
        private ComboBox mPaperSizeComboBox;
        private ComboBox mPaperSourceComboBox;
        private Label mLeftMarginLabel;
        private Label mTopMarginLabel;
        private Label mRightMarginLabel;
        private Label mBottomMarginLabel;
        private TextBox mTopMarginTextBox;
        private TextBox mRightMarginTextBox;
        private TextBox mLeftMarginTextBox;
        private TextBox mBottomMarginTextBox;
        private RadioButton mVerticalOrientationRadioButton;
        private RadioButton mHorizontalOrientationRadioButton;
        /// <summary>
        /// Shows the per-box messages set by ProcessTextBoxTextChanged and GetTextBoxValue.
        /// </summary>
        private ErrorProvider mMarginsErrorProvider;
        private FlowLayoutPanel flowLayoutPanel1;
        private Button mPrinterButton;
        private Button mCancelButton;
        private Button mOkButton;
        private Panel mButtonsPanel;
        private Label mPrinterLabel;

        /// <summary>
        /// Besides the layout, this wires the handlers: TextChanged and KeyPress on all four margin
        /// boxes, SelectedIndexChanged on the paper size combo only, and the three button clicks.
        /// Margin boxes accept at most six characters, Enter maps to OK and Escape to Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mGeneralTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mPaperGroupBox = new System.Windows.Forms.GroupBox();
            this.mPaperTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mSizeLabel = new System.Windows.Forms.Label();
            this.mSourceLabel = new System.Windows.Forms.Label();
            this.mPaperSizeComboBox = new System.Windows.Forms.ComboBox();
            this.mPaperSourceComboBox = new System.Windows.Forms.ComboBox();
            this.mMarginsGroupBox = new System.Windows.Forms.GroupBox();
            this.mMarginsTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mLeftMarginLabel = new System.Windows.Forms.Label();
            this.mTopMarginLabel = new System.Windows.Forms.Label();
            this.mRightMarginLabel = new System.Windows.Forms.Label();
            this.mBottomMarginLabel = new System.Windows.Forms.Label();
            this.mLeftMarginTextBox = new System.Windows.Forms.TextBox();
            this.mTopMarginTextBox = new System.Windows.Forms.TextBox();
            this.mRightMarginTextBox = new System.Windows.Forms.TextBox();
            this.mBottomMarginTextBox = new System.Windows.Forms.TextBox();
            this.mOrientationGroupBox = new System.Windows.Forms.GroupBox();
            this.mOrientationTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mVerticalOrientationRadioButton = new System.Windows.Forms.RadioButton();
            this.mHorizontalOrientationRadioButton = new System.Windows.Forms.RadioButton();
            this.mButtonsPanel = new System.Windows.Forms.Panel();
            this.mPrinterLabel = new System.Windows.Forms.Label();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mPrinterButton = new System.Windows.Forms.Button();
            this.mCancelButton = new System.Windows.Forms.Button();
            this.mOkButton = new System.Windows.Forms.Button();
            this.mMarginsErrorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.mGeneralTableLayoutPanel.SuspendLayout();
            this.mPaperGroupBox.SuspendLayout();
            this.mPaperTableLayoutPanel.SuspendLayout();
            this.mMarginsGroupBox.SuspendLayout();
            this.mMarginsTableLayoutPanel.SuspendLayout();
            this.mOrientationGroupBox.SuspendLayout();
            this.mOrientationTableLayoutPanel.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mMarginsErrorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // mGeneralTableLayoutPanel
            // 
            this.mGeneralTableLayoutPanel.AutoSize = true;
            this.mGeneralTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mGeneralTableLayoutPanel.ColumnCount = 4;
            this.mGeneralTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mGeneralTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mGeneralTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mGeneralTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
            this.mGeneralTableLayoutPanel.Controls.Add(this.mPaperGroupBox, 1, 3);
            this.mGeneralTableLayoutPanel.Controls.Add(this.mMarginsGroupBox, 2, 5);
            this.mGeneralTableLayoutPanel.Controls.Add(this.mOrientationGroupBox, 1, 5);
            this.mGeneralTableLayoutPanel.Controls.Add(this.mButtonsPanel, 0, 6);
            this.mGeneralTableLayoutPanel.Controls.Add(this.mPrinterLabel, 1, 1);
            this.mGeneralTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mGeneralTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mGeneralTableLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mGeneralTableLayoutPanel.Name = "mGeneralTableLayoutPanel";
            this.mGeneralTableLayoutPanel.RowCount = 7;
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 14F));
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mGeneralTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mGeneralTableLayoutPanel.Size = new System.Drawing.Size(474, 237);
            this.mGeneralTableLayoutPanel.TabIndex = 0;
            // 
            // mPaperGroupBox
            // 
            this.mPaperGroupBox.AutoSize = true;
            this.mGeneralTableLayoutPanel.SetColumnSpan(this.mPaperGroupBox, 2);
            this.mPaperGroupBox.Controls.Add(this.mPaperTableLayoutPanel);
            this.mPaperGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mPaperGroupBox.Location = new System.Drawing.Point(17, 44);
            this.mPaperGroupBox.Name = "mPaperGroupBox";
            this.mPaperGroupBox.Size = new System.Drawing.Size(439, 80);
            this.mPaperGroupBox.TabIndex = 0;
            this.mPaperGroupBox.TabStop = false;
            this.mPaperGroupBox.Text = "Paper";
            // 
            // mPaperTableLayoutPanel
            // 
            this.mPaperTableLayoutPanel.AutoSize = true;
            this.mPaperTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mPaperTableLayoutPanel.ColumnCount = 2;
            this.mPaperTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mPaperTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mPaperTableLayoutPanel.Controls.Add(this.mSizeLabel, 0, 1);
            this.mPaperTableLayoutPanel.Controls.Add(this.mSourceLabel, 0, 2);
            this.mPaperTableLayoutPanel.Controls.Add(this.mPaperSizeComboBox, 1, 1);
            this.mPaperTableLayoutPanel.Controls.Add(this.mPaperSourceComboBox, 1, 2);
            this.mPaperTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mPaperTableLayoutPanel.Location = new System.Drawing.Point(3, 17);
            this.mPaperTableLayoutPanel.Name = "mPaperTableLayoutPanel";
            this.mPaperTableLayoutPanel.RowCount = 4;
            this.mPaperTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mPaperTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mPaperTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mPaperTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mPaperTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mPaperTableLayoutPanel.Size = new System.Drawing.Size(433, 60);
            this.mPaperTableLayoutPanel.TabIndex = 0;
            // 
            // mSizeLabel
            // 
            this.mSizeLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mSizeLabel.AutoSize = true;
            this.mSizeLabel.Location = new System.Drawing.Point(3, 10);
            this.mSizeLabel.Name = "mSizeLabel";
            this.mSizeLabel.Size = new System.Drawing.Size(30, 13);
            this.mSizeLabel.TabIndex = 0;
            this.mSizeLabel.Text = "Size:";
            // 
            // mSourceLabel
            // 
            this.mSourceLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mSourceLabel.AutoSize = true;
            this.mSourceLabel.Location = new System.Drawing.Point(3, 37);
            this.mSourceLabel.Name = "mSourceLabel";
            this.mSourceLabel.Size = new System.Drawing.Size(44, 13);
            this.mSourceLabel.TabIndex = 2;
            this.mSourceLabel.Text = "Source:";
            // 
            // mPaperSizeComboBox
            // 
            this.mPaperSizeComboBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPaperSizeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mPaperSizeComboBox.FormattingEnabled = true;
            this.mPaperSizeComboBox.Location = new System.Drawing.Point(53, 6);
            this.mPaperSizeComboBox.Name = "mPaperSizeComboBox";
            this.mPaperSizeComboBox.Size = new System.Drawing.Size(377, 21);
            this.mPaperSizeComboBox.TabIndex = 1;
            this.mPaperSizeComboBox.SelectedIndexChanged += new System.EventHandler(this.OnPaperSizeSelectedIndexChanged);
            // 
            // mPaperSourceComboBox
            // 
            this.mPaperSourceComboBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.mPaperSourceComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mPaperSourceComboBox.FormattingEnabled = true;
            this.mPaperSourceComboBox.Location = new System.Drawing.Point(53, 33);
            this.mPaperSourceComboBox.Name = "mPaperSourceComboBox";
            this.mPaperSourceComboBox.Size = new System.Drawing.Size(377, 21);
            this.mPaperSourceComboBox.TabIndex = 3;
            // 
            // mMarginsGroupBox
            // 
            this.mMarginsGroupBox.AutoSize = true;
            this.mMarginsGroupBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mMarginsGroupBox.Controls.Add(this.mMarginsTableLayoutPanel);
            this.mMarginsGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mMarginsGroupBox.Location = new System.Drawing.Point(111, 144);
            this.mMarginsGroupBox.Name = "mMarginsGroupBox";
            this.mMarginsGroupBox.Size = new System.Drawing.Size(345, 74);
            this.mMarginsGroupBox.TabIndex = 2;
            this.mMarginsGroupBox.TabStop = false;
            this.mMarginsGroupBox.Text = "Margins (millimeters)";
            // 
            // mMarginsTableLayoutPanel
            // 
            this.mMarginsTableLayoutPanel.AutoSize = true;
            this.mMarginsTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mMarginsTableLayoutPanel.ColumnCount = 6;
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mMarginsTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mMarginsTableLayoutPanel.Controls.Add(this.mLeftMarginLabel, 0, 0);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mTopMarginLabel, 0, 1);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mRightMarginLabel, 3, 0);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mBottomMarginLabel, 3, 1);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mLeftMarginTextBox, 1, 0);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mTopMarginTextBox, 1, 1);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mRightMarginTextBox, 4, 0);
            this.mMarginsTableLayoutPanel.Controls.Add(this.mBottomMarginTextBox, 4, 1);
            this.mMarginsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mMarginsTableLayoutPanel.Location = new System.Drawing.Point(3, 17);
            this.mMarginsTableLayoutPanel.Name = "mMarginsTableLayoutPanel";
            this.mMarginsTableLayoutPanel.RowCount = 2;
            this.mMarginsTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mMarginsTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mMarginsTableLayoutPanel.Size = new System.Drawing.Size(339, 54);
            this.mMarginsTableLayoutPanel.TabIndex = 0;
            // 
            // mLeftMarginLabel
            // 
            this.mLeftMarginLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLeftMarginLabel.AutoSize = true;
            this.mLeftMarginLabel.Location = new System.Drawing.Point(3, 3);
            this.mLeftMarginLabel.Name = "mLeftMarginLabel";
            this.mLeftMarginLabel.Padding = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.mLeftMarginLabel.Size = new System.Drawing.Size(36, 21);
            this.mLeftMarginLabel.TabIndex = 0;
            this.mLeftMarginLabel.Text = "Left:";
            // 
            // mTopMarginLabel
            // 
            this.mTopMarginLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTopMarginLabel.AutoSize = true;
            this.mTopMarginLabel.Location = new System.Drawing.Point(3, 30);
            this.mTopMarginLabel.Name = "mTopMarginLabel";
            this.mTopMarginLabel.Padding = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.mTopMarginLabel.Size = new System.Drawing.Size(35, 21);
            this.mTopMarginLabel.TabIndex = 4;
            this.mTopMarginLabel.Text = "Top:";
            // 
            // mRightMarginLabel
            // 
            this.mRightMarginLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mRightMarginLabel.AutoSize = true;
            this.mRightMarginLabel.Location = new System.Drawing.Point(165, 3);
            this.mRightMarginLabel.Name = "mRightMarginLabel";
            this.mRightMarginLabel.Padding = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.mRightMarginLabel.Size = new System.Drawing.Size(42, 21);
            this.mRightMarginLabel.TabIndex = 2;
            this.mRightMarginLabel.Text = "Right:";
            // 
            // mBottomMarginLabel
            // 
            this.mBottomMarginLabel.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mBottomMarginLabel.AutoSize = true;
            this.mBottomMarginLabel.Location = new System.Drawing.Point(165, 30);
            this.mBottomMarginLabel.Name = "mBottomMarginLabel";
            this.mBottomMarginLabel.Padding = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.mBottomMarginLabel.Size = new System.Drawing.Size(51, 21);
            this.mBottomMarginLabel.TabIndex = 6;
            this.mBottomMarginLabel.Text = "Bottom:";
            // 
            // mLeftMarginTextBox
            // 
            this.mLeftMarginTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mLeftMarginTextBox.Location = new System.Drawing.Point(45, 3);
            this.mLeftMarginTextBox.MaxLength = 6;
            this.mLeftMarginTextBox.Name = "mLeftMarginTextBox";
            this.mLeftMarginTextBox.Size = new System.Drawing.Size(94, 21);
            this.mLeftMarginTextBox.TabIndex = 1;
            this.mLeftMarginTextBox.TextChanged += new System.EventHandler(this.OnLeftMarginTextBoxTextChanged);
            this.mLeftMarginTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnMarginTextBoxKeyPress);
            // 
            // mTopMarginTextBox
            // 
            this.mTopMarginTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mTopMarginTextBox.Location = new System.Drawing.Point(45, 30);
            this.mTopMarginTextBox.MaxLength = 6;
            this.mTopMarginTextBox.Name = "mTopMarginTextBox";
            this.mTopMarginTextBox.Size = new System.Drawing.Size(94, 21);
            this.mTopMarginTextBox.TabIndex = 5;
            this.mTopMarginTextBox.TextChanged += new System.EventHandler(this.OnTopMarginTextBoxTextChanged);
            this.mTopMarginTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnMarginTextBoxKeyPress);
            // 
            // mRightMarginTextBox
            // 
            this.mRightMarginTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mRightMarginTextBox.Location = new System.Drawing.Point(222, 3);
            this.mRightMarginTextBox.MaxLength = 6;
            this.mRightMarginTextBox.Name = "mRightMarginTextBox";
            this.mRightMarginTextBox.Size = new System.Drawing.Size(94, 21);
            this.mRightMarginTextBox.TabIndex = 3;
            this.mRightMarginTextBox.TextChanged += new System.EventHandler(this.OnRightMarginTextBoxTextChanged);
            this.mRightMarginTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnMarginTextBoxKeyPress);
            // 
            // mBottomMarginTextBox
            // 
            this.mBottomMarginTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mBottomMarginTextBox.Location = new System.Drawing.Point(222, 30);
            this.mBottomMarginTextBox.MaxLength = 6;
            this.mBottomMarginTextBox.Name = "mBottomMarginTextBox";
            this.mBottomMarginTextBox.Size = new System.Drawing.Size(94, 21);
            this.mBottomMarginTextBox.TabIndex = 7;
            this.mBottomMarginTextBox.TextChanged += new System.EventHandler(this.OnBottomMarginTextBoxTextChanged);
            this.mBottomMarginTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnMarginTextBoxKeyPress);
            // 
            // mOrientationGroupBox
            // 
            this.mOrientationGroupBox.AutoSize = true;
            this.mOrientationGroupBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mOrientationGroupBox.Controls.Add(this.mOrientationTableLayoutPanel);
            this.mOrientationGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mOrientationGroupBox.Location = new System.Drawing.Point(17, 144);
            this.mOrientationGroupBox.Name = "mOrientationGroupBox";
            this.mOrientationGroupBox.Size = new System.Drawing.Size(88, 74);
            this.mOrientationGroupBox.TabIndex = 1;
            this.mOrientationGroupBox.TabStop = false;
            this.mOrientationGroupBox.Text = "Orientation";
            // 
            // mOrientationTableLayoutPanel
            // 
            this.mOrientationTableLayoutPanel.AutoSize = true;
            this.mOrientationTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.mOrientationTableLayoutPanel.ColumnCount = 2;
            this.mOrientationTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 3F));
            this.mOrientationTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mOrientationTableLayoutPanel.Controls.Add(this.mVerticalOrientationRadioButton, 1, 0);
            this.mOrientationTableLayoutPanel.Controls.Add(this.mHorizontalOrientationRadioButton, 1, 1);
            this.mOrientationTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mOrientationTableLayoutPanel.Location = new System.Drawing.Point(3, 17);
            this.mOrientationTableLayoutPanel.Name = "mOrientationTableLayoutPanel";
            this.mOrientationTableLayoutPanel.RowCount = 2;
            this.mOrientationTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mOrientationTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mOrientationTableLayoutPanel.Size = new System.Drawing.Size(82, 54);
            this.mOrientationTableLayoutPanel.TabIndex = 0;
            // 
            // mVerticalOrientationRadioButton
            // 
            this.mVerticalOrientationRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mVerticalOrientationRadioButton.AutoSize = true;
            this.mVerticalOrientationRadioButton.Location = new System.Drawing.Point(6, 5);
            this.mVerticalOrientationRadioButton.Name = "mVerticalOrientationRadioButton";
            this.mVerticalOrientationRadioButton.Size = new System.Drawing.Size(60, 17);
            this.mVerticalOrientationRadioButton.TabIndex = 0;
            this.mVerticalOrientationRadioButton.TabStop = true;
            this.mVerticalOrientationRadioButton.Text = "Vertical";
            this.mVerticalOrientationRadioButton.UseVisualStyleBackColor = true;
            // 
            // mHorizontalOrientationRadioButton
            // 
            this.mHorizontalOrientationRadioButton.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mHorizontalOrientationRadioButton.AutoSize = true;
            this.mHorizontalOrientationRadioButton.Location = new System.Drawing.Point(6, 32);
            this.mHorizontalOrientationRadioButton.Name = "mHorizontalOrientationRadioButton";
            this.mHorizontalOrientationRadioButton.Size = new System.Drawing.Size(73, 17);
            this.mHorizontalOrientationRadioButton.TabIndex = 1;
            this.mHorizontalOrientationRadioButton.TabStop = true;
            this.mHorizontalOrientationRadioButton.Text = "Horizontal";
            this.mHorizontalOrientationRadioButton.UseVisualStyleBackColor = true;
            // 
            // mButtonsPanel
            // 
            this.mButtonsPanel.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mGeneralTableLayoutPanel.SetColumnSpan(this.mButtonsPanel, 4);
            this.mButtonsPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mButtonsPanel.Location = new System.Drawing.Point(0, 236);
            this.mButtonsPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mButtonsPanel.MaximumSize = new System.Drawing.Size(0, 1);
            this.mButtonsPanel.MinimumSize = new System.Drawing.Size(0, 1);
            this.mButtonsPanel.Name = "mButtonsPanel";
            this.mButtonsPanel.Size = new System.Drawing.Size(474, 1);
            this.mButtonsPanel.TabIndex = 3;
            // 
            // mPrinterLabel
            // 
            this.mPrinterLabel.AutoSize = true;
            this.mGeneralTableLayoutPanel.SetColumnSpan(this.mPrinterLabel, 2);
            this.mPrinterLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mPrinterLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mPrinterLabel.Location = new System.Drawing.Point(17, 14);
            this.mPrinterLabel.Name = "mPrinterLabel";
            this.mPrinterLabel.Size = new System.Drawing.Size(439, 13);
            this.mPrinterLabel.TabIndex = 4;
            this.mPrinterLabel.Text = "Printer";
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.Controls.Add(this.mPrinterButton);
            this.flowLayoutPanel1.Controls.Add(this.mCancelButton);
            this.flowLayoutPanel1.Controls.Add(this.mOkButton);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 237);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Padding = new System.Windows.Forms.Padding(3);
            this.flowLayoutPanel1.Size = new System.Drawing.Size(474, 35);
            this.flowLayoutPanel1.TabIndex = 1;
            // 
            // mPrinterButton
            // 
            this.mPrinterButton.Location = new System.Drawing.Point(390, 6);
            this.mPrinterButton.Name = "mPrinterButton";
            this.mPrinterButton.Size = new System.Drawing.Size(75, 23);
            this.mPrinterButton.TabIndex = 2;
            this.mPrinterButton.Text = "Printer";
            this.mPrinterButton.UseVisualStyleBackColor = true;
            this.mPrinterButton.Click += new System.EventHandler(this.OnPrinterButtonClick);
            // 
            // mCancelButton
            // 
            this.mCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mCancelButton.Location = new System.Drawing.Point(309, 6);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.Size = new System.Drawing.Size(75, 23);
            this.mCancelButton.TabIndex = 1;
            this.mCancelButton.Text = "Cancel";
            this.mCancelButton.UseVisualStyleBackColor = true;
            this.mCancelButton.Click += new System.EventHandler(this.OnCancelButtonClick);
            // 
            // mOkButton
            // 
            this.mOkButton.Location = new System.Drawing.Point(228, 6);
            this.mOkButton.Name = "mOkButton";
            this.mOkButton.Size = new System.Drawing.Size(75, 23);
            this.mOkButton.TabIndex = 0;
            this.mOkButton.Text = "OK";
            this.mOkButton.UseVisualStyleBackColor = true;
            this.mOkButton.Click += new System.EventHandler(this.OnOkButtonClick);
            // 
            // mMarginsErrorProvider
            // 
            this.mMarginsErrorProvider.ContainerControl = this;
            // 
            // CustomPageSetupDialog
            // 
            this.AcceptButton = this.mOkButton;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new System.Drawing.Size(474, 272);
            this.Controls.Add(this.mGeneralTableLayoutPanel);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(480, 300);
            this.Name = "CustomPageSetupDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Page Setup";
            this.mGeneralTableLayoutPanel.ResumeLayout(false);
            this.mGeneralTableLayoutPanel.PerformLayout();
            this.mPaperGroupBox.ResumeLayout(false);
            this.mPaperGroupBox.PerformLayout();
            this.mPaperTableLayoutPanel.ResumeLayout(false);
            this.mPaperTableLayoutPanel.PerformLayout();
            this.mMarginsGroupBox.ResumeLayout(false);
            this.mMarginsGroupBox.PerformLayout();
            this.mMarginsTableLayoutPanel.ResumeLayout(false);
            this.mMarginsTableLayoutPanel.PerformLayout();
            this.mOrientationGroupBox.ResumeLayout(false);
            this.mOrientationGroupBox.PerformLayout();
            this.mOrientationTableLayoutPanel.ResumeLayout(false);
            this.mOrientationTableLayoutPanel.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.mMarginsErrorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
