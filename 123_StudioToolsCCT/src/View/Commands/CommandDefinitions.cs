/*
 * Holds the ChangeLanguage command name as a compile-time string constant.
 */
namespace Studio.Tools.CCT.View.Commands
{
    public static class CommandDefinitions
    {
        public const string ChangeLanguage = "ChangeLanguage";
    }
}
