/*
 * Hands out one shared cell style per row state, creating each on first request with the
 * application's font and a state colour. GetStyle is the only public entry point. The five lazy
 * properties and their static fields exist to back it, so every caller gets the same instance for
 * a given state.
 */
using System.Drawing;
using System.Windows.Forms;
using Studio.View.Library.Classes;

namespace Studio.View.Module.Document
{
    internal class DataGridViewStyleHelper
    {
        /// <summary>
        /// The constructor is private, so the class is used only through its static members.
        /// </summary>
        private DataGridViewStyleHelper() { }


        #region Private Properties
        /// <summary>
        /// Style para celdas deshabilitadas del datagridview
        /// </summary>
        private static DataGridViewCellStyle DisabledCellStyle
        {
            get
            {
                // Created on first use and then kept in the static field. Later calls return that
                // same object, so a change made to it shows in every cell that uses it.
                if (mDisabledCellStyle == null)
                {
                    mDisabledCellStyle = new DataGridViewCellStyle();
                    // Gray text with the regular font, returned for the Disabled state.
                    mDisabledCellStyle.ForeColor = Color.Gray;
                    mDisabledCellStyle.Font = UIHelper.ProturaFont;
                }

                return mDisabledCellStyle;
            }
        }

        private static DataGridViewCellStyle DefaultCellStyle
        {
            get
            {
                if (mDefaultCellStyle == null)
                {
                    mDefaultCellStyle = new DataGridViewCellStyle();
                    // Black text with the regular font, the fallback GetStyle returns for any
                    // state it does not list.
                    mDefaultCellStyle.ForeColor = Color.Black;
                    mDefaultCellStyle.Font = UIHelper.ProturaFont;
                }

                return mDefaultCellStyle;
            }
        }
        /// <summary>
        /// Style para objetos de tipo DataGridViewTextBoxCell - Lectura existosa
        /// </summary>
        private static DataGridViewCellStyle ReadedCellStyle
        {
            get
            {
                if (mReadedCellStyle == null)
                {
                    mReadedCellStyle = new DataGridViewCellStyle();
                    mReadedCellStyle.ForeColor = Color.DarkGreen;
                    // Bold variant built from the shared font; the read, not-read and reading
                    // styles differ only in colour.
                    mReadedCellStyle.Font = new Font(UIHelper.ProturaFont, FontStyle.Bold);
                }

                return mReadedCellStyle;
            }
        }
        /// <summary>
        /// Style para objetos de tipo DataGridViewTextBoxCell - Lectura fallida
        /// </summary>
        private static DataGridViewCellStyle NotReadedCellStyle
        {
            get
            {
                if (mNotReadedCellStyle == null)
                {
                    mNotReadedCellStyle = new DataGridViewCellStyle();
                    mNotReadedCellStyle.ForeColor = Color.Red;
                    mNotReadedCellStyle.Font = new Font(UIHelper.ProturaFont, FontStyle.Bold);
                }

                return mNotReadedCellStyle;
            }
        }
        /// <summary>
        /// Style para objetos de tipo DataGridViewTextBoxCell - Lectura del elemento
        /// </summary>
        private static DataGridViewCellStyle ReadingCellStyle
        {
            get
            {
                if (mReadingCellStyle == null)
                {
                    mReadingCellStyle = new DataGridViewCellStyle();
                    mReadingCellStyle.ForeColor = Color.Blue;
                    mReadingCellStyle.Font = new Font(UIHelper.ProturaFont, FontStyle.Bold);
                }

                return mReadingCellStyle;
            }
        }
        #endregion

        #region Private Attributes
        /// <summary>
        /// Backing fields for the lazy properties above; each stays null until its property is
        /// first read.
        /// </summary>
        private static DataGridViewCellStyle mDisabledCellStyle;//disabled
        private static DataGridViewCellStyle mDefaultCellStyle;//default
        private static DataGridViewCellStyle mReadedCellStyle;//readed
        private static DataGridViewCellStyle mNotReadedCellStyle;//notReaded
        private static DataGridViewCellStyle mReadingCellStyle;//reading
        #endregion

        #region Public API
        /// <summary>
        /// Maps a row state to its style: not read is red bold, read is dark green bold, reading is
        /// blue bold and disabled is gray regular.
        /// </summary>
        public static DataGridViewCellStyle GetStyle(RowStyle style)
        {
            switch (style)
            {
                case RowStyle.NotReaded:
                    return NotReadedCellStyle;
                case RowStyle.Readed:
                    return ReadedCellStyle;
                case RowStyle.Reading:
                    return ReadingCellStyle;
                case RowStyle.Disabled:
                    return DisabledCellStyle;
                // Any other value, including states not listed above, gets the black regular
                // style.
                default:
                    return DefaultCellStyle;
            }
        }
        #endregion

    }
}
