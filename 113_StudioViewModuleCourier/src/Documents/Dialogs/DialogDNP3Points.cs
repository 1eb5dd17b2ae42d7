/*
 * Drives a two-list dialog for choosing DNP3 points: the master list holds the available points
 * and the configured list holds the chosen ones. Each edit handler changes the setting object
 * first and then mirrors that change in the configured list. The setting's Version decides whether
 * separator points and a disabled class exist, and whether configured points are kept in Mpi order
 * with the move buttons hidden. After most edits the handlers renumber rows through UpdateIndexes,
 * recompute button states through UpdateButtons and set mModified, which callers read through
 * IsModified. InitializeComponentEx and InitializeMenu read mSetting, so they need the constructor
 * that takes a setting.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.Courier;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Controls;
using Studio.View.Module.Document.Dialogs;
using System;
using System.ComponentModel;
using System.Windows.Forms;
namespace Studio.View.Module.Courier.Documents.Dialogs
{
	public class DialogDNP3Points	: DialogBase
	{
		// 数据

		protected ACourierDNPSetting	mSetting;
		/// <summary>
		/// Set to true by every edit handler and read only through IsModified; nothing after
		/// construction sets it back to false.
		/// </summary>
		protected bool					mModified;
		/// <summary>
		/// True for the versions whose master list contains a separator row; GetMasterPointsCount
		/// subtracts one row for it.
		/// </summary>
		protected bool					mHasSeparators;
		protected CCListView			mListViewMasterPoints;
		protected CCListView			mListViewConfiguredPoints;
		/// <summary>
		/// Holds one sort direction per master-list column and is shared with every comparer built
		/// here; it has two entries, so columns 0 and 1 are the only ones it covers.
		/// </summary>
		private SortOrder[]			mSortOrders		= new SortOrder[] {SortOrder.Ascending, SortOrder.Ascending};
		private Button			mButtonAdd;
		private Button			mButtonRemove;
		private Button			mButtonAddAll;
		private Button			mButtonRemoveAll;
		private Button			mButtonMoveUp;
		private Button			mButtonMoveDown;
		private Label			mLabelMasterPoints;
		private Label			mLabelConfiguredPoints;
		public TableLayoutPanel	mTableLayoutPanel;
		protected ListBox		mListBoxClass;
		protected ContextMenuStrip	mContextMenuStrip;
		private IContainer components;

		public DialogDNP3Points()
		{
			mModified		= false;
			mHasSeparators	= false;

			// 这个调用是 Windows 窗体设计器所必需的。
			InitializeComponent();
		}

		/// <summary>
		/// The separator versions in this switch are the same ones that later get a disabled class
		/// entry and a disabled-class menu item.
		/// </summary>
		public DialogDNP3Points(ACourierDNPSetting setting)
		{
			mSetting		= setting;
			mModified		= false;
			switch (setting.Version)
			{
				case Dnp3Version.Studio2_13:
				case Dnp3Version.Studio2_14_Full:
				case Dnp3Version.Studio2_14_Lite:
				case Dnp3Version.Studio2_15:
				{
					mHasSeparators	= true;
					break;
				}
				default:
				{
					mHasSeparators	= false;
					break;
				}
			}
			
			// 这个调用是 Windows 窗体设计器所必需的。
			InitializeComponent();
		}
		
		/// <summary>
		/// Labels get a trailing colon added here, while button texts are used exactly as looked
		/// up, access-key markers included.
		/// </summary>
		protected override void OnChangeLanguage(IResourceManager rm)
		{
			base.OnChangeLanguage(rm);

			mLabelMasterPoints.Text			= string.Format("{0}:", LanguageResources.GetString("&MasterPointsList"));
			mLabelConfiguredPoints.Text		= string.Format("{0}:", LanguageResources.GetString("&ConfiguredPointsList"));
			mButtonAdd.Text					= LanguageResources.GetString("&Add");
			mButtonRemove.Text				= LanguageResources.GetString("&Remove");
			mButtonAddAll.Text				= LanguageResources.GetString("AddAll");
			mButtonRemoveAll.Text			= LanguageResources.GetString("RemoveAll");
			mButtonMoveUp.Text				= LanguageResources.GetString("Move&Up");
			mButtonMoveDown.Text			= LanguageResources.GetString("Move&Down");
		}

		/// <summary>
		/// Wires the button and list events, hides the move buttons for the Mpi-ordered version and
		/// fills the class list; subclasses may override it.
		/// </summary>
		protected virtual void InitializeComponentEx()
		{
			// 初始化类列表
			string strClassDisabled	= LanguageResources.GetString("ClassDisabled");
			string strClass1		= LanguageResources.GetString("Class1");
			string strClass2		= LanguageResources.GetString("Class2");
			string strClass3		= LanguageResources.GetString("Class3");

			// 帮助提示
			BaseHint						= LanguageResources.GetString("DNP3Hint");

			// 事件
			mButtonAdd.Click					+= new EventHandler(mButtonAdd_Click);
			mButtonRemove.Click					+= new EventHandler(mButtonRemove_Click);
			mButtonAddAll.Click					+= new EventHandler(mButtonAddAll_Click);
			mButtonRemoveAll.Click				+= new EventHandler(mButtonRemoveAll_Click);
			mButtonMoveUp.Click					+= new EventHandler(mButtonMoveUp_Click);
			mButtonMoveDown.Click				+= new EventHandler(mButtonMoveDown_Click);

			// Starts sorted on column 0, using the same mSortOrders array that the column click
			// handler later flips.
			mListViewMasterPoints.ListViewItemSorter	= new Dnp3PointComparer(0, mSortOrders);
			mListViewMasterPoints.ColumnClick			+= new ColumnClickEventHandler(mListViewMasterPoints_ColumnClick);
			mListViewMasterPoints.DoubleClick			+= new EventHandler(mListViewMasterPoints_DoubleClick);

			// For this version GetInsertionIndex places configured points by Mpi, and the move
			// buttons are both hidden and disabled.
			if (mSetting.Version == Dnp3Version.Studio2_12)
			{
				mButtonMoveUp.Enabled	= false;
				mButtonMoveUp.Visible	= false;
				mButtonMoveDown.Enabled	= false;
				mButtonMoveDown.Visible	= false;
			}

			// Suspending layout and updates stops repainting while the entries are added, and
			// PreferredHeight is read only after EndUpdate so that it covers every entry.
			mListBoxClass.SuspendLayout();
			mListBoxClass.BeginUpdate();

			// 加入列表中的项目
			switch (mSetting.Version)
			{
				case Dnp3Version.Studio2_13:
				case Dnp3Version.Studio2_14_Full:
				case Dnp3Version.Studio2_14_Lite:
				case Dnp3Version.Studio2_15:
				{
					// Class 0 means disabled and appears only in the separator versions, so the
					// list holds four entries there and three otherwise.
					mListBoxClass.Items.Add(new Dnp3PointClass(strClassDisabled, 0));
					break;
				}
				default:
				{
					break;
				}
			}
			mListBoxClass.Items.Add(new Dnp3PointClass(strClass1, 1));
			mListBoxClass.Items.Add(new Dnp3PointClass(strClass2, 2));
			mListBoxClass.Items.Add(new Dnp3PointClass(strClass3, 3));

			mListBoxClass.EndUpdate();
			mListBoxClass.ResumeLayout();
			
			mListBoxClass.Height = mListBoxClass.PreferredHeight;
		}

		/// <summary>
		/// Builds the context menu that InitializeComponent attaches to the configured list; each
		/// entry confirms and then applies one class to every configured point through
		/// SetClassForAll.
		/// </summary>
		protected void InitializeMenu()
		{
			// 初始化右键菜单
			string strSetAllClassDisabled	= LanguageResources.GetString("SetAllClassDisabled");
			string strSetAllClass1			= LanguageResources.GetString("SetAllClass1");
			string strSetAllClass2			= LanguageResources.GetString("SetAllClass2");
			string strSetAllClass3			= LanguageResources.GetString("SetAllClass3");

			switch (mSetting.Version)
			{
				case Dnp3Version.Studio2_13:
				case Dnp3Version.Studio2_14_Full:
				case Dnp3Version.Studio2_14_Lite:
				case Dnp3Version.Studio2_15:
				{
					mContextMenuStrip.Items.Add(strSetAllClassDisabled, null, new EventHandler(this.SetAllClassDisabled));
					break;
				}
				default:
				{
					break;
				}
			}
			mContextMenuStrip.Items.Add(strSetAllClass1, null, new EventHandler(this.SetAllClass1));
			mContextMenuStrip.Items.Add(strSetAllClass2, null, new EventHandler(this.SetAllClass2));
			mContextMenuStrip.Items.Add(strSetAllClass3, null, new EventHandler(this.SetAllClass3));
		}

		protected void SetAllClassDisabled(object sender, EventArgs e)
		{
			SetClassForAll(0);
		}

		protected void SetAllClass1(object sender, EventArgs e)
		{
			SetClassForAll(1);
		}

		protected void SetAllClass2(object sender, EventArgs e)
		{
			SetClassForAll(2);
		}

		protected void SetAllClass3(object sender, EventArgs e)
		{
			SetClassForAll(3);
		}

		/// <summary>
		/// Asks for confirmation, then sets Class on each configured row's Tag and redraws every
		/// row through UpdateConfiguredPointItem. mModified is set only when at least one class
		/// really changes. Example: rows with classes 1, 2 and 1 and nClass 2 change two rows and
		/// set mModified; nClass 1 on rows that are all class 1 changes nothing, but every row is
		/// still refreshed.
		/// </summary>
		protected void SetClassForAll(int nClass)
		{
			string strAction	= LanguageResources.GetString("ConfirmAction");
			string strClass		= "";
			switch (nClass)
			{
				case 0:
				{
					strClass		= LanguageResources.GetString("SetAllClassDisabled");
					break;
				}
				case 1:
				{
					strClass		= LanguageResources.GetString("SetAllClass1");
					break;
				}
				case 2:
				{
					strClass		= LanguageResources.GetString("SetAllClass2");
					break;
				}
				case 3:
				{
					strClass		= LanguageResources.GetString("SetAllClass3");
					break;
				}
				default:
				{
					break;
				}
			}
			// For an nClass outside 0 to 3, strClass stays empty and the question shows empty
			// quotes.
			string strMessage	= String.Format("{0} \"{1}\"?", strAction, strClass);
			DialogResult result	= StudioMessageBox.Show(this, strMessage, strAction, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
			// Only an explicit No cancels the change; any other result goes on.
			if (result == DialogResult.No)
			{
				return;
			}

			// The previous cursor is saved so it can be restored once the loop ends.
			Cursor crsrSaved	= Cursor.Current;
			Cursor.Current		= Cursors.WaitCursor;
			mListViewConfiguredPoints.BeginUpdate();

			// 遍历所有行
			foreach (ListViewItem item in mListViewConfiguredPoints.Items)
			{
				Dnp3PointConfiguredWithClass point	= item.Tag as Dnp3PointConfiguredWithClass;
				if (point.Class != nClass)
				{
					// 修改数据
					point.Class	= nClass;
					// 标识为修改
					mModified	= true;
				}
				// 更新行
				UpdateConfiguredPointItem(item);
			}

			// Columns are resized to their header width after the class text in the rows has
			// changed.
			mListViewConfiguredPoints.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize);
			mListViewConfiguredPoints.EndUpdate();
			Cursor.Current	= crsrSaved;
			
			UpdateConfiguredPointsControls();
		}

		public bool IsModified
		{
			get
			{
				return mModified;
			}
		}

		public bool HasSeperators
		{
			get
			{
				return mHasSeparators;
			}
		}

		/// <summary>
		/// Subtracts exactly one row for the separator; for example, 11 master rows with separators
		/// count as 10 points.
		/// </summary>
		public int GetMasterPointsCount()
		{
			int result	= mListViewMasterPoints.Items.Count;
			if (HasSeperators)
			{
				result--;
			}
			return result;
		}

		public int GetConfiguredPointsCount()
		{
			return mListViewConfiguredPoints.Items.Count;
		}

		/// <summary>
		/// Returns null when nIndex is not below the configured count, or when that row's Tag is
		/// not a Dnp3PointConfigured.
		/// </summary>
		public Dnp3PointConfigured GetPoint(int nIndex)
		{
			Dnp3PointConfigured	result	= null;
			if (GetConfiguredPointsCount() > nIndex)
			{
				result	= mListViewConfiguredPoints.Items[nIndex].Tag as Dnp3PointConfigured;
			}
			return result;
		}

		/// <summary>
		/// Hook for subclasses to build the row for a point. Add passes the selected row's Cpi or
		/// -1 as cpi, and Add All passes the new point's own Cpi.
		/// </summary>
		protected virtual ListViewItem AddConfiguredItem(int cpi, Dnp3Point point)
		{
			return new ListViewItem();
		}

		protected virtual void UpdateConfiguredPointItem(ListViewItem item)
		{

		}

		protected virtual void UpdateConfiguredPointsControls()
		{

		}

		/// <summary>
		/// In the Mpi-ordered version this returns the index of the first row with a larger Mpi, so
		/// the list stays sorted; for example, rows with Mpi 1, 4 and 7 and a new Mpi of 5 give
		/// index 2. In the other versions the new row goes in at the selected row and pushes it
		/// down. With nothing selected, or no larger Mpi, it appends at the end.
		/// </summary>
		protected int GetInsertionIndex(Dnp3PointConfigured pointNew)
		{
			int result	= mListViewConfiguredPoints.Items.Count;

			// 按主站点索引顺序插入
			if (mSetting.Version == Dnp3Version.Studio2_12)
			{
				foreach (ListViewItem item in mListViewConfiguredPoints.Items)
				{
					Dnp3PointConfigured	point	= item.Tag as Dnp3PointConfigured;
					if (point.Mpi > pointNew.Mpi)
					{
						result	= item.Index;
						break;
					}
				}
			}
			else
			{
				if (mListViewConfiguredPoints.SelectedItems.Count > 0)
				{
					result	= mListViewConfiguredPoints.SelectedIndices[0];
				}
			}

			return result;
		}

		/// <summary>
		/// The setting creates the point, and a null result means it was refused and nothing
		/// changes. The row is then inserted at GetInsertionIndex, and selection moves forward on
		/// both lists, so repeated clicks add points one after another.
		/// </summary>
		protected void mButtonAdd_Click(object sender, EventArgs e)
		{
			if (mListViewMasterPoints.SelectedItems.Count > 0)
			{
				ListViewItem	itemMaster		= mListViewMasterPoints.SelectedItems[0];
				Dnp3Point		pointMaster		= (Dnp3Point) itemMaster.Tag;

				// 综合标识是可选的，初设为未设置
				int	cpi	= -1;
				// The new point takes the Cpi of the configured row it will be inserted in front
				// of; with no selection it stays -1.
				if (mListViewConfiguredPoints.SelectedItems.Count > 0)
				{
					Dnp3PointConfigured	temp	= mListViewConfiguredPoints.SelectedItems[0].Tag as Dnp3PointConfigured;
					cpi	= temp.Cpi;
				}
				
				// 创建新点
				Dnp3PointConfigured	pointNew	= mSetting.CreatePoint(pointMaster, cpi);
				if (pointNew == null)
				{
					return;
				}
				// 获取添加的位置
				int	index	= GetInsertionIndex(pointNew);
				ListViewItem	itemConfigured	= AddConfiguredItem(cpi, pointNew);
				ListViewItem	itemNew			= mListViewConfiguredPoints.Items.Insert(index, itemConfigured);
				int		nOffsetMasterItem;
				// Adding a separator in these versions leaves the master selection on the same row
				// (offset 0); otherwise the selection moves on. For example, adding row 4 selects
				// row 5, and if row 4 was the last row nothing is selected.
				switch (mSetting.Version)
				{
					case Dnp3Version.Studio2_13:
					case Dnp3Version.Studio2_14_Full:
					case Dnp3Version.Studio2_14_Lite:
					case Dnp3Version.Studio2_15:
					{
						if (pointMaster.IsSeparator)
						{
							nOffsetMasterItem	= 0;
						}
						else
						{
							nOffsetMasterItem	= 1;
						}
						break;
					}
					default:
					{
						nOffsetMasterItem	= 1;
						break;
					}
				}
				// 设置选定项目
				mListViewMasterPoints.SelectedItems.Clear();
				int	nNextIndex	= itemMaster.Index + nOffsetMasterItem;
				if (nNextIndex < mListViewMasterPoints.Items.Count)
				{
					mListViewMasterPoints.SelectedIndices.Add(nNextIndex);
					mListViewMasterPoints.EnsureVisible(nNextIndex);
				}

				mListViewConfiguredPoints.SelectedItems.Clear();
				// 选择新点之后的下一行
				switch (mSetting.Version)
				{
					case Dnp3Version.Studio2_13:
					case Dnp3Version.Studio2_14_Full:
					case Dnp3Version.Studio2_14_Lite:
					case Dnp3Version.Studio2_15:
					{
						nNextIndex	= itemNew.Index + 1;
						if (nNextIndex < mListViewConfiguredPoints.Items.Count)
						{
							mListViewConfiguredPoints.SelectedIndices.Add(nNextIndex);
							mListViewConfiguredPoints.EnsureVisible(nNextIndex);
						}
						break;
					}
				}
				mListViewConfiguredPoints.EnsureVisible(itemNew.Index);
				
				// Renumbering is needed because an insert in the middle shifts the displayed
				// indexes of every following row.
				UpdateIndexes();
				UpdateButtons();
				// 标识为修改
				mModified	= true;
			}
		}

		/// <summary>
		/// Creates every master point that is not yet configured, in the current master-list order,
		/// each with Cpi -1. Separators always pass IsMasterPointNotAdded, so they are created here
		/// and then removed again by the second loop.
		/// </summary>
		protected void mButtonAddAll_Click(object sender, EventArgs e)
		{
			int	itemCountMaster		= mListViewMasterPoints.Items.Count;
			int itemCountConfigured	= mListViewConfiguredPoints.Items.Count;

			Cursor crsrSaved	= Cursor.Current;
			Cursor.Current		= Cursors.WaitCursor;
			mListViewConfiguredPoints.BeginUpdate();

			int	nCPI		= -1;
			// 添加主站点
			for (int i = 0; i < itemCountMaster; i++)
			{
				Dnp3Point	pointMaster	= (Dnp3Point) mListViewMasterPoints.Items[i].Tag;
				if (IsMasterPointNotAdded(pointMaster))
				{
					Dnp3PointConfigured	pointNew		= mSetting.CreatePoint(pointMaster, nCPI);
					// CreatePoint may refuse the point. In that case it is skipped.
					if (pointNew == null)
					{
						continue;
					}
					ListViewItem		itemConfigured	= AddConfiguredItem(pointNew.Cpi, pointNew);
					// The Mpi-ordered version inserts at the sorted position; other versions
					// append rows in master-list order.
					if (mSetting.Version == Dnp3Version.Studio2_12)
					{
						int index	= GetInsertionIndex(pointNew);
						mListViewConfiguredPoints.Items.Insert(index, itemConfigured);
					}
					else
					{
						mListViewConfiguredPoints.Items.Add(itemConfigured);
					}
				}
			}
			// 移除分隔符站点
			for (int i = mListViewConfiguredPoints.Items.Count - 1; i >= 0; --i)
			{
				ListViewItem	item	= mListViewConfiguredPoints.Items[i];
				Dnp3Point		point	= item.Tag as Dnp3Point;
				if (point.IsSeparator)
				{
					// 从设置中移除
					mSetting.RemovePoint(point as Dnp3PointConfigured);
					// 从列表项中移除
					mListViewConfiguredPoints.Items.Remove(item);
				}
			}
			mListViewConfiguredPoints.EndUpdate();
			Cursor.Current		= crsrSaved;

			UpdateIndexes();
			UpdateButtons();
			// 标识为修改
			mModified	= true;
		}

		/// <summary>
		/// After removal the same index is selected again, which is now the following row; if the
		/// last row was removed, the new last row is selected instead. For example, removing index
		/// 4 of 5 rows leaves 4 rows and selects index 3.
		/// </summary>
		protected void mButtonRemove_Click(object sender, EventArgs e)
		{
			if (mListViewConfiguredPoints.SelectedIndices.Count > 0)
			{
				// 获取选择的站点
				Dnp3PointConfigured	pointConfigured	= mListViewConfiguredPoints.SelectedItems[0].Tag as Dnp3PointConfigured;
				// 调用通讯规约库移除站点
				mSetting.RemovePoint(pointConfigured);
				int	index	= mListViewConfiguredPoints.SelectedIndices[0];
				mListViewConfiguredPoints.Items.RemoveAt(index);

				int	nItemCount	= mListViewConfiguredPoints.Items.Count;
				// 选择新站点
				if (nItemCount > 0)
				{
					if (index == nItemCount)
					{
						// 选择上一个站点
						index	= nItemCount - 1;
					}
					mListViewConfiguredPoints.SelectedItems.Clear();
					mListViewConfiguredPoints.SelectedIndices.Add(index);
				}

				UpdateConfiguredPointsControls();

				UpdateIndexes();
				UpdateButtons();
				// 标识为修改
				mModified	= true;
			}
		}

		/// <summary>
		/// Clears both the setting and the list without asking, and there is no renumbering because
		/// nothing is left to number.
		/// </summary>
		protected void mButtonRemoveAll_Click(object sender, EventArgs e)
		{
			Cursor crsrSaved	= Cursor.Current;
			Cursor.Current		= Cursors.WaitCursor;

			mSetting.RemoveAllPoints();
			mListViewConfiguredPoints.Items.Clear();

			Cursor.Current		= crsrSaved;

			UpdateConfiguredPointsControls();
			UpdateButtons();
			// 标识为修改
			mModified	= true;
		}

		/// <summary>
		/// The row is cloned before RemoveAt so that a copy can be inserted one slot higher, and
		/// the setting is updated first through MovePointUp. A selection at index 0 is ignored.
		/// </summary>
		protected void mButtonMoveUp_Click(object sender, EventArgs e)
		{
			if (mListViewConfiguredPoints.SelectedIndices.Count > 0)
			{
				int	index	= mListViewConfiguredPoints.SelectedIndices[0];
				if (index > 0)
				{
					ListViewItem	itemTemp		= (ListViewItem) mListViewConfiguredPoints.Items[index].Clone();
					Dnp3PointConfigured	pointConfigured	= itemTemp.Tag as Dnp3PointConfigured;
					mSetting.MovePointUp(pointConfigured);
					mListViewConfiguredPoints.Items.RemoveAt(index);
					mListViewConfiguredPoints.Items.Insert(index - 1, itemTemp);
					mListViewConfiguredPoints.SelectedIndices.Clear();
					mListViewConfiguredPoints.SelectedIndices.Add(index - 1);
					mListViewConfiguredPoints.EnsureVisible(index - 1);

					UpdateIndexes();
					UpdateButtons();
					// 标识为修改
					mModified	= true;
				}
			}
		}

		/// <summary>
		/// Mirrors Move Up: the setting moves the point first, and a selection on the last row is
		/// ignored.
		/// </summary>
		protected void mButtonMoveDown_Click(object sender, EventArgs e)
		{
			if (mListViewConfiguredPoints.SelectedIndices.Count > 0)
			{
				int	itemCount	= mListViewConfiguredPoints.Items.Count;
				int	index	= mListViewConfiguredPoints.SelectedIndices[0];
				if (index < itemCount - 1)
				{
					ListViewItem	itemTemp		= (ListViewItem) mListViewConfiguredPoints.Items[index].Clone();
					Dnp3PointConfigured	pointConfigured	= itemTemp.Tag as Dnp3PointConfigured;
					mSetting.MovePointDown(pointConfigured);
					mListViewConfiguredPoints.Items.RemoveAt(index);
					mListViewConfiguredPoints.Items.Insert(index + 1, itemTemp);
					mListViewConfiguredPoints.SelectedIndices.Clear();
					mListViewConfiguredPoints.SelectedIndices.Add(index + 1);
					mListViewConfiguredPoints.EnsureVisible(index + 1);
				
					UpdateIndexes();
					UpdateButtons();
					// 标识为修改
					mModified	= true;
				}
			}
		}

		/// <summary>
		/// Flips only the clicked column's direction, and the other column keeps its direction for
		/// its next click. Assigning a new comparer makes the list sort again.
		/// </summary>
		protected void mListViewMasterPoints_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// 翻转排序顺序
			if (mSortOrders[e.Column] == SortOrder.Ascending)
			{
				mSortOrders[e.Column]	= SortOrder.Descending;
			}
			else
			{
				mSortOrders[e.Column]	= SortOrder.Ascending;
			}

			// 按指定列排序
			mListViewMasterPoints.ListViewItemSorter	= new Dnp3PointComparer(e.Column, mSortOrders);
		}

		/// <summary>
		/// A double click acts exactly like the Add button, with the same checks on the selection.
		/// </summary>
		protected void mListViewMasterPoints_DoubleClick(object sender, EventArgs e)
		{
			mButtonAdd_Click(sender, e);
		}

		/// <summary>
		/// Writes each row's position into its first column, so after inserts, removals and moves
		/// the rows read 0, 1, 2 in the order shown.
		/// </summary>
		protected void UpdateIndexes()
		{
			Cursor crsrSaved	= Cursor.Current;
			Cursor.Current		= Cursors.WaitCursor;
			mListViewConfiguredPoints.BeginUpdate();

			int count	= mListViewConfiguredPoints.Items.Count;
			for (int i = 0; i < count; i++)
			{
				mListViewConfiguredPoints.Items[i].Text	= i.ToString();
			}

			mListViewConfiguredPoints.EndUpdate();
			Cursor.Current		= crsrSaved;
		}

		/// <summary>
		/// Virtual so that subclasses can extend it; each button's state is worked out again from
		/// the current selection and counts.
		/// </summary>
		protected virtual void UpdateButtons()
		{
			mButtonAdd.Enabled			= IsButtonAddEnabled();
			mButtonRemove.Enabled		= IsButtonRemoveEnabled();
			mButtonAddAll.Enabled		= IsButtonAddAllEnabled();
			mButtonRemoveAll.Enabled	= IsButtonRemoveAllEnabled();
			mButtonMoveUp.Enabled		= IsButtonMoveUpEnabled();
			mButtonMoveDown.Enabled		= IsButtonMoveDownEnabled();
		}

		/// <summary>
		/// Checks the master point's Mpi against every configured row; a separator skips the check
		/// and is always reported as not added.
		/// </summary>
		private bool IsMasterPointNotAdded(Dnp3Point pointMaster)
		{
			if (!pointMaster.IsSeparator)
			{
				int	nItemCount	= mListViewConfiguredPoints.Items.Count;
				for (int i = 0; i < nItemCount; i++)
				{
					Dnp3Point	temp	= mListViewConfiguredPoints.Items[i].Tag as Dnp3Point;
					if (temp.Mpi == pointMaster.Mpi)
					{
						return false;
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Returns true when no master point is selected; Add stays disabled in that case because
		/// IsMasterPointSelected fails.
		/// </summary>
		private bool IsMasterPointNotAdded()
		{
			if (mListViewMasterPoints.SelectedItems.Count > 0)
			{
				Dnp3Point	pointMaster	= (Dnp3Point) mListViewMasterPoints.SelectedItems[0].Tag;
				return IsMasterPointNotAdded(pointMaster); 
			}
			// 未选择主站点时返回真
			return true;
		}

		private bool IsMasterPointSelected()
		{
			if (mListViewMasterPoints.SelectedItems.Count > 0)
			{
				return true;
			}

			return false;
		}

		private bool IsConfiguredPointSelected()
		{
			if (mListViewConfiguredPoints.SelectedItems.Count > 0)
			{
				return true;
			}

			return false;
		}

		/// <summary>
		/// Returns true when nothing is selected, so Move Up also needs IsConfiguredPointSelected
		/// to be enabled.
		/// </summary>
		private bool IsConfiguredPointNotFirst()
		{
			if (mListViewConfiguredPoints.SelectedIndices.Count > 0)
			{
				if (mListViewConfiguredPoints.SelectedIndices[0] == 0)
				{
					return false;
				}
			}

			return true;
		}

		private bool IsConfiguredPointNotLast()
		{
			if (mListViewConfiguredPoints.SelectedIndices.Count > 0)
			{
				int	itemCount	= mListViewConfiguredPoints.Items.Count;
				if (mListViewConfiguredPoints.SelectedIndices[0] == itemCount - 1)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// Requires a selected master point that is not yet configured and fewer configured rows
		/// than master points. With separators, 11 master rows count as 10, so Add turns off once
		/// 10 rows are configured.
		/// </summary>
		private bool IsButtonAddEnabled()
		{
			bool	bIsMasterPointSelected			= IsMasterPointSelected();
			bool	bIsMasterPointNotAdded			= IsMasterPointNotAdded();
			int		nMasterPointCount				= GetMasterPointsCount();
			bool	bConfiguredPointsCountLessThan	= (GetConfiguredPointsCount() < nMasterPointCount);
			return bIsMasterPointSelected && bIsMasterPointNotAdded && bConfiguredPointsCountLessThan;
		}

		private bool IsButtonRemoveEnabled()
		{
			return IsConfiguredPointSelected();
		}

		/// <summary>
		/// Compares raw row counts, separator row included, so with separators Add All stays
		/// enabled even when every real point is configured.
		/// </summary>
		private bool IsButtonAddAllEnabled()
		{
			int	itemCountMaster		= mListViewMasterPoints.Items.Count;
			int	itemCountConfigured	= mListViewConfiguredPoints.Items.Count;
			if (itemCountMaster != itemCountConfigured)
			{
				return true;
			}

			return false;
		}

		private bool IsButtonRemoveAllEnabled()
		{
			if (mListViewConfiguredPoints.Items.Count > 0)
			{
				return true;
			}

			return false;
		}

		private bool IsButtonMoveUpEnabled()
		{
			bool	selected	= IsConfiguredPointSelected();
			bool	notFirst	= IsConfiguredPointNotFirst();
			return selected && notFirst;
		}

		private bool IsButtonMoveDownEnabled()
		{
			bool	selected	= IsConfiguredPointSelected();
			bool	notLast		= IsConfiguredPointNotLast();
			return selected && notLast;
		}

		/// <summary>
		/// 清理所有正在使用的资源。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows 窗体设计器生成的代码
		/// <summary>
		/// 设计器支持所需的方法 - 不要使用代码编辑器修改
		/// 此方法的内容。
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
			this.mButtonAdd = new System.Windows.Forms.Button();
			this.mButtonRemove = new System.Windows.Forms.Button();
			this.mButtonAddAll = new System.Windows.Forms.Button();
			this.mButtonRemoveAll = new System.Windows.Forms.Button();
			this.mButtonMoveUp = new System.Windows.Forms.Button();
			this.mButtonMoveDown = new System.Windows.Forms.Button();
			this.mLabelMasterPoints = new System.Windows.Forms.Label();
			this.mLabelConfiguredPoints = new System.Windows.Forms.Label();
			this.mListViewMasterPoints = new Studio.View.Controls.CCListView();
			this.mListViewConfiguredPoints = new Studio.View.Controls.CCListView();
			this.mContextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.mListBoxClass = new System.Windows.Forms.ListBox();
			this.mPanelMain.SuspendLayout();
			this.mTableLayoutPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// mPanelMain
			// 
			this.mPanelMain.Controls.Add(this.mTableLayoutPanel);
			this.mPanelMain.Size = new System.Drawing.Size(944, 496);
			// 
			// mPanelTop
			// 
			this.mPanelTop.Size = new System.Drawing.Size(944, 50);
			this.mPanelTop.TabIndex = 0;
			// 
			// mTableLayoutPanel
			// 
			this.mTableLayoutPanel.ColumnCount = 13;
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mTableLayoutPanel.Controls.Add(this.mButtonAdd, 3, 3);
			this.mTableLayoutPanel.Controls.Add(this.mButtonRemove, 3, 4);
			this.mTableLayoutPanel.Controls.Add(this.mButtonAddAll, 3, 5);
			this.mTableLayoutPanel.Controls.Add(this.mButtonRemoveAll, 3, 6);
			this.mTableLayoutPanel.Controls.Add(this.mButtonMoveUp, 3, 7);
			this.mTableLayoutPanel.Controls.Add(this.mButtonMoveDown, 3, 8);
			this.mTableLayoutPanel.Controls.Add(this.mLabelMasterPoints, 1, 1);
			this.mTableLayoutPanel.Controls.Add(this.mLabelConfiguredPoints, 5, 1);
			this.mTableLayoutPanel.Controls.Add(this.mListViewMasterPoints, 1, 2);
			this.mTableLayoutPanel.Controls.Add(this.mListViewConfiguredPoints, 5, 2);
			this.mTableLayoutPanel.Controls.Add(this.mListBoxClass, 5, 12);
			this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
			this.mTableLayoutPanel.Name = "mTableLayoutPanel";
			this.mTableLayoutPanel.RowCount = 15;
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 80F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
			this.mTableLayoutPanel.Size = new System.Drawing.Size(944, 496);
			this.mTableLayoutPanel.TabIndex = 0;
			// 
			// mButtonAdd
			// 
			this.mButtonAdd.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonAdd.AutoSize = true;
			this.mButtonAdd.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonAdd.Location = new System.Drawing.Point(225, 45);
			this.mButtonAdd.Name = "mButtonAdd";
			this.mButtonAdd.Size = new System.Drawing.Size(114, 24);
			this.mButtonAdd.TabIndex = 4;
			this.mButtonAdd.Text = "&Add";
			this.mButtonAdd.UseVisualStyleBackColor = true;
			// 
			// mButtonRemove
			// 
			this.mButtonRemove.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonRemove.AutoSize = true;
			this.mButtonRemove.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonRemove.Location = new System.Drawing.Point(225, 75);
			this.mButtonRemove.Name = "mButtonRemove";
			this.mButtonRemove.Size = new System.Drawing.Size(114, 24);
			this.mButtonRemove.TabIndex = 5;
			this.mButtonRemove.Text = "&Remove";
			this.mButtonRemove.UseVisualStyleBackColor = true;
			// 
			// mButtonAddAll
			// 
			this.mButtonAddAll.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonAddAll.AutoSize = true;
			this.mButtonAddAll.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonAddAll.Location = new System.Drawing.Point(225, 115);
			this.mButtonAddAll.Name = "mButtonAddAll";
			this.mButtonAddAll.Size = new System.Drawing.Size(114, 24);
			this.mButtonAddAll.TabIndex = 6;
			this.mButtonAddAll.Text = "Add All";
			this.mButtonAddAll.UseVisualStyleBackColor = true;
			// 
			// mButtonRemoveAll
			// 
			this.mButtonRemoveAll.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonRemoveAll.AutoSize = true;
			this.mButtonRemoveAll.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonRemoveAll.Location = new System.Drawing.Point(225, 145);
			this.mButtonRemoveAll.Name = "mButtonRemoveAll";
			this.mButtonRemoveAll.Size = new System.Drawing.Size(114, 24);
			this.mButtonRemoveAll.TabIndex = 7;
			this.mButtonRemoveAll.Text = "Remove All";
			this.mButtonRemoveAll.UseVisualStyleBackColor = true;
			// 
			// mButtonMoveUp
			// 
			this.mButtonMoveUp.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonMoveUp.AutoSize = true;
			this.mButtonMoveUp.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonMoveUp.Location = new System.Drawing.Point(225, 185);
			this.mButtonMoveUp.Name = "mButtonMoveUp";
			this.mButtonMoveUp.Size = new System.Drawing.Size(114, 24);
			this.mButtonMoveUp.TabIndex = 8;
			this.mButtonMoveUp.Text = "Move &Up";
			this.mButtonMoveUp.UseVisualStyleBackColor = true;
			// 
			// mButtonMoveDown
			// 
			this.mButtonMoveDown.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.mButtonMoveDown.AutoSize = true;
			this.mButtonMoveDown.BackColor = System.Drawing.SystemColors.Control;
			this.mButtonMoveDown.Location = new System.Drawing.Point(225, 215);
			this.mButtonMoveDown.Name = "mButtonMoveDown";
			this.mButtonMoveDown.Size = new System.Drawing.Size(114, 24);
			this.mButtonMoveDown.TabIndex = 9;
			this.mButtonMoveDown.Text = "Move &Down";
			this.mButtonMoveDown.UseVisualStyleBackColor = true;
			// 
			// mLabelMasterPoints
			// 
			this.mLabelMasterPoints.AutoSize = true;
			this.mLabelMasterPoints.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mLabelMasterPoints.Location = new System.Drawing.Point(10, 7);
			this.mLabelMasterPoints.Name = "mLabelMasterPoints";
			this.mLabelMasterPoints.Size = new System.Drawing.Size(194, 20);
			this.mLabelMasterPoints.TabIndex = 0;
			this.mLabelMasterPoints.Text = "Master Points List";
			// 
			// mLabelConfiguredPoints
			// 
			this.mLabelConfiguredPoints.AutoSize = true;
			this.mTableLayoutPanel.SetColumnSpan(this.mLabelConfiguredPoints, 2);
			this.mLabelConfiguredPoints.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mLabelConfiguredPoints.Location = new System.Drawing.Point(360, 7);
			this.mLabelConfiguredPoints.Name = "mLabelConfiguredPoints";
			this.mLabelConfiguredPoints.Size = new System.Drawing.Size(111, 20);
			this.mLabelConfiguredPoints.TabIndex = 2;
			this.mLabelConfiguredPoints.Text = "Configured Points List";
			// 
			// mListViewMasterPoints
			// 
			this.mListViewMasterPoints.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mListViewMasterPoints.FullRowSelect = true;
			this.mListViewMasterPoints.GridLines = true;
			this.mListViewMasterPoints.HideSelection = false;
			this.mListViewMasterPoints.Location = new System.Drawing.Point(7, 27);
			this.mListViewMasterPoints.Margin = new System.Windows.Forms.Padding(0);
			this.mListViewMasterPoints.MultiSelect = false;
			this.mListViewMasterPoints.Name = "mListViewMasterPoints";
			this.mTableLayoutPanel.SetRowSpan(this.mListViewMasterPoints, 11);
			this.mListViewMasterPoints.Size = new System.Drawing.Size(200, 390);
			this.mListViewMasterPoints.TabIndex = 1;
			this.mListViewMasterPoints.UseCompatibleStateImageBehavior = false;
			this.mListViewMasterPoints.View = System.Windows.Forms.View.Details;
			// 
			// mListViewConfiguredPoints
			// 
			this.mTableLayoutPanel.SetColumnSpan(this.mListViewConfiguredPoints, 6);
			this.mListViewConfiguredPoints.ContextMenuStrip = this.mContextMenuStrip;
			this.mListViewConfiguredPoints.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mListViewConfiguredPoints.FullRowSelect = true;
			this.mListViewConfiguredPoints.GridLines = true;
			this.mListViewConfiguredPoints.HideSelection = false;
			this.mListViewConfiguredPoints.Location = new System.Drawing.Point(357, 27);
			this.mListViewConfiguredPoints.Margin = new System.Windows.Forms.Padding(0);
			this.mListViewConfiguredPoints.MultiSelect = false;
			this.mListViewConfiguredPoints.Name = "mListViewConfiguredPoints";
			this.mTableLayoutPanel.SetRowSpan(this.mListViewConfiguredPoints, 9);
			this.mListViewConfiguredPoints.Size = new System.Drawing.Size(573, 290);
			this.mListViewConfiguredPoints.TabIndex = 3;
			this.mListViewConfiguredPoints.UseCompatibleStateImageBehavior = false;
			this.mListViewConfiguredPoints.View = System.Windows.Forms.View.Details;
			// 
			// mContextMenuStrip
			// 
			this.mContextMenuStrip.Name = "mContextMenuStrip";
			this.mContextMenuStrip.Size = new System.Drawing.Size(61, 4);
			// 
			// mListBoxClass
			// 
			this.mListBoxClass.FormattingEnabled = true;
			this.mListBoxClass.Location = new System.Drawing.Point(360, 340);
			this.mListBoxClass.Name = "mListBoxClass";
			this.mListBoxClass.Size = new System.Drawing.Size(104, 69);
			this.mListBoxClass.TabIndex = 10;
			// 
			// DialogDNP3Points
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(944, 576);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "DialogDNP3Points";
			this.ShowInTaskbar = false;
			this.Text = "Point Configuration";
			this.Controls.SetChildIndex(this.mPanelTop, 0);
			this.Controls.SetChildIndex(this.mPanelMain, 0);
			this.mPanelMain.ResumeLayout(false);
			this.mTableLayoutPanel.ResumeLayout(false);
			this.mTableLayoutPanel.PerformLayout();
			this.ResumeLayout(false);

		}
		#endregion
	}
}
