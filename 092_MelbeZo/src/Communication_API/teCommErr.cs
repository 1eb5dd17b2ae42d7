namespace Communication_API
{
    /// <summary>The Courier error codes the program tells apart; one text per code in STR.gCommErrStrList.</summary>
    public static class teCommErr
    {
        public const uint Communication_Error_OK = 0;
        public const uint Communication_Error_Other = 43;
        public const uint Max_Communication_Errors = 44;
    }
}
