using System;
using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// List view whose cells are edited in place: a click (or a double click, with
    /// DoubleClickActivation) on a cell raises SubItemClicked; StartEditing lays the given editor
    /// over the cell, EndEditing hides it and, when accepted, writes its text into the cell.
    /// </summary>
    public class CCExtendedListView : CCListView
    {
        private Control mEditor;
        private ListViewItem mEditItem;
        private int mEditSubItem;

        public event SubItemEventHandler SubItemClicked;

        public bool DoubleClickActivation { get; set; }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!DoubleClickActivation)
                RaiseSubItemClicked(e.X, e.Y);
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (DoubleClickActivation)
            {
                System.Drawing.Point point = PointToClient(Cursor.Position);
                RaiseSubItemClicked(point.X, point.Y);
            }
        }

        private void RaiseSubItemClicked(int x, int y)
        {
            ListViewHitTestInfo hit = HitTest(x, y);
            if (hit.Item == null || hit.SubItem == null || SubItemClicked == null)
                return;
            SubItemClicked(this, new SubItemEventArgs(hit.Item, hit.Item.SubItems.IndexOf(hit.SubItem)));
        }

        public void StartEditing(Control editor, ListViewItem item, int subItem)
        {
            EndEditing(false);
            if (editor == null || item == null || subItem < 0 || subItem >= item.SubItems.Count)
                return;

            mEditor = editor;
            mEditItem = item;
            mEditSubItem = subItem;

            editor.Parent = this;
            editor.Bounds = item.SubItems[subItem].Bounds;
            editor.Text = item.SubItems[subItem].Text;
            editor.Visible = true;
            editor.BringToFront();
            editor.Focus();
            editor.Leave += OnEditorLeave;
        }

        public void EndEditing(bool acceptChanges)
        {
            if (mEditor == null)
                return;

            Control editor = mEditor;
            mEditor = null;
            editor.Leave -= OnEditorLeave;
            if (acceptChanges)
                mEditItem.SubItems[mEditSubItem].Text = editor.Text;
            editor.Visible = false;
            mEditItem = null;
        }

        private void OnEditorLeave(object sender, EventArgs e)
        {
            EndEditing(true);
        }
    }
}
