namespace MelbeZo.Globals
{
    /// <summary>Menu texts that change with the scheme mode, in the current UI language.</summary>
    public static class MNU_TXT
    {
        public static string SWT_TO_DS_MODE, SWT_TO_SE_MODE;

        public static void ChangeLanguage()
        {
            SWT_TO_DS_MODE = MSG.Get("MF_mnuModeSwtToDsMode");
            SWT_TO_SE_MODE = MSG.Get("MF_mnuModeSwtToSeMode");
        }
    }
}
