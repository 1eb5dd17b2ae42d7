/*
 * Holds one public string constant inside a sealed class that outside code cannot instantiate.
 */
namespace TORVATRA.Globalization
{
    public sealed class ConstStrings
    {
        #region Properties

        public const string LEGACY = "Legacy";

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Private, so code outside this class cannot create instances.
        /// </summary>
        private ConstStrings()
        { }

        #endregion Constructors
    }
}
