/*
 * Contract for each program action; Run reports success as a boolean.
 */
namespace LANRATEC.Tools.PreferencesUpdater.Actions
{
    internal interface IProgramAction
    {
        bool Run();
    }
}
