namespace CommonsLib.HelperClasses
{
    /// <summary>
    /// Result codes the libraries return.
    /// </summary>
    public static class cConstants
    {
        public const int SUCCESS = 0;
        public const int FAILURE = -1;
    }
}
