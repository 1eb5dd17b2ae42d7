/*
 * A single-choice dialog that picks one configuration from a list of logic items. The chosen
 * item's Idx is kept as the only entry in SelectedIndexes and its text is shown in a read-only
 * text box; Remove empties both. Adding or removing refreshes the text box and buttons first and
 * raises the matching event last, so handlers see the updated state. The OK button stays disabled
 * while nothing is selected, unless EmptyValueAllowed is set.
 */
using System;
using System.Windows.Forms;
using Studio.View.Module.Document.Dialogs;
using IEC103DotNetDriver.File.Iec103;

namespace Studio.View.Module.IEC103.Documents.Dialogs
{
	public class DialogConfigTab : DialogLogicBase
	{
		private System.ComponentModel.IContainer components = null;

		protected TextBox mTextBoxSelection;

		#region events
		public event EventHandler OnSelectionListElementAdded;
		public event EventHandler OnSelectionListElementRemoved;

		public void RaiseOnSelectionListElementAdded()
		{
			EventHandler eh = OnSelectionListElementAdded;
			if (eh != null)
			{
				eh(this, EventArgs.Empty);
			}
		}

		public void RaiseOnSelectionListElementRemoved()
		{
			EventHandler eh = OnSelectionListElementRemoved;
			if (eh != null)
			{
				eh(this, EventArgs.Empty);
			}
		}
		#endregion

		#region attributes
		protected System.Collections.Generic.List<int> mSelectedIndexes = new System.Collections.Generic.List<int>();
		#endregion

		public DialogConfigTab()
		{
			InitializeComponent();
			InitializeComponentEx();
		}
		
		[System.CLSCompliant(false)]
		public DialogConfigTab(String header, LogicItemList listPossibleConfigurations)
			: base(header, listPossibleConfigurations)
		{
			InitializeComponent();
			InitializeComponentEx();
		}

		public void ReloadSelection()
		{
			if (SelectedIndexes.Count > 0)
			{
				// Stored indexes are LogicItem.Idx values, so the text is looked up in the
				// unsorted list rather than by displayed row. Only the first index is shown.
				LogicItem logicItem = mListPossibleConfigurationsNotSorted[SelectedIndexes[0]];
				mTextBoxSelection.Text = logicItem.ToString();
			}
			else
			{
				mTextBoxSelection.Text = String.Empty;
			}
		}

		/// <summary>
		/// InitializeComponentEx
		/// </summary>
		private void InitializeComponentEx()
		{
			SuspendLayout();
			mTableLayoutPanel.SuspendLayout();
			// Runs after InitializeComponent, which creates the text box, and places it in column
			// 5, row 1 of the base layout panel.
			mTableLayoutPanel.Controls.Add(mTextBoxSelection, 5, 1);
			mTableLayoutPanel.ResumeLayout(false);
			mTableLayoutPanel.PerformLayout();
			ResumeLayout(false);

			// Sets the initial button states for the selection that was present at construction.
			EnableRemoveButton();
		}
		
		#region properties
		public System.Collections.Generic.List<int> SelectedIndexes
		{
			get
			{
				return mSelectedIndexes;
			}
			// Replacing the list refreshes the text box and buttons but raises neither event.
			set
			{
				mSelectedIndexes = value;
				ReloadSelection();				
				EnableRemoveButton();
			}
		}
		#endregion

		#region handlers
		/// <summary>
		/// mButtonConfigure_Click
		/// </summary>
		protected override void mButtonConfigure_Click(Object sender, EventArgs e)
		{
			if (mListBoxPossibleConfig.SelectedItems.Count > 0)
			{
				// Only the first selected row is used.
				AddElementToDestination(mListBoxPossibleConfig.SelectedItems[0].Index);
			}
		}

		/// <summary>
		/// mButtonRemove_Click
		/// </summary>
		protected override void mButtonRemove_Click(Object sender, EventArgs e)
		{
			RemoveElementFromDestination();
		}

		protected override void OnOk()
		{
			base.OnOk();
		}

		protected override void OnListCellDoubleClick(object sender, DataGridViewCellEventArgs e)
		{
			// A negative RowIndex comes from the header row and is ignored.
			if (e.RowIndex < 0)
			{
				return;
			}
			AddElementToDestination(e.RowIndex);
		}

		private void AddElementToDestination(Int32 idxElement)
		{
			if (idxElement < 0)
				return;
			
			// Clearing before adding keeps at most one index. The row's Tag supplies the
			// LogicItem, and its Idx is stored rather than the row number.
			SelectedIndexes.Clear();
			LogicItem itemTag = mListBoxPossibleConfig.Items[idxElement].Tag as LogicItem;
			SelectedIndexes.Add(itemTag.Idx);

			ReloadSelection();

			EnableRemoveButton();
			
			RaiseOnSelectionListElementAdded();
		}

		private void RemoveElementFromDestination()
		{
			SelectedIndexes.Clear();
			ReloadSelection();
			EnableRemoveButton();
			RaiseOnSelectionListElementRemoved();
		}

		protected override void EnableRemoveButton()
		{
			if (SelectedIndexes.Count > 0)
			{
				mButtonOK.Enabled = true;
				mButtonRemove.Enabled = true;
			}
			else
			{
				// With an empty selection, OK is left as it is when empty values are allowed;
				// Remove is always disabled.
				if (!EmptyValueAllowed)
					mButtonOK.Enabled = false;
				mButtonRemove.Enabled = false;
			}
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Creates the read-only selection box, sizes the base panels, and turns off multi-select
		/// so the list matches the single-index selection.
		/// </summary>
		private void InitializeComponent()
		{
			this.mTextBoxSelection = new TextBox();
			this.SuspendLayout();
			this.mPanelMain.Size = new System.Drawing.Size(719, 295);
			this.mPanelTop.Size = new System.Drawing.Size(719, 50);
			// 
			// mTextBoxSelection
			// 
			this.mTextBoxSelection.Dock = DockStyle.Fill;
			this.mTextBoxSelection.Location = new System.Drawing.Point(370, 23);
			this.mTextBoxSelection.Name = "mTextBoxSelection";
			this.mTextBoxSelection.ReadOnly = true;
			this.mTextBoxSelection.Size = new System.Drawing.Size(100, 20);
			this.mTextBoxSelection.TabIndex = 0;
			// 
			// DialogConfigTab
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.ClientSize = new System.Drawing.Size(719, 375);
			this.Name = "DialogConfigTab";
			this.ResumeLayout(false);
			this.mListBoxPossibleConfig.MultiSelect = false;
		}
	}
}
