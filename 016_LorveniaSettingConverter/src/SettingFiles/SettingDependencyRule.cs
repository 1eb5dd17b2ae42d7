/*
 * Declares an abstract rule whose Apply receives a value index, with every behaviour left to
 * subclasses.
 */
namespace Lorvenia.SettingConverter.SettingFiles
{
    // Setting dependency rule base class
    public abstract class SettingDependencyRule
    {
        #region Constructor

        protected SettingDependencyRule()
        {
        }

        #endregion

        #region Public methods

        public abstract void Apply(int valueIndex);

        #endregion
    }
}
