/*
 * Shows a dialog for editing one numeric design-version entry. OnLoad fills read-only boxes with
 * the entry's active value, limits and unit, and sets up a spin box from the entry's minimum,
 * maximum and increment strings. While the Blocked check box is checked, the spin box is disabled.
 * OK copies the spin value and the check state into NewValue and Blocked, for the caller to read
 * after the dialog returns OK. Cancel leaves both properties unset.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Model;

namespace Studio.View.Module.IEC103.Dialogs.DesignVersion {
  public partial class DialogDesignVersionMPLin : Form {
    /// <summary>
    /// Entry being edited; the constructor sets it and OnLoad reads it.
    /// </summary>
    private DVEntryEditData EntryData;

    public double NewValue {
      get;
      set;
    }

    public bool Blocked {
      get;
      set;
    }
    public DialogDesignVersionMPLin( DVEntryEditData entryData ) {
      InitializeComponent();
      EntryData = entryData;
    }

    private void OnLoad( Object sender, EventArgs e ) {
      mButtonOK.Text = LanguageResources.GetString( "OK" );
      mButtonCancel.Text = LanguageResources.GetString( "Cancel" );
      Text = EntryData.Name;
      mLbActiveValue.Text = LanguageResources.GetString( "ActiveValue" ) + ":";
      mLbMinimum.Text = LanguageResources.GetString( "Minimum" ) + ":";
      mLbMaximum.Text = LanguageResources.GetString( "Maximum" ) + ":";
      mLbIncrement.Text = LanguageResources.GetString( "Increment" ) + ":";
      mLbNewValue.Text = LanguageResources.GetString( "NewValue" ) + ":";
      mCBBlocked.Text = LanguageResources.GetString( "Blocked" );
      mLbSettingDependent.Text = LanguageResources.GetString( "SettingDependent" ) + ":";

      mTBActiveValue.Text = EntryData.ActiveValue;
      mTBMinimum.Text = EntryData.Minimum;
      mTBMaximum.Text = EntryData.Maximum;
      mTBIncrement.Text = EntryData.Increment;
      // The limits are set before Value because NumericUpDown rejects a value outside its current
      // range.
      mUDNewValue.Minimum = Decimal.Parse( EntryData.Minimum );
      mUDNewValue.Maximum = Decimal.Parse( EntryData.Maximum );
      mUDNewValue.Increment = Decimal.Parse( EntryData.Increment );
      mUDNewValue.Value = (decimal)EntryData.EditableValue;

      string s = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencyDecimalSeparator;
      // The number of decimal places is the count of characters after the separator in the
      // increment text. For example, "0.05" with "." finds the separator at index 1 and gives 4 -
      // 1 - 1 = 2 places. An increment without the separator gives 0.
      int iAnzahlNachKomma = EntryData.Increment.IndexOf( s );
      int iDecimalPlaces = iAnzahlNachKomma == -1 ? 0 : EntryData.Increment.Length - iAnzahlNachKomma - 1;
      mUDNewValue.DecimalPlaces = iDecimalPlaces;
      mUDNewValue.Enabled = !EntryData.Readonly;
      // Setting Checked here raises mCBBlocked_CheckedChanged when the state changes, so a blocked
      // entry opens with the spin box disabled.
      mCBBlocked.Checked = EntryData.Blocked;
      mCBBlocked.Enabled = EntryData.BlockingPossible && !EntryData.Readonly;

      mLbUnit1.Text = EntryData.Unit;
      mLbUnit2.Text = EntryData.Unit;
      mLbUnit3.Text = EntryData.Unit;
      mLbUnit4.Text = EntryData.Unit;
      mLbUnit5.Text = EntryData.Unit;

      if( EntryData.MasterTEAvailable ) {
        mLbSettingDependent.Visible = true;
        mLbMasterTE.Visible = true;
        mLbMasterTE.Text = EntryData.MasterTE;
      } else {
        mLbSettingDependent.Visible = false;
        mLbMasterTE.Visible = false;
      }
    }

    private void mCBBlocked_CheckedChanged( object sender, EventArgs e ) {
      CheckBox cb = sender as CheckBox;
      mUDNewValue.Enabled = cb != null && !cb.Checked;
    }

    private void OnOK( Object sender, EventArgs e ) {
      NewValue = (Double)mUDNewValue.Value;
      Blocked = mCBBlocked.Checked;
      Close();
      DialogResult = DialogResult.OK;
    }

    private void OnCancel( Object sender, EventArgs e ) {
      Close();
      DialogResult = DialogResult.Cancel;
    }
  }
}
