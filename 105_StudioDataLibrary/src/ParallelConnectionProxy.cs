/*
 * Abstract proxy for a parallel connection; here it only supplies a localized type name and a Test
 * that always fails.
 */
using System.Text;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;

namespace Studio.Data.Library
{
    public abstract class ParallelConnectionProxy : GenericConnectionProxy<DataParallelConnection>
    {
        #region Public methods

        protected ParallelConnectionProxy(DataParallelConnection element)
            : base(element) { }

        #endregion Public methods

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("ParallelConnection"); }
        }

        #region GenericConnectionProxy<DataParallelConnection> Members

        /// <summary>
        /// Returns false whether or not the operation was canceled, so a parallel connection never
        /// passes the test.
        /// </summary>
        public override bool Test()
        {
            if (Canceled)
                return false;

            return false;
        }

        #endregion
    }
}
