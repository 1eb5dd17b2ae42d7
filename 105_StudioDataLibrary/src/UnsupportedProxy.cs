/*
 * Serves as the fallback proxy for any IElement. Name and description are marked read-only for the
 * grid, and copy, paste and both edit flags are refused, with "Unknown" as the type name.
 */
using System.ComponentModel;
using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Model;

namespace Studio.Data.Library
{
    public class UnsupportedProxy : GenericElementProxy<IElement>
    {
        #region Members

        #endregion

        #region Constructors
        internal UnsupportedProxy(IElement element)
            : base(element)
        {
        }
        #endregion

        #region Methods

        
        #endregion

        #region Properties
        /// <summary>
        /// Only the getter is overridden, so the base setter is still inherited. ReadOnly(true) is
        /// what keeps the grid from editing the value.
        /// </summary>
        [ReadOnly(true)]
        public override string Description
        {
            get
            {
                return base.Description;
            }
        }

        [ReadOnly(true)]
        public override string Name
        {
            get
            {
                return base.Name;
            }
        }

        /// <summary>
        /// CanDelete is not overridden here, so deletion stays allowed as in the base.
        /// </summary>
        public override bool CanCopy
        {
            get
            {
                return false;
            }
        }

        public override bool CanPaste
        {
            get
            {
                return false;
            }
        }

        public override bool CanEditDescription
        {
            get
            {
                return false;
            }
        }

        public override bool CanEditName
        {
            get
            {
                return false;
            }
        }

        public override string TypeName 
        {
            get
            {
                return LanguageResources.GetString("Unknown");
            }
        }
        #endregion
    }
}
