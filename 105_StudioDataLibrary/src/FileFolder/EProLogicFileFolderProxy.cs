/*
 * Folder proxy for the Logic folder: IsOperationSupported returns false for every operation code,
 * and the name is the fixed text "Logic".
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Library.FileFolder
{
    public class EProLogicFileFolderProxy : AbstractFileFolderProxy
    {
        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public EProLogicFileFolderProxy(DataFileFolder element)
            : base(element)
        {
        }
        #endregion

        #region Methods

        /// <inheritdoc />
        public override bool IsOperationSupported(int operation)
        {
            // No copy or move from this type.
            return false;
        }
        #endregion


        #region Properties
        /// <summary>
        /// The name is a constant, not read from the wrapped DataFileFolder.
        /// </summary>
        public override string Name
        {
            get { return "Logic"; }
        }
        #endregion
    }
}
