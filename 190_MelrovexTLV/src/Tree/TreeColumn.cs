using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Melrovex.TLV.Tree
{
    /// <summary>
    /// A column of a TreeListView shown with UseColumns; node controls choose their column through
    /// ParentColumn.
    /// </summary>
    public class TreeColumn : Component
    {
        private string mText = string.Empty;
        private int mWidth = 50;
        private int mMinColumnWidth;
        private int mMaxColumnWidth;
        private SortOrder mSortOrder = SortOrder.None;
        private bool mIsVisible = true;

        public TreeColumn()
        {
        }

        internal TreeListView Owner { get; set; }

        public event EventHandler SortOrderChanged;

        public string Text
        {
            get { return mText; }
            set
            {
                mText = value;
                Changed();
            }
        }

        public string TooltipText { get; set; }

        public bool Sortable { get; set; }

        [DefaultValue(true)]
        public bool IsVisible
        {
            get { return mIsVisible; }
            set
            {
                mIsVisible = value;
                Changed();
            }
        }

        public int MinColumnWidth
        {
            get { return mMinColumnWidth; }
            set
            {
                mMinColumnWidth = Math.Max(0, value);
                Width = mWidth;
            }
        }

        /// <summary>
        /// 0 means no upper limit.
        /// </summary>
        public int MaxColumnWidth
        {
            get { return mMaxColumnWidth; }
            set
            {
                mMaxColumnWidth = Math.Max(0, value);
                Width = mWidth;
            }
        }

        public int Width
        {
            get { return mWidth; }
            set
            {
                int width = Math.Max(value, mMinColumnWidth);
                if (mMaxColumnWidth > 0)
                {
                    width = Math.Min(width, mMaxColumnWidth);
                }

                if (width != mWidth)
                {
                    mWidth = width;
                    if (Owner != null)
                    {
                        Owner.OnColumnWidthChanged(this);
                    }
                }
            }
        }

        public SortOrder SortOrder
        {
            get { return mSortOrder; }
            set
            {
                if (mSortOrder != value)
                {
                    mSortOrder = value;
                    Changed();
                    if (SortOrderChanged != null)
                    {
                        SortOrderChanged(this, EventArgs.Empty);
                    }
                }
            }
        }

        private void Changed()
        {
            if (Owner != null)
            {
                Owner.OnColumnsChanged();
            }
        }
    }
}
