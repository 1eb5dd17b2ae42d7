/*
 * Lets the user pick a new value for a design-version entry from a fixed list. OnLoad binds the
 * entry's ValueSelection items to a drop-down list that shows each item's Value, uses its Key as
 * the selected value, and preselects the active entry. OK parses the selected key's text as a
 * double into SelectedValue.
 */
using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Model;

namespace Studio.View.Module.IEC103.Dialogs.DesignVersion {
  public partial class DialogDesignVersionMPList : Form {
    private DVEntryEditData EntryData;

    public Double SelectedValue {
      get;
      set;
    }
    public DialogDesignVersionMPList( DVEntryEditData entryData ) {
      InitializeComponent();
      EntryData = entryData;
    }

    private void OnOK( Object sender, EventArgs e ) {
      SelectedValue = double.Parse( mCBNewValue.SelectedValue.ToString() );
      Close();
      DialogResult = DialogResult.OK;
    }

    private void OnCancel( Object sender, EventArgs e ) {
      Close();
      DialogResult = DialogResult.Cancel;
    }

    private void OnLoad( Object sender, EventArgs e ) {
      mButtonOK.Text = LanguageResources.GetString( "OK" );
      mButtonCancel.Text = LanguageResources.GetString( "Cancel" );
      Text = EntryData.Name;
      mLbActiveValue.Text = LanguageResources.GetString( "ActiveValue" ) + ":";
      mLbNewValue.Text = LanguageResources.GetString( "NewValue" ) + ":";
      mTBActiveValue.Text = EntryData.ActiveValue;
      mCBNewValue.DataSource = new BindingSource( EntryData.ValueSelection, null );
      mCBNewValue.DisplayMember = "Value";
      mCBNewValue.ValueMember = "Key";
      // Selects the item whose Key equals ValueSelectionActiveIndex.
      mCBNewValue.SelectedValue = EntryData.ValueSelectionActiveIndex;
    }
  }
}
